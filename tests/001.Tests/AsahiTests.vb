Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class AsahiTests

    ''' <summary>
    ''' The form without its load handler, which waits 60 s whenever the program has arguments
    ''' (the test runner's); the load is tested by starting the program itself.
    ''' </summary>
    Private Class Form
        Inherits FrmMain
        Protected Overrides Sub OnLoad(e As EventArgs)
        End Sub
    End Class

    <Fact>
    Public Sub RelayPicturesAreImportedOnTheTimerUntilStopped()
        Using base As New TestBase()
            Dim relay = Path.Combine(base.Folder, "relay")
            Directory.CreateDirectory(relay)
            SavePicture(Path.Combine(relay, "12_0007109.jpg"), Tag:=&H10ES, Text:="2023:05:17 10:11:12")
            SavePicture(Path.Combine(relay, "12_0008000.jpg"))
            File.SetLastWriteTime(Path.Combine(relay, "12_0008000.jpg"), #1/2/2022 3:00:00 PM#)
            File.WriteAllText(Path.Combine(relay, "12_0009300.jpg"), "no picture")
            SavePicture(Path.Combine(relay, "unnamed.jpg"))

            Using f As New Form
                f.Show()
                f.tFil.Text = relay
                f.Tim.Interval = 200
                f.CmdStart.PerformClick()
                Assert.True(f.Tim.Enabled)
                Dim limit = Now.AddSeconds(10)
                While File.Exists(Path.Combine(relay, "12_0008000.jpg")) AndAlso Now < limit
                    Application.DoEvents()
                End While
                f.CmdStart.PerformClick()
                Assert.False(f.Tim.Enabled)
                Assert.Contains("連携を停止しました", f.LOG.Text)
            End Using

            Dim import = Path.Combine(base.Folder, "12", "Import")
            Dim dental = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(import, "0007.xml"), GetType(ImageInfomation)), ImageInfomation)
            Assert.Equal(ExeIDEnum.Asahi, dental.ExeID)
            Assert.Equal(ImageTypeEnum.Dental, dental.ImageType)
            Assert.Equal(#5/17/2023#, dental.ImageDate)
            ' Code 09 is tooth 21.
            Assert.Equal({21}, Enumerable.Range(0, 91).Where(Function(i) dental.D(i) = "1"))
            Dim pano = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(import, "0008.xml"), GetType(ImageInfomation)), ImageInfomation)
            Assert.Equal(ImageTypeEnum.Panorama, pano.ImageType)
            Assert.Equal(#1/2/2022#, pano.ImageDate)
            Using img = Image.FromFile(Path.Combine(import, "0007.jpg"))
                Assert.Equal(Imaging.PixelFormat.Format24bppRgb, img.PixelFormat)
            End Using
            ' A file that is no picture, and a name without a chart number, stay in the relay folder.
            Assert.Equal({"12_0009300.jpg", "unnamed.jpg"}, Directory.GetFiles(relay).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(p) p))
            Assert.False(File.Exists(Path.Combine(import, "0009.xml")))
            Dim log = File.ReadAllText(Path.Combine(base.Folder, "LOG", "Import", "Asahi" & Today.ToString("yyyyMMdd") & ".txt"))
            Assert.Contains("カルテ番号：12 ID:0007を保存しました", log)
            Assert.Contains(Path.Combine(relay, "12_0009300.jpg"), log)
        End Using
    End Sub

    <Fact>
    Public Sub RelayFolderIsChosenInTheFolderDialog()
        Using base As New TestBase(), f As New Form
            f.Show()
            f.FBD.SelectedPath = base.Folder
            Answer(f, Sub() f.CmdFolder.PerformClick(), Function(d) True)
            Assert.Equal(base.Folder, f.tFil.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingHidesToTheTrayAndTheCloseButtonEndsAndSavesTheFolder()
        Using base As New TestBase(), f As New Form
            f.Show()
            f.tFil.Text = base.Folder
            f.Close()
            Assert.False(f.Visible)
            Assert.True(f.NI.Visible)
            GetType(FrmMain).GetMethod("NI_DoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.NI, EventArgs.Empty})
            Assert.True(f.Visible)
            Assert.False(f.NI.Visible)
            Using New Dialogs(f)
                f.CmdClose.PerformClick()
            End Using
            Assert.True(f.IsDisposed)
            Using key = Registry.CurrentUser.OpenSubKey("Software\Cyvinex\DE\Temp")
                Assert.Equal(base.Folder, key.GetValue("ASAHI_RELAY"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub StartingTheProgramStartsPollingTheSavedFolderAndLogs()
        Using base As New TestBase()
            Using key = Registry.CurrentUser.CreateSubKey("Software\Cyvinex\DE\Temp")
                key.SetValue("ASAHI_RELAY", Path.Combine(base.Folder, "relay"))
            End Using
            Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CheckAsahi.exe")
            Dim log = Path.Combine(base.Folder, "LOG", "Import", "Asahi" & Today.ToString("yyyyMMdd") & ".txt")
            Using p = Process.Start(New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False})
                Dim limit = Now.AddSeconds(30)
                While Not File.Exists(log) AndAlso Not p.HasExited AndAlso Now < limit
                    Threading.Thread.Sleep(100)
                End While
                If Not p.HasExited Then p.Kill()
            End Using
            Assert.Contains("連携を開始しました", File.ReadAllText(log))
        End Using
    End Sub
End Class
