Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' The stand-ins of the programs that the data utility starts (robocopy, schtasks, AutoBackUp, the
''' chart programs) lie beside the tests: the current folder is the System folder under Mono, and
''' InstallDir points there too.
''' </summary>
Public Class DataUtilityTests
    Private Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Private Shared ReadOnly Day As String = Today.ToString("yyyyMMdd")

    Public Sub New()
        Directory.SetCurrentDirectory(Bin)
    End Sub

    Private Shared Sub SetKey(Key As String, Name As String, Value As Object)
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\" & Key)
            k.SetValue(Name, Value)
            k.Flush()
        End Using
    End Sub

    Private Shared Sub Put(Folder As String, Name As String, Optional Text As String = "data")
        Dim F As String = Path.Combine(Folder, Name)
        Directory.CreateDirectory(Path.GetDirectoryName(F))
        File.WriteAllText(F, Text)
    End Sub

    Private Shared Function Names(Folder As String) As String()
        Return Directory.GetFileSystemEntries(Folder, "*", SearchOption.AllDirectories).Select(Function(p) p.Substring(Folder.Length + 1)).OrderBy(Function(p) p, StringComparer.Ordinal).ToArray
    End Function

    ''' <summary>Runs DataUtility.exe as the program, with these arguments.</summary>
    Private Shared Function Run(ParamArray Args As String()) As Integer
        Dim Line As String = """" & Path.Combine(Bin, "DataUtility.exe") & """ " & String.Join(" ", Args.Select(Function(a) """" & a & """"))
        Using p As Process = Process.Start(New ProcessStartInfo("mono", Line) With {.UseShellExecute = False, .WorkingDirectory = Bin})
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>Shows FrmMain, lets Prepare fill it in, clicks and answers the dialogs.</summary>
    Private Shared Function Click(Prepare As Func(Of FrmMain, Button), ParamArray Inputs As String()) As List(Of String)
        Using f As New FrmMain
            f.Show()
            Dim Cmd As Button = Prepare(f)
            Dim d As New Dialogs(f, Inputs)
            Cmd.PerformClick()
            d.Dispose()
            Return d.Seen
        End Using
    End Function

    <Fact>
    Public Sub DashCWritesTheDataFlagOnceTheBackupDriveIsThere()
        Using base As New TestBase()
            Dim Common As String = Path.Combine(base.Folder, "common")
            Directory.CreateDirectory(Common)
            SetKey("Common", "CommonFolder", Common)
            SetKey("DE", "NorretraBackUpDrive", Path.Combine(base.Folder, "drive"))
            Assert.Equal(0, Run("-c"))
            Assert.True(Directory.Exists(Path.Combine(base.Folder, "drive")))
            Assert.Equal({"[DATA]", "LNG_DATA=0"}, File.ReadAllLines(Path.Combine(Common, "HN.ini")))
            SetKey("DE", "NorretraBackUpDrive", "")
        End Using
    End Sub

    <Fact>
    Public Sub RetryWritesTheDataFlagOnlyWhenTheDriveCanBeReached()
        Using base As New TestBase(), f As New FrmRetry With {.BackupFolder = "/proc/no-drive", .CommonFolder = base.Folder}
            f.Show()
            Using d As New Dialogs(f)
                f.CmdRetry.PerformClick()
                Assert.False(File.Exists(Path.Combine(base.Folder, "HN.ini")))
                f.BackupFolder = Path.Combine(base.Folder, "drive")
                f.CmdRetry.PerformClick()
            End Using
            Assert.Equal({"[DATA]", "LNG_DATA=0"}, File.ReadAllLines(Path.Combine(base.Folder, "HN.ini")))
            Assert.Equal(DialogResult.OK, f.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub DashHMirrorsTheDataIntoTheDriveAndMarksTheBackup()
        Dim Drive As String = Path.Combine(Path.GetTempPath, "cyvinex-drive-" & Guid.NewGuid.ToString("N"))
        Using base As New TestBase()
            Put(base.Folder, "12/IMG1.jpg", "photo")
            Assert.Equal(0, Run("-h", "-d", Drive))
            Assert.Equal("photo", File.ReadAllText(Path.Combine(Drive, "DCF", "12", "IMG1.jpg")))
            Assert.Equal(Today.ToString("yyyy/MM/dd"), File.ReadAllLines(Path.Combine(base.Folder, "LOG", "LastBackup.txt"))(0))
            Assert.True(File.Exists(Path.Combine(base.Folder, "LOG", "DCFBackupLog", Day & ".txt")))
        End Using
        Directory.Delete(Drive, True)
    End Sub

    <Fact>
    Public Sub BackupMirrorsTheDataIntoADatedFolder()
        Dim Target As String = Path.Combine(Path.GetTempPath, "cyvinex-backup-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Target)
        Using base As New TestBase()
            Put(base.Folder, "12/IMG1.jpg", "photo")
            Dim Seen = Click(Function(f)
                                 f.tB.Text = Target
                                 f.ChkWindowOpen.Checked = False
                                 Return f.CmdBackup
                             End Function)
            Assert.Equal("正常に終了しました", Seen.Last)
            Dim Copy As String = Path.Combine(Target, "DCF" & Day)
            Assert.Equal(Names(base.Folder).Where(Function(n) Not n.StartsWith("LOG")), Names(Copy).Where(Function(n) Not n.StartsWith("LOG")))
            Assert.Equal(Today.ToString("yyyy/MM/dd"), File.ReadAllLines(Path.Combine(base.Folder, "LOG", "LastBackup.txt"))(0))
        End Using
        Directory.Delete(Target, True)
    End Sub

    <Fact>
    Public Sub RestoreMirrorsTheBackupIntoTheDataAndKeepsItsLog()
        Dim Backup As String = Path.Combine(Path.GetTempPath, "cyvinex-restore-" & Guid.NewGuid.ToString("N"))
        Using base As New TestBase()
            Put(base.Folder, "12/IMG1.jpg", "changed")
            Directory.CreateDirectory(Path.Combine(base.Folder, "LOG"))
            Put(Backup, "BS.xml", File.ReadAllText(Path.Combine(base.Folder, "BS.xml")))
            Put(Backup, "12/IMG1.jpg", "photo")
            Put(Backup, "12/IMG2.jpg", "second")
            Directory.CreateDirectory(Path.Combine(Backup, "LOG"))
            Dim Seen = Click(Function(f)
                                 f.tR.Text = Backup
                                 f.ChkWindowOpen.Checked = False
                                 Return f.CmdRestore
                             End Function)
            Assert.Equal("正常に終了しました", Seen.Last)
            Assert.Equal("photo", File.ReadAllText(Path.Combine(base.Folder, "12", "IMG1.jpg")))
            Assert.Equal("second", File.ReadAllText(Path.Combine(base.Folder, "12", "IMG2.jpg")))
            Assert.True(File.Exists(Path.Combine(base.Folder, "LOG", "DCFRestoreLog" & Day & ".txt")))
        End Using
        Directory.Delete(Backup, True)
    End Sub

    <Fact>
    Public Sub ScheduleRegistersTheDailyAutoBackupTask()
        Using base As New TestBase()
            SetKey("DE", "InstallDir", Bin)
            Dim Target As String = Path.Combine(base.Folder, "auto")
            Directory.CreateDirectory(Target)
            Dim Seen = Click(Function(f)
                                 f.ChkA.Checked = True
                                 f.tA.Text = Target
                                 f.CmbTime.SelectedIndex = 2
                                 Return f.CmdReMake
                             End Function)
            Dim Task As String = File.ReadAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Tasks", "DCFAutoBackUp"))
            Assert.Contains("Task To Run: " & Path.Combine(Bin, "AutoBackUp.exe"), Task)
            Assert.Contains("Start Time: 03:00", Task)
            Using k As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Cyvinex\DE")
                Assert.Equal("2", k.GetValue("AutoBackupTimeIndex"))
                Assert.Equal(Target, k.GetValue("AutoBackupFolder"))
                Assert.Equal(1, k.GetValue("AutoBackupCheck"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MergeMovesTheWrongChartIntoTheRightOne()
        Using base As New TestBase()
            Dim gr As New GlobalRegistry(False, True)
            gr.SetKanjya(New KanjyaItem With {.KaruteNo = "12", .KanjyaMei = "山田 花子"})
            gr.SetKanjya(New KanjyaItem With {.KaruteNo = "34", .KanjyaMei = "山田 花子"})
            Put(base.Folder, "12/IMG1.jpg", "photo")
            Put(base.Folder, "12/12_1.csv")
            Put(base.Folder, "34/34_1.csv", "own")
            Dim Seen = Click(Function(f) f.CmdKT, "12", "34")
            Assert.False(Directory.Exists(Path.Combine(base.Folder, "12")))
            Assert.Equal({"34_1.csv", "IMG1.jpg", "KI34.xml"}, Names(Path.Combine(base.Folder, "34")))
            Assert.Equal("own", File.ReadAllText(Path.Combine(base.Folder, "34", "34_1.csv")))
        End Using
    End Sub

    <Fact>
    Public Sub WipeKeepsOnlyTheMastersAndTheLog()
        Using base As New TestBase()
            Put(base.Folder, "master/StdMovie.xml")
            Put(base.Folder, "12/IMG1.jpg")
            Put(base.Folder, "Import/a.jpg")
            Click(Function(f) f.CmdSyokika)
            Assert.Equal({"BS.xml", "LOG", "master", "master/StdMovie.xml"}, Names(base.Folder))
        End Using
    End Sub

    <Fact>
    Public Sub RenumberPadsAndStripsThePatientFoldersAndTheirFiles()
        Using base As New TestBase()
            Put(base.Folder, "0034/KI0034.xml")
            Put(base.Folder, "0034/0034_1.csv")
            Put(base.Folder, "5/IMG1.jpg")
            Click(Function(f) f.Cmd10)
            Assert.Equal({"0000000005", "0000000005/IMG1.jpg", "0000000034", "0000000034/0000000034_1.csv", "0000000034/KI0000000034.xml", "BS.xml", "LOG"}, Names(base.Folder))
            Click(Function(f) f.CmdN)
            Assert.Equal({"34", "34/34_1.csv", "34/KI34.xml", "5", "5/IMG1.jpg", "BS.xml", "LOG"}, Names(base.Folder))
        End Using
    End Sub

    <Fact>
    Public Sub RebuildStartsEachExamsProgramForItsChartAndDay()
        Using base As New TestBase()
            SetKey("DE", "InstallDir", Bin)
            Put(base.Folder, "12/Clinical/PLAQUE20240105.xml")
            Put(base.Folder, "12/Clinical/QUOTATION202403010001.xml")
            Put(base.Folder, "34/Clinical/POCKET20240201.xml")
            Put(base.Folder, "34/Clinical/KOKU20240202.xml")
            Assert.Equal("終了しました", Click(Function(f) f.CmdClinicalPIC).Last)
            ' Without the programs each exam is logged as failed.
            SetKey("DE", "InstallDir", base.Folder)
            Dim Log As String = Click(Function(f) f.CmdClinicalPIC).Last
            Assert.Equal(4, Log.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Length)
        End Using
    End Sub

    <Fact>
    Public Sub DeleteExamImagesRemovesEveryCPFolder()
        Using base As New TestBase()
            Put(base.Folder, "12/CP/PLAQUE20240105.jpg")
            Put(base.Folder, "12/IMG1.jpg")
            Put(base.Folder, "34/CP/POCKET20240201.jpg")
            Click(Function(f) f.CmdCPDelete)
            Assert.Equal({"12", "12/IMG1.jpg", "34", "BS.xml", "LOG"}, Names(base.Folder))
        End Using
    End Sub
End Class
