#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF projects.
    ''' </summary>
    ''' <remarks></remarks>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' Each provider creates its object on the first GetInstance call and hands back that same
        ''' object on later calls from the same thread, so Computer, User, Windows and Log are built
        ''' lazily.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)


        ''' <summary>
        ''' Returns the current application.
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As Global.Cyvinex.Application
            Get
                ' CType makes a checked cast, so this throws InvalidCastException if the running
                ' WPF application object is not a Cyvinex.Application.
                Return CType(System.Windows.Application.Current, Global.Cyvinex.Application)
            End Get
        End Property

        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                ' Lazily created by s_Computer on first access.
                Return s_Computer.GetInstance
            End Get
        End Property


        ''' <summary>
        ''' Returns information for the current user.
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                ' Lazily created by s_User on first access.
                Return s_User.GetInstance
            End Get
        End Property

        ''' <summary>
        ''' Returns the lazily created Log object held by s_Log, following the same pattern as
        ''' Computer and User.
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
   Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance
            End Get
        End Property

        ''' <summary>
        ''' Returns collection of forms in this project.
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <System.Diagnostics.DebuggerHidden()> _
            Get
                ' The MyWindows returned here caches one instance of each window type, so repeated
                ' reads of a window property yield the same window.
                Return s_Windows.GetInstance
            End Get
        End Property


        ''' <summary>
        ''' Provides access to WPF forms in this project by returning 
        ''' a strongly typed instance of the requested form.
        ''' </summary>
        <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows
            ''' <summary>
            ''' Holds the window types whose constructors are running on the current thread, as a
            ''' guard against re-entrant creation. ThreadStatic gives each thread its own table,
            ''' which starts as Nothing there, so Create__Instance__ builds it on the first creation
            ''' on that thread.
            ''' </summary>
            <ThreadStatic()> Shared s_WindowBeingCreated As Hashtable

            ''' <summary>
            ''' The backing field is Public, so code can assign it directly without going through
            ''' the setter's Nothing-only rule; the getter then returns whatever was stored.
            ''' </summary>
            Public m_DeLight As Global.Cyvinex.DeLight
                 ''' <summary>
                 ''' Reading creates the window on first access and caches it. Writing accepts only
                 ''' Nothing, which drops the cached reference so the next read builds a fresh
                 ''' window.
                 ''' </summary>
                 Public Property DeLight() As Global.Cyvinex.DeLight
                Get
                    ' The result is stored back because Create__Instance__ returns a new window
                    ' when the field is Nothing and returns the existing one otherwise.
                    m_DeLight = Create__Instance__(m_DeLight)
                    Return m_DeLight
                End Get
                Set(ByVal value As Global.Cyvinex.DeLight)
                    ' Assigning the cached window itself is a no-op, and so is assigning Nothing
                    ' when nothing is cached. Both cases return here before the check below.
                    If value Is m_DeLight Then Return
                    ' Any other non-Nothing value is rejected. For example, assigning a second
                    ' DeLight instance throws, while assigning Nothing clears the cache.
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    ' Passed ByRef, so this sets m_DeLight itself to Nothing. The window object is
                    ' not closed by this call.
                    Dispose__Instance__(m_DeLight)
                End Set
            End Property
            Public m_MainWindow As Global.Cyvinex.MainWindow
                 Public Property MainWindow() As Global.Cyvinex.MainWindow
                Get
                    ' The first read constructs a MainWindow through its parameterless
                    ' constructor, unless m_MainWindow already holds one.
                    m_MainWindow = Create__Instance__(m_MainWindow)
                    Return m_MainWindow
                End Get
                Set(ByVal value As Global.Cyvinex.MainWindow)
                    If value Is m_MainWindow Then Return
                    ' Same rule as DeLight: only Nothing may be assigned, to clear the cached
                    ' MainWindow.
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_MainWindow)
                End Set
            End Property
            Public m_WinCameraSetting As Global.Cyvinex.WinCameraSetting
                 Public Property WinCameraSetting() As Global.Cyvinex.WinCameraSetting
                Get
                    ' The window is built lazily and cached in m_WinCameraSetting until the
                    ' property is set to Nothing.
                    m_WinCameraSetting = Create__Instance__(m_WinCameraSetting)
                    Return m_WinCameraSetting
                End Get
                Set(ByVal value As Global.Cyvinex.WinCameraSetting)
                    If value Is m_WinCameraSetting Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_WinCameraSetting)
                End Set
            End Property
            Public m_WinConvert As Global.Cyvinex.WinConvert
                 Public Property WinConvert() As Global.Cyvinex.WinConvert
                Get
                    ' A new WinConvert is created only when m_WinConvert is Nothing.
                    m_WinConvert = Create__Instance__(m_WinConvert)
                    Return m_WinConvert
                End Get
                Set(ByVal value As Global.Cyvinex.WinConvert)
                    If value Is m_WinConvert Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_WinConvert)
                End Set
            End Property
            Public m_WinEncyo As Global.Cyvinex.WinEncyo
                 Public Property WinEncyo() As Global.Cyvinex.WinEncyo
                Get
                    ' The cached WinEncyo is reused on every later read.
                    m_WinEncyo = Create__Instance__(m_WinEncyo)
                    Return m_WinEncyo
                End Get
                Set(ByVal value As Global.Cyvinex.WinEncyo)
                    If value Is m_WinEncyo Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_WinEncyo)
                End Set
            End Property
            Public m_WinMater As Global.Cyvinex.WinMater
                 Public Property WinMater() As Global.Cyvinex.WinMater
                Get
                    ' A new WinMater is built only when m_WinMater is Nothing.
                    m_WinMater = Create__Instance__(m_WinMater)
                    Return m_WinMater
                End Get
                Set(ByVal value As Global.Cyvinex.WinMater)
                    If value Is m_WinMater Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_WinMater)
                End Set
            End Property
            Public m_WinMessage As Global.Cyvinex.WinMessage
                 Public Property WinMessage() As Global.Cyvinex.WinMessage
                Get
                    ' The first read creates a WinMessage; later reads return the same object
                    ' until it is cleared.
                    m_WinMessage = Create__Instance__(m_WinMessage)
                    Return m_WinMessage
                End Get
                Set(ByVal value As Global.Cyvinex.WinMessage)
                    If value Is m_WinMessage Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_WinMessage)
                End Set
            End Property
            Public m_WinPrint As Global.Cyvinex.WinPrint
                 Public Property WinPrint() As Global.Cyvinex.WinPrint
                Get
                    ' Lazily constructed and cached in m_WinPrint.
                    m_WinPrint = Create__Instance__(m_WinPrint)
                    Return m_WinPrint
                End Get
                Set(ByVal value As Global.Cyvinex.WinPrint)
                    If value Is m_WinPrint Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_WinPrint)
                End Set
            End Property
            Public m_WinProperty As Global.Cyvinex.WinProperty
                 Public Property WinProperty() As Global.Cyvinex.WinProperty
                Get
                    ' The first read creates a WinProperty and caches it.
                    m_WinProperty = Create__Instance__(m_WinProperty)
                    Return m_WinProperty
                End Get
                Set(ByVal value As Global.Cyvinex.WinProperty)
                    If value Is m_WinProperty Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_WinProperty)
                End Set
            End Property
            Public m_WinSearch As Global.Cyvinex.WinSearch
                 Public Property WinSearch() As Global.Cyvinex.WinSearch
                Get
                    ' Reuses m_WinSearch if it is set; otherwise builds a new WinSearch.
                    m_WinSearch = Create__Instance__(m_WinSearch)
                    Return m_WinSearch
                End Get
                Set(ByVal value As Global.Cyvinex.WinSearch)
                    If value Is m_WinSearch Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_WinSearch)
                End Set
            End Property
            Public m_WinSyorei As Global.Cyvinex.WinSyorei
                 Public Property WinSyorei() As Global.Cyvinex.WinSyorei
                Get
                    ' Lazily creates WinSyorei and caches it in m_WinSyorei.
                    m_WinSyorei = Create__Instance__(m_WinSyorei)
                    Return m_WinSyorei
                End Get
                Set(ByVal value As Global.Cyvinex.WinSyorei)
                    If value Is m_WinSyorei Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_WinSyorei)
                End Set
            End Property
            Public m_WinVCapture As Global.Cyvinex.WinVCapture
                 Public Property WinVCapture() As Global.Cyvinex.WinVCapture
                Get
                    ' Lazily creates WinVCapture and caches it in m_WinVCapture.
                    m_WinVCapture = Create__Instance__(m_WinVCapture)
                    Return m_WinVCapture
                End Get
                Set(ByVal value As Global.Cyvinex.WinVCapture)
                    If value Is m_WinVCapture Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_WinVCapture)
                End Set
            End Property
            Public m_WinVideo2 As Global.Cyvinex.WinVideo2
                 Public Property WinVideo2() As Global.Cyvinex.WinVideo2
                Get
                    ' Lazily creates WinVideo2 and caches it in m_WinVideo2.
                    m_WinVideo2 = Create__Instance__(m_WinVideo2)
                    Return m_WinVideo2
                End Get
                Set(ByVal value As Global.Cyvinex.WinVideo2)
                    If value Is m_WinVideo2 Then Return
                    If value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    ' Clears m_WinVideo2 so the next read of WinVideo2 constructs a new window.
                    Dispose__Instance__(m_WinVideo2)
                End Set
            End Property

            ''' <summary>
            ''' Returns Instance unchanged when it is set. Otherwise it constructs a new T, and the
            ''' New constraint is what allows calling the parameterless constructor. The type is
            ''' recorded in s_WindowBeingCreated while its constructor runs, so that a constructor
            ''' reading its own My.Windows property fails with an exception instead of recursing
            ''' without end.
            ''' </summary>
            <System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, System.Windows.Window})(ByVal Instance As T) As T
                If Instance Is Nothing Then
                    If MyWindows.s_WindowBeingCreated IsNot Nothing Then
                        ' Only the same type is blocked. If the DeLight constructor reads
                        ' My.Windows.MainWindow, both types sit in the table at once and that is
                        ' allowed. If it reads My.Windows.DeLight, its own key is already present
                        ' and this throws.
                        If MyWindows.s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        MyWindows.s_WindowBeingCreated = New Hashtable
                    End If
                    ' Hashtable.Add would throw on a duplicate key, but the ContainsKey check
                    ' above rules that out. Only the key matters here; the stored value is
                    ' Nothing.
                    MyWindows.s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T()
                    Finally
                        ' Removing the key in Finally means a constructor that throws still clears
                        ' the guard, so a later read can retry creating the window.
                        MyWindows.s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return Instance
                End If
            End Function

            ''' <summary>
            ''' Only clears the caller's reference through ByRef. The window is neither closed nor
            ''' otherwise released here, so a window that is still shown stays open.
            ''' </summary>
            <System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As System.Windows.Window)(ByRef instance As T)
                instance = Nothing
            End Sub

            ''' <summary>
            ''' Hidden from IntelliSense by EditorBrowsable Never; the constructor only calls the
            ''' base constructor.
            ''' </summary>
            <System.Diagnostics.DebuggerHidden()> _
            <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' Equals, GetHashCode and ToString only forward to the base implementations. They are
            ''' overridden so that they can be hidden from IntelliSense along with the rest of the
            ''' class plumbing.
            ''' </summary>
            <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            ''' <summary>
            ''' This Friend overload hides Object.GetType from IntelliSense inside the project and
            ''' returns GetType(MyWindows) directly.
            ''' </summary>
            <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Type
                Return GetType(MyWindows)
            End Function
            <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function
        End Class
    End Module
End Namespace

#End If
