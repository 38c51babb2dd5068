Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' The window's New refuses to go on without the clinic's licence info (Iin.xml with a PID) and
''' ends the process, and no licence is made here: the tests begin behind that check. Form's own
''' constructor and the designer's InitializeComponent run, gr and IInfo get what New reads, and the
''' window's Load and FormClosing handlers are joined as New joins them.
''' </summary>
Public Class CloudBackupSettingTests
    Private Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    Public Sub New()
        Directory.SetCurrentDirectory(Bin)
    End Sub

    Private Shared Function Behind() As FrmMain
        Dim f As FrmMain = DirectCast(FormatterServices.GetUninitializedObject(GetType(FrmMain)), FrmMain)
        GetType(Form).GetConstructor(Type.EmptyTypes).Invoke(f, Nothing)
        GetType(FrmMain).GetMethod("InitializeComponent", Flags).Invoke(f, Nothing)
        GetType(FrmMain).GetField("gr", Flags).SetValue(f, New GlobalRegistry(True, False, False))
        GetType(FrmMain).GetField("IInfo", Flags).SetValue(f, New IINInfo With {.PID = "12345678"})
        AddHandler f.Load, DirectCast([Delegate].CreateDelegate(GetType(EventHandler), f, "FrmMain_Load"), EventHandler)
        AddHandler f.FormClosing, DirectCast([Delegate].CreateDelegate(GetType(FormClosingEventHandler), f, "FrmMain_FormClosing"), FormClosingEventHandler)
        Return f
    End Function

    ''' <summary>Values are set, and written out, before the window opens its keys: Mono reads a key
    ''' from its file when it is opened.</summary>
    Private Shared Sub SetValues(Root As RegistryKey, ParamArray Values As Object())
        Using k As RegistryKey = Root.CreateSubKey("Software\Cyvinex\DE")
            For i As Integer = 0 To Values.Length - 1 Step 2
                k.SetValue(CStr(Values(i)), Values(i + 1))
            Next
            k.Flush()
        End Using
    End Sub

    ''' <summary>The window's own registry access, through which its values are read back.</summary>
    Private Shared Function Reg(f As FrmMain) As GlobalRegistry
        Return DirectCast(GetType(FrmMain).GetField("gr", Flags).GetValue(f), GlobalRegistry)
    End Function

    Private Shared Function Click(f As FrmMain, Cmd As Button) As List(Of String)
        Using d As New Dialogs(f)
            Cmd.PerformClick()
            Return d.Seen
        End Using
    End Function

    <Fact>
    Public Sub LoadShowsTheStoredCloudBackupValues()
        Using base As New TestBase()
            SetValues(Registry.LocalMachine, "CLOUD_BACKUP_TIME_INDEX", "4", "CLOUD_BACKUP", 1, "CLOUD_BACKUP_THUM", 0, "CLOUD_BACKUP_CHK_NO", "87654321",
                      "CLOUD_BACKUP_EXT", ".xml,.jpg", "CLOUD_BACKUP_OLD_FLG", 1, "CLOUD_BACKUP_OLD_DATE", "2020/04/01")
            Dim f As FrmMain = Behind()
            f.Show()
            Assert.Equal("5:00", f.CmbCloudBackupTime.SelectedItem)
            Assert.True(f.ChkCloudBackup.Checked)
            Assert.False(f.ChkThum.Checked)
            Assert.Equal("87654321", f.tCBChkNo.Text)
            Assert.Equal(".xml,.jpg", f.tExtention.Text)
            Assert.True(f.ChkOld.Checked)
            Assert.Equal(#4/1/2020#, f.tDate.Value)
            f.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub SaveWritesTheValuesWithTheClinicsSupportNumber()
        Using base As New TestBase(), f As FrmMain = Behind()
            f.Show()
            f.tCBChkNo.Text = "87654321"
            f.tExtention.Text = ".jpg,.avi,.pdf"
            f.ChkThum.Checked = True
            f.ChkOld.Checked = True
            f.tDate.Value = #3/2/2021#
            Assert.Equal("保存しました", Click(f, f.CmdSave).Last)
            With Reg(f).regkey
                Assert.Equal("87654321", .GetValue("CLOUD_BACKUP_CHK_NO"))
                Assert.Equal("12345678", .GetValue("CLOUD_BACKUP_SUPPORT_NO"))
                Assert.Equal(".jpg,.avi,.pdf,.xml", .GetValue("CLOUD_BACKUP_EXT"))
                Assert.Equal(1, .GetValue("CLOUD_BACKUP_THUM"))
                Assert.Equal(0, .GetValue("CLOUD_BACKUP_ALL_EXT_FLG"))
                Assert.Equal(1, .GetValue("CLOUD_BACKUP_OLD_FLG"))
                Assert.Equal("2021/03/02", .GetValue("CLOUD_BACKUP_OLD_DATE"))
            End With
        End Using
    End Sub

    <Fact>
    Public Sub SaveRefusesAnExtensionWithTwoPeriodsAndWritesNothing()
        Using base As New TestBase()
            SetValues(Registry.LocalMachine, "CLOUD_BACKUP_EXT", ".xml")
            Dim f As FrmMain = Behind()
            f.Show()
            f.tExtention.Text = ".xml,.tar.gz"
            Assert.Equal({"拡張子に不正な情報が含まれています", "処理を中断しました"}, Click(f, f.CmdSave))
            Assert.Equal(".xml", Reg(f).regkey.GetValue("CLOUD_BACKUP_EXT"))
            f.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub StandardExtensionsAreAddedToTheList()
        Using base As New TestBase(), f As FrmMain = Behind()
            f.Show()
            f.tExtention.Text = ".pdf,.jpg"
            f.CmdAll.PerformClick()
            Assert.Equal(".pdf,.jpg,.xml,.csv,.avi", f.tExtention.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ExtensionsAfterACommaAndSpaceAreNotAddedAgain()
        Using base As New TestBase(), f As FrmMain = Behind()
            f.Show()
            f.tExtention.Text = ".xml, .csv, .jpg, .avi"
            f.CmdAll.PerformClick()
            Assert.Equal(".xml, .csv, .jpg, .avi", f.tExtention.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ScheduleRegistersTheDailyTaskAndCanAskForAFullBackup()
        Using base As New TestBase()
            SetValues(Registry.LocalMachine, "InstallDir", Bin)
            SetValues(Registry.CurrentUser, "LAST_CLOUD_BACKUP_DATE", "2024/05/01")
            Dim f As FrmMain = Behind()
            f.Show()
            f.CmbCloudBackupTime.SelectedIndex = 1
            Click(f, f.CmdReMake)
            Dim Task As String = File.ReadAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Tasks", "DCFCloudBackUp"))
            Assert.Contains("Task To Run: " & Path.Combine(Bin, "CloudRunCheckOut.exe"), Task)
            Assert.Contains("Start Time: 02:00", Task)
            Assert.Equal("1", Reg(f).regkey.GetValue("CLOUD_BACKUP_TIME_INDEX"))
            Assert.Equal("", Reg(f).regkey2.GetValue("LAST_CLOUD_BACKUP_DATE"))
            f.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub ClosingStoresTheEnableFlagAndClearsTheResult()
        Using base As New TestBase(), f As FrmMain = Behind()
            f.Show()
            f.ChkCloudBackup.Checked = True
            f.Close()
            Assert.Equal(1, Reg(f).regkey.GetValue("CLOUD_BACKUP"))
            Assert.Equal(0, Reg(f).regkey2.GetValue("CLOUD_BACKUP_RESULT"))
        End Using
    End Sub
End Class
