Imports System.IO
Imports Microsoft.Win32
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table
Imports Xunit

''' <summary>
''' CloudRunCheckOut.exe is run as the scheduler runs it, against blobs in azurite (npm, on
''' loopback), the table-service stand-in and the It6wapp stand-in, which hands out that storage.
''' </summary>
Public Class CloudBackupTests
    Implements IDisposable

    Private ReadOnly Base As New TestBase()
    Private ReadOnly Azurite As Process
    Private ReadOnly Service As ServiceModel.ServiceHost
    Private ReadOnly Tables As Net.HttpListener
    Private ReadOnly Storage As CloudStorageAccount =
        CloudStorageAccount.Parse("AccountName=devstoreaccount1;AccountKey=Eby8vdM02xNOcqFlqUwJPLlmEtlCDXJ1OUzFT50uSRZ6IFsuFq2UVErCz4I6tq/K1SZFPTOtr/KBHBeksoGMGw==;BlobEndpoint=http://127.0.0.1:10100/devstoreaccount1;TableEndpoint=http://127.0.0.1:10112/devstoreaccount1")

    Public Sub New()
        Azurite = Process.Start(New ProcessStartInfo("azurite-blob", "--silent --inMemoryPersistence --blobHost 127.0.0.1 --blobPort 10100") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Tables = AzureTable.Serve("http://127.0.0.1:10112/", Path.Combine(Base.Folder, "tables"))
        Dim setting As String = Path.Combine(Base.Folder, "It6wapp.xml")
        File.WriteAllText(setting, "<It6wappSetting><Url>http://127.0.0.1:18733/It6wapp</Url>" &
            "<Account Account=""1234567890"" Password=""1234"" Storage=""devstoreaccount1;BlobEndpoint=http://127.0.0.1:10100/devstoreaccount1;TableEndpoint=http://127.0.0.1:10112/devstoreaccount1"" AccessKey=""" & Storage.Credentials.ExportBase64EncodedKey & """/></It6wappSetting>")
        Service = It6wappHost.Open(setting)
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE")
            key.SetValue("CLOUD_BACKUP_EXT", ".jpg,.xml")
            key.SetValue("CLOUD_BACKUP_SUPPORT_NO", "1234567890")
            key.SetValue("CLOUD_BACKUP_CHK_NO", "1234")
        End Using
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Cyvinex\DE")
            key.DeleteValue("LAST_CLOUD_BACKUP_DATE", False)
        End Using
        Make("Master\a.xml", "a")
        Make("Master\sub\b.xml", "b")
        Make("12\IMG1.jpg", "one")
        Make("12\KI12.xml", "patient")
        Make("12\Thumbnail\IMG1.jpg", "thumb")
        Make("12\note.txt", "not listed")
        Make("34\IMG2.jpg", "two")
        Dim t As Date = Now.AddSeconds(30)
        Do Until Listening() OrElse Now > t
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Azurite.Kill()
        Azurite.WaitForExit()
        Service.Close()
        Tables.Close()
        Base.Dispose()
    End Sub

    Private Function Listening() As Boolean
        Try
            Using c As New Net.Sockets.TcpClient("127.0.0.1", 10100)
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub Make(ByVal Name As String, ByVal Text As String)
        Dim p As String = Path.Combine(Base.Folder, Name.Replace("\", Path.DirectorySeparatorChar))
        Directory.CreateDirectory(Path.GetDirectoryName(p))
        File.WriteAllText(p, Text)
    End Sub

    Private Function Run(ByVal ParamArray Args As String()) As Integer
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CloudRunCheckOut.exe")
        Dim a As String = String.Join(" ", Args.Select(Function(x) """" & x & """"))
        Using p As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & a) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    Private Function Blob(ByVal Container As String, ByVal Name As String) As String
        Dim b = Storage.CreateCloudBlobClient().GetContainerReference(Container).GetBlockBlobReference(Name)
        Return If(b.Exists(), b.DownloadText(), Nothing)
    End Function

    Private Function Rows(ByVal Table As String) As List(Of FileEntity)
        Return Storage.CreateCloudTableClient().GetTableReference(Table).ExecuteQuery(New TableQuery(Of FileEntity)).ToList
    End Function

    Private Function Status() As String
        Return File.ReadAllText(Path.Combine(Base.Folder, "LOG", Environment.MachineName, "Cloud.txt")).Trim
    End Function

    Private Function Md5(ByVal Text As String) As String
        Return String.Concat(Security.Cryptography.MD5.Create().ComputeHash(Text.Select(Function(c) CByte(AscW(c))).ToArray).Select(Function(b) b.ToString("X2")))
    End Function

    <Fact>
    Public Sub AllBacksUpEveryPatientAndTheMaster()
        Assert.Equal(0, Run("/ALL"))

        Assert.Equal("one", Blob("data12", "IMG1.jpg"))
        Assert.Equal("patient", Blob("data12", "KI12.xml"))
        Assert.Null(Blob("data12", "Thumbnail:IMG1.jpg"))
        Assert.Null(Blob("data12", "note.txt"))
        Assert.Equal("two", Blob("data34", "IMG2.jpg"))
        Assert.Equal("b", Blob("master", "sub:b.xml"))
        Assert.Equal({"IMG1.jpg", "KI12.xml"}, Rows("upfiles12").Select(Function(r) r.RowKey).OrderBy(Function(r) r))
        Assert.Equal(Md5("one"), Rows("upfiles12").Single(Function(r) r.RowKey = "IMG1.jpg").MD5)
        Assert.Equal({"BS.xml", "a.xml", "sub:b.xml"}, Rows("master").Select(Function(r) r.RowKey).OrderBy(Function(r) r, StringComparer.Ordinal))
        Assert.Equal("0", Status())
        Assert.Equal(Today.ToString("yyyy/MM/dd"), File.ReadAllText(Path.Combine(Base.Folder, "LOG", "LastBackup.txt")).Trim)
    End Sub

    <Fact>
    Public Sub WithoutArgumentsThePatientsLoggedSinceTheLastBackupAreTaken()
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Cyvinex\DE")
            key.SetValue("LAST_CLOUD_BACKUP_DATE", Today.AddDays(-3).ToString("yyyy/MM/dd"))
        End Using
        Make("LOG\" & Today.AddDays(-4).ToString("yyyyMMdd") & "\PC_log.txt", Now.ToString & vbTab & "DE" & vbTab & "34" & vbTab & "name" & vbTab & "save" & vbTab & "0")
        Make("LOG\" & Today.AddDays(-5).ToString("yyyyMMdd") & "\PC_log.txt", Now.ToString & vbTab & "DE" & vbTab & "12" & vbTab & "name" & vbTab & "save" & vbTab & "0")

        Assert.Equal(0, Run())

        Assert.Equal("two", Blob("data34", "IMG2.jpg"))
        Assert.Null(Blob("data12", "IMG1.jpg"))
    End Sub

    <Fact>
    Public Sub ListedPatientsAreTaken()
        Assert.Equal(0, Run("12 x"))

        Assert.Equal("one", Blob("data12", "IMG1.jpg"))
        Assert.Null(Blob("data34", "IMG2.jpg"))
    End Sub

    <Fact>
    Public Sub ExtensionsListedWithASpaceAfterTheCommaAreTaken()
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE")
            key.SetValue("CLOUD_BACKUP_EXT", ".xml, .jpg")
        End Using
        Assert.Equal(0, Run("12"))

        Assert.Equal("one", Blob("data12", "IMG1.jpg"))
    End Sub

    <Fact>
    Public Sub MasterFilesDeletedHereArePurgedFromTheCloud()
        Assert.Equal(0, Run("12"))
        File.Delete(Path.Combine(Base.Folder, "Master", "sub", "b.xml"))

        Assert.Equal(0, Run("12"))

        Assert.Null(Blob("master", "sub:b.xml"))
        Assert.Equal("a", Blob("master", "a.xml"))
        Assert.DoesNotContain("sub:b.xml", Rows("master").Select(Function(r) r.RowKey))
    End Sub

    <Fact>
    Public Sub OnlyChangedFilesAreUploadedAgainAndPurgedEntriesNever()
        Assert.Equal(0, Run("12"))
        Dim t = Storage.CreateCloudTableClient()
        For Each name In {"master", "upfiles12"}
            Dim r = Rows(name).First(Function(x) x.RowKey = "a.xml" OrElse x.RowKey = "KI12.xml")
            r.Purge = True
            t.GetTableReference(name).Execute(TableOperation.Replace(r))
        Next
        Make("12\IMG1.jpg", "one, changed")
        Make("12\KI12.xml", "patient, changed")
        Make("Master\a.xml", "a, changed")

        Assert.Equal(0, Run("12"))

        Assert.Equal("one, changed", Blob("data12", "IMG1.jpg"))
        Assert.Equal(Md5("one, changed"), Rows("upfiles12").Single(Function(r) r.RowKey = "IMG1.jpg").MD5)
        Assert.Equal("patient", Blob("data12", "KI12.xml"))
        Assert.Equal("a", Blob("master", "a.xml"))
    End Sub

    <Fact>
    Public Sub ExitCodesAreWrittenToCloudTxt()
        ' A table row that the service refuses is an upload error: the last backup date stays.
        Make("12\a#b.jpg", "bad key")
        Assert.Equal(9, Run("12"))
        Assert.Equal("9", Status())
        Assert.False(File.Exists(Path.Combine(Base.Folder, "LOG", "LastBackup.txt")))

        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE")
            key.SetValue("CLOUD_BACKUP_CHK_NO", "9999")
        End Using
        Assert.Equal(5, Run("12"))
        Assert.Equal("5", Status())

        Service.Close()
        Assert.Equal(6, Run("12"))
        Assert.Equal("6", Status())

        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE")
            key.SetValue("CLOUD_BACKUP_EXT", "")
        End Using
        Assert.Equal(8, Run("12"))
        Assert.Equal("8", Status())

        ' The base folder is checked before anything else.
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE")
            key.SetValue("BaseFolder", Path.Combine(Base.Folder, "gone"))
        End Using
        Assert.Equal(2, Run("12"))
    End Sub
End Class
