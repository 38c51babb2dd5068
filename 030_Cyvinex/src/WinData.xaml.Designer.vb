'''<summary>
'''WinData の部分クラス
'''</summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class WinData
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''CmdSearch フィールド
    '''</summary>
    Friend WithEvents CmdSearch As System.Windows.Controls.Button
    
    '''<summary>
    '''CmdInput フィールド
    '''</summary>
    Friend WithEvents CmdInput As System.Windows.Controls.Button
    
    '''<summary>
    '''Image1 フィールド
    '''</summary>
    Friend WithEvents Image1 As System.Windows.Controls.Image
    
    '''<summary>
    '''CmdExportAll フィールド
    '''</summary>
    Friend WithEvents CmdExportAll As System.Windows.Controls.Button
    
    '''<summary>
    '''CmdClose フィールド
    '''</summary>
    Friend WithEvents CmdClose As System.Windows.Controls.Button
    
    '''<summary>
    '''RbKNo フィールド
    '''</summary>
    Friend WithEvents RbKNo As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''RbKYes フィールド
    '''</summary>
    Friend WithEvents RbKYes As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''tKanjya フィールド
    '''</summary>
    Friend WithEvents tKanjya As System.Windows.Controls.TextBox
    
    '''<summary>
    '''CmdKarute フィールド
    '''</summary>
    Friend WithEvents CmdKarute As System.Windows.Controls.Button
    
    '''<summary>
    '''tDate1 フィールド
    '''</summary>
    Friend WithEvents tDate1 As System.Windows.Controls.TextBox
    
    '''<summary>
    '''CmdCal1 フィールド
    '''</summary>
    Friend WithEvents CmdCal1 As System.Windows.Controls.Button
    
    '''<summary>
    '''CmdDateClear1 フィールド
    '''</summary>
    Friend WithEvents CmdDateClear1 As System.Windows.Controls.Button
    
    '''<summary>
    '''tDate2 フィールド
    '''</summary>
    Friend WithEvents tDate2 As System.Windows.Controls.TextBox
    
    '''<summary>
    '''CmdCal2 フィールド
    '''</summary>
    Friend WithEvents CmdCal2 As System.Windows.Controls.Button
    
    '''<summary>
    '''CmdDateClear2 フィールド
    '''</summary>
    Friend WithEvents CmdDateClear2 As System.Windows.Controls.Button
    
    '''<summary>
    '''SclBunrui フィールド
    '''</summary>
    Friend WithEvents SclBunrui As System.Windows.Controls.DockPanel
    
    '''<summary>
    '''LstBunrui フィールド
    '''</summary>
    Friend WithEvents LstBunrui As System.Windows.Controls.StackPanel
    
    '''<summary>
    '''LstKomoku フィールド
    '''</summary>
    Friend WithEvents LstKomoku As System.Windows.Controls.StackPanel
    
    '''<summary>
    '''KomokuHeader フィールド
    '''</summary>
    Friend WithEvents KomokuHeader As System.Windows.Controls.Border
    
    '''<summary>
    '''AddCol フィールド
    '''</summary>
    Friend WithEvents AddCol As System.Windows.Controls.ColumnDefinition
    
    '''<summary>
    '''StcKomoku フィールド
    '''</summary>
    Friend WithEvents StcKomoku As System.Windows.Controls.StackPanel
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/OtherData;component/windata.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\WinData.xaml",7)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1032:ImplementStandardExceptionConstructors"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.CmdSearch = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 2) Then
            Me.CmdInput = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 3) Then
            Me.Image1 = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 4) Then
            Me.CmdExportAll = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 5) Then
            Me.CmdClose = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 6) Then
            Me.RbKNo = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 7) Then
            Me.RbKYes = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 8) Then
            Me.tKanjya = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 9) Then
            Me.CmdKarute = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 10) Then
            Me.tDate1 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 11) Then
            Me.CmdCal1 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 12) Then
            Me.CmdDateClear1 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 13) Then
            Me.tDate2 = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 14) Then
            Me.CmdCal2 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 15) Then
            Me.CmdDateClear2 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 16) Then
            Me.SclBunrui = CType(target,System.Windows.Controls.DockPanel)
            Return
        End If
        If (connectionId = 17) Then
            Me.LstBunrui = CType(target,System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 18) Then
            Me.LstKomoku = CType(target,System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 19) Then
            Me.KomokuHeader = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 20) Then
            Me.AddCol = CType(target,System.Windows.Controls.ColumnDefinition)
            Return
        End If
        If (connectionId = 21) Then
            Me.StcKomoku = CType(target,System.Windows.Controls.StackPanel)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
