' Stand-in for WMI (System.Management), which Mono leaves unimplemented: the few classes and
' properties that part 038's PC report and 025's port lookup ask for, read from this Linux machine (/proc, /sys,
' /etc/os-release). A class it does not know has no instances.
Namespace System.Management

    Public Class ObjectQuery
        Public Property QueryString As String
    End Class

    Public Class PropertyData
        Public Property Value As Object
    End Class

    Public MustInherit Class ManagementBaseObject
        Implements IDisposable
        Default Public MustOverride ReadOnly Property Item(ByVal Name As String) As Object

        Public Function GetPropertyValue(ByVal Name As String) As Object
            Return Item(Name)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObject
        Inherits ManagementBaseObject
        Private ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public Overrides ReadOnly Property Item(ByVal Name As String) As Object
            Get
                Return If(Values.ContainsKey(Name), Values(Name), Nothing)
            End Get
        End Property

        Public ReadOnly Property Properties(ByVal Name As String) As PropertyData
            Get
                Return New PropertyData With {.Value = Item(Name)}
            End Get
        End Property

        Friend Sub New(ByVal ClassName As String)
            Select Case ClassName.ToLowerInvariant
                Case "win32_processor"
                    Values("Name") = Field("/proc/cpuinfo", "model name", ":")
                Case "win32_operatingsystem"
                    Values("Caption") = Field("/etc/os-release", "PRETTY_NAME", "=")?.Trim(""""c)
                    Values("TotalVisibleMemorySize") = CULng(Val(Field("/proc/meminfo", "MemTotal", ":")))
                    Values("OSArchitecture") = If(Environment.Is64BitOperatingSystem, "64-bit", "32-bit")
                Case "win32_computersystem"
                    Values("Manufacturer") = Read("/sys/class/dmi/id/sys_vendor")
                    Values("Model") = Read("/sys/class/dmi/id/product_name")
                    Values("Domain") = Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties.DomainName
            End Select
        End Sub

        Private Shared Function Read(ByVal File As String) As String
            Return If(IO.File.Exists(File), IO.File.ReadAllText(File).Trim, Nothing)
        End Function

        ''' <summary>The value of the first line of File that starts with Key.</summary>
        Private Shared Function Field(ByVal File As String, ByVal Key As String, ByVal Separator As String) As String
            If Not IO.File.Exists(File) Then Return Nothing
            Dim line = IO.File.ReadLines(File).FirstOrDefault(Function(l) l.StartsWith(Key) AndAlso l.Contains(Separator))
            Return line?.Substring(line.IndexOf(Separator) + 1).Trim
        End Function
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementClass
        Implements IDisposable
        Private ReadOnly ClassName As String

        Public Sub New(ByVal Path As String)
            ClassName = Path
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            Return Instances(ClassName)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Friend Shared Function Instances(ByVal ClassName As String) As ManagementObjectCollection
            Dim c As New ManagementObjectCollection
            If {"win32_processor", "win32_operatingsystem", "win32_computersystem"}.Contains(ClassName.ToLowerInvariant) Then c.Add(New ManagementObject(ClassName))
            Return c
        End Function
    End Class

    Public Class ManagementObjectSearcher
        Implements IDisposable
        Public Property Query As New ObjectQuery

        Public Sub New()
        End Sub

        Public Sub New(ByVal QueryString As String)
            Query.QueryString = QueryString
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>Runs "SELECT * FROM class [WHERE ...]" for the class alone.</summary>
        Public Function [Get]() As ManagementObjectCollection
            Return ManagementClass.Instances(Text.RegularExpressions.Regex.Match(Query.QueryString, "FROM\s+(\w+)", Text.RegularExpressions.RegexOptions.IgnoreCase).Groups(1).Value)
        End Function
    End Class
End Namespace
