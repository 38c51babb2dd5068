' Stand-in for the maker's WCF service It6wapp, which no registry serves: a small service on this
' machine with the two operations the suite calls. GetPassword answers from the service's own
' settings file (It6wapp.xml: its address and the cloud-backup accounts); SetLicense, the licence
' registration, always refuses. Start: mono It6wapp.exe [settings file].
Imports System.ServiceModel
Imports System.Xml.Serialization

<ServiceContract(Name:="It6wapp")>
Public Interface It6wappService
    <OperationContract>
    Function GetPassword(ByVal Account As String, ByVal Password As String) As Ref.It6wappCloudSetting
    <OperationContract>
    Function SetLicense(ByVal PID As String, ByVal FILE As String, ByVal Key As String, ByVal IV As String, ByVal TRIAL As Boolean) As String
End Interface

Public Class It6wappSetting
    <XmlElement> Public Property Url As String
    <XmlElement("Account")> Public Property Accounts As New List(Of It6wappAccount)
End Class

''' <summary>
''' One cloud-backup account: support number and check number as the clinic sends them, and the
''' storage account and key handed back for them.
''' </summary>
Public Class It6wappAccount
    <XmlAttribute> Public Property Account As String
    <XmlAttribute> Public Property Password As String
    <XmlAttribute> Public Property Storage As String
    <XmlAttribute> Public Property AccessKey As String
End Class

Public Class It6wapp
    Implements It6wappService

    Public Shared SettingFile As String

    Public Function GetPassword(ByVal Account As String, ByVal Password As String) As Ref.It6wappCloudSetting Implements It6wappService.GetPassword
        Dim s As It6wappSetting = GlobalRegistry.NXmlClass.LoadXmlClass(SettingFile, GetType(It6wappSetting))
        Dim a = s.Accounts.FirstOrDefault(Function(x) x.Account = Account AndAlso x.Password = Password)
        If a Is Nothing Then Return Nothing
        Return New Ref.It6wappCloudSetting With {.Storage = a.Storage, .AccessKey = a.AccessKey}
    End Function

    Public Function SetLicense(ByVal PID As String, ByVal FILE As String, ByVal Key As String, ByVal IV As String, ByVal TRIAL As Boolean) As String Implements It6wappService.SetLicense
        Return "99"
    End Function
End Class

Public Module It6wappHost
    Sub Main(ByVal args As String())
        Dim host As ServiceHost = Open(If(args.Length > 0, args(0), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "It6wapp.xml")))
        Console.WriteLine("It6wapp: " & host.BaseAddresses(0).ToString)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Opens the service at the address its settings file names.</summary>
    Public Function Open(ByVal SettingFile As String) As ServiceHost
        It6wapp.SettingFile = IO.Path.GetFullPath(SettingFile)
        Dim s As It6wappSetting = GlobalRegistry.NXmlClass.LoadXmlClass(It6wapp.SettingFile, GetType(It6wappSetting))
        Dim host As New ServiceHost(GetType(It6wapp), New Uri(s.Url))
        host.AddServiceEndpoint(GetType(It6wappService), New BasicHttpBinding() With {.HostNameComparisonMode = HostNameComparisonMode.Exact}, "")
        host.Open()
        Return host
    End Function
End Module
