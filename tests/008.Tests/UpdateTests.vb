Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Each test runs the updater's Main on a data folder, install folder and system folder of its own,
''' with the stand-ins DSet.exe and RegeDll.exe in the install folder and iisreset.exe on PATH. Main
''' waits ten seconds after stopping the helper programs, so each test takes that long.
''' </summary>
Public Class UpdateTests
    Implements IDisposable

    Private ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly Home As String = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
    Private ReadOnly Base As New TestBase
    Private ReadOnly Install As String = Path.Combine(Base.Folder, "install")
    Private ReadOnly Sys As String = Path.Combine(Base.Folder, "system")

    Public Sub New()
        Environment.SetEnvironmentVariable("PATH", Bin & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Directory.CreateDirectory(Install)
        For Each f In {"DSet.exe", "RegeDll.exe"}
            File.Copy(Path.Combine(Bin, f), Path.Combine(Install, f))
        Next
        For Each f In {"DSet.log", "RegeDll.log", "iisreset.log"}
            File.Delete(Path.Combine(Home, f))
        Next
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE")
            key.SetValue("InstallDir", Install)
            key.SetValue("SystemFolder", Sys)
            key.DeleteValue("Version", False)
            key.DeleteValue("PRINT_ENGINE", False)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Base.Dispose()
    End Sub

    Private Sub Steps(ParamArray VersionPairs As String())
        Directory.CreateDirectory(Path.Combine(Base.Folder, "master"))
        File.WriteAllText(Path.Combine(Base.Folder, "master", "v.xml"), "<ArrayOfVersionItem>" & String.Concat(VersionPairs.Select(Function(p) "<VersionItem OldVersion=""" & p.Split(">"c)(0) & """ NewVersion=""" & p.Split(">"c)(1) & """/>")) & "</ArrayOfVersionItem>")
    End Sub

    Private Sub Ship(RelativePath As String, Text As String)
        Dim f As String = Path.Combine(Base.Folder, "Master", "dSys", RelativePath)
        Directory.CreateDirectory(Path.GetDirectoryName(f))
        File.WriteAllText(f, Text)
    End Sub

    ''' <summary>Runs Main, answering each screen with Enter, and returns what it wrote.</summary>
    Private Function Run() As String
        Dim Out As New StringWriter
        Dim OldOut = Console.Out, OldIn = Console.In
        Console.SetOut(Out)
        Console.SetIn(New StringReader(vbLf & vbLf & vbLf))
        Try
            ' Waits at most a minute, so a step that never ends fails the test.
            Assert.True(Task.Run(Sub() Module1.Main()).Wait(60000))
        Finally
            Console.SetOut(OldOut)
            Console.SetIn(OldIn)
        End Try
        Return Out.ToString
    End Function

    Private Function Started(Program As String) As Boolean
        ' The stand-ins are started without waiting, so give them a moment to write.
        Dim f As String = Path.Combine(Home, Program & ".log")
        For i = 1 To 50
            If File.Exists(f) Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    Private Function Version() As Object
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Cyvinex\DE")
            Return key.GetValue("Version")
        End Using
    End Function

    <Fact>
    Public Sub StepsAreCopiedAndRecordedThenDSetStarts()
        ' A helper program that holds files open; the copy of sleep runs under its name.
        Dim Helper As String = Path.Combine(Base.Folder, "CheckAsahi")
        File.Copy("/bin/sleep", Helper)
        Using p As Process = Process.Start(Helper, "60")
            Steps("6>6.1", "6.1>6.2", "6.2>6.2", "7>8")
            Ship("6.10\Plus\PdfViewer1.dll", "engine 1")
            Ship("6.10\Plus\PdfViewer2.dll", "engine 2")
            Ship("6.10\Sys\drivers\cvx.sys", "driver")
            Ship("6.10\DCF\Master\Keep.xml", "shipped")
            Ship("6.10\DCF\Master\Over.xml", "shipped")
            Ship("6.10\DCF\Master\Over.xml.ow", "")
            Ship("6.20\Plus\Help\index.html", "help 6.20")
            Ship("6.20\DCF\Master\Koku.xml", "new")
            Directory.CreateDirectory(Path.Combine(Base.Folder, "Master"))
            File.WriteAllText(Path.Combine(Base.Folder, "Master", "Keep.xml"), "clinic")
            File.WriteAllText(Path.Combine(Base.Folder, "Master", "Over.xml"), "clinic")
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE")
                key.SetValue("PRINT_ENGINE", 0)
            End Using

            Dim Screen As String = Run()

            Assert.True(p.HasExited)
            Assert.True(Started("iisreset"))
            Assert.Equal("6.20", Version())
            Assert.Equal("help 6.20", File.ReadAllText(Path.Combine(Install, "Help", "index.html")))
            Assert.Equal("engine 1", File.ReadAllText(Path.Combine(Install, "PdfViewer.dll")))
            Assert.Equal("driver", File.ReadAllText(Path.Combine(Sys, "drivers", "cvx.sys")))
            Assert.Equal("clinic", File.ReadAllText(Path.Combine(Base.Folder, "Master", "Keep.xml")))
            Assert.Equal("shipped", File.ReadAllText(Path.Combine(Base.Folder, "Master", "Over.xml")))
            Assert.Equal("new", File.ReadAllText(Path.Combine(Base.Folder, "Master", "Koku.xml")))
            Assert.False(File.Exists(Path.Combine(Base.Folder, "Master", "dSys", "6.10", "DCF", "Master", "Over.xml.ow")))
            Assert.Contains("6.20へのアップデートが、終了しました", Screen)
            Assert.Contains("コンピュータの再起動を行って下さい", Screen)
            Assert.True(Started("RegeDll"))
            Assert.True(Started("DSet"))
        End Using
    End Sub

    <Fact>
    Public Sub NewUpdaterStopsTheStepsAndDSetStarts()
        Steps("6>6.1")
        Ship("6.10\Plus\DE.exe", "DE 6.10")
        File.WriteAllText(Path.Combine(Install, "NewUpdateRun.exe"), "")
        File.WriteAllText(Path.Combine(Install, "PdfViewer2.dll"), "engine 2")

        Dim Screen As String = Run()

        Assert.Null(Version())
        Assert.False(File.Exists(Path.Combine(Install, "DE.exe")))
        Assert.Equal("engine 2", File.ReadAllText(Path.Combine(Install, "PdfViewer.dll")))
        Assert.Contains("「管理者として実行」を左クリックしてください。", Screen)
        Assert.True(Started("DSet"))
    End Sub

    <Fact>
    Public Sub NoMatchingStepShowsTheCurrentVersion()
        Steps("6>6.1")
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE")
            key.SetValue("Version", "6.50")
        End Using

        Assert.Contains("6.50へのアップデートが、終了しました", Run())
        Assert.True(Started("DSet"))
    End Sub

    <Fact>
    Public Sub UnreadableDataFolderEndsWithoutDSet()
        Dim Screen As String = Run()

        Assert.Contains("データフォルダにアクセスできません", Screen)
        Assert.False(Started("DSet"))
    End Sub
End Class
