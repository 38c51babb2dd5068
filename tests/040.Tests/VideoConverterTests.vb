Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' The converter stand-in beside the tests hands each video to ffmpeg, which also makes the AVI
''' files here. The window looks for the converter in the program's folder, here the test runner's,
''' so it is pointed at the tests' own.
''' </summary>
Public Class VideoConverterTests
    Private Shared ReadOnly Converter As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VideoConverterRun.exe")

    Private Shared Sub MakeVideo(Folder As String, Name As String, ID As ExeIDEnum, KNo As String)
        Directory.CreateDirectory(Folder)
        Using p As Process = Process.Start(New ProcessStartInfo("ffmpeg", "-y -loglevel error -f lavfi -i testsrc=duration=1:size=160x120:rate=5 -c:v mjpeg """ & Path.Combine(Folder, Name & ".avi") & """") With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
        GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(Folder, Name & ".xml"), New ImageInfomation With {.KNo = KNo, .ExeID = ID, .SourceFile = Name & ".avi"}, GetType(ImageInfomation), False, New GlobalRegistry(False, True))
    End Sub

    Private Shared Function Record(File As String) As ImageInfomation
        Return DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(File, GetType(ImageInfomation)), ImageInfomation)
    End Function

    Private Shared Function Convert(Prepare As Action(Of FrmMain)) As List(Of String)
        Using f As New FrmMain
            f.Show()
            GetType(FrmMain).GetField("ConPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(f, Converter)
            Prepare(f)
            Using d As New Dialogs(f)
                f.CmdOK.PerformClick()
                Assert.True(f.Enabled)
                Return d.Seen
            End Using
        End Using
    End Function

    <Fact>
    Public Sub APatientsVideoBecomesAnMp4AndItsRecordAndIndexFollow()
        Using base As New TestBase()
            Using k As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE")
                k.SetValue("PICTURE_INDEX_FLG", 1)
            End Using
            Dim Video As String = Path.Combine(base.Folder, "12", "Video")
            MakeVideo(Video, "V1", ExeIDEnum.Video, "12")
            Assert.Equal("コンバートが完了しました", Convert(Sub(f) f.ts.Text = "12").Last)
            Assert.False(File.Exists(Path.Combine(Video, "V1.avi")))
            Assert.True(New FileInfo(Path.Combine(Video, "V1.mp4")).Length > 0)
            Dim II As ImageInfomation = Record(Path.Combine(Video, "V1.xml"))
            Assert.Equal({"V1.mp4", "VideoMP4"}, {II.SourceFile, II.ExeID.ToString})
            Dim Index = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(base.Folder, "12", "PL.xml"), GetType(List(Of ImageInfomation))), List(Of ImageInfomation))
            Assert.Equal(ExeIDEnum.VideoMP4, Index.Single.ExeID)
        End Using
    End Sub

    <Fact>
    Public Sub AllPatientsTakesEveryNumberedFolderAndLeavesVideosWithoutARecord()
        Using base As New TestBase()
            MakeVideo(Path.Combine(base.Folder, "13"), "V2", ExeIDEnum.VideoOld, "13")
            MakeVideo(Path.Combine(base.Folder, "Import"), "V3", ExeIDEnum.Video, "")
            MakeVideo(Path.Combine(base.Folder, "14"), "V4", ExeIDEnum.Video, "14")
            File.Delete(Path.Combine(base.Folder, "14", "V4.xml"))
            Convert(Sub(f) f.ChkAll.Checked = True)
            Assert.Equal("V2.mp4", Record(Path.Combine(base.Folder, "13", "V2.xml")).SourceFile)
            Assert.True(File.Exists(Path.Combine(base.Folder, "Import", "V3.avi")))
            Assert.True(File.Exists(Path.Combine(base.Folder, "14", "V4.avi")))
            Assert.False(File.Exists(Path.Combine(base.Folder, "14", "V4.mp4")))
        End Using
    End Sub

    <Fact>
    Public Sub AVideoThatFailsIsLoggedAndKept()
        Using base As New TestBase()
            Dim Folder As String = Path.Combine(base.Folder, "12")
            MakeVideo(Folder, "V1", ExeIDEnum.Video, "12")
            File.WriteAllText(Path.Combine(Folder, "V1.avi"), "not a video")
            Dim Seen = Convert(Sub(f)
                                   f.ts.Text = "11"
                                   f.te.Text = "12"
                               End Sub)
            Assert.Equal(Path.Combine(Folder, "V1.avi") & "はコンバートできませんでした" & vbCrLf, Seen.Last)
            Assert.Equal("V1.avi", Record(Path.Combine(Folder, "V1.xml")).SourceFile)
        End Using
    End Sub

    <Fact>
    Public Sub TheWindowStaysUsableAfterAnError()
        Using base As New TestBase(), f As New FrmMain
            f.Show()
            f.ts.Text = "99999999999999999999"
            Assert.Throws(Of OverflowException)(Sub() f.CmdOK.PerformClick())
            Assert.True(f.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub StandardVideosAreSwitchedToMp4()
        Using base As New TestBase()
            Dim Std As String = Path.Combine(base.Folder, "Master", "StdMovie.xml")
            GlobalRegistry.NXmlClass.SaveXmlClass(Std, New List(Of StdMovie) From {New StdMovie With {.Video = "s1.AVI"}, New StdMovie With {.Video = "s2.mov"}}, GetType(List(Of StdMovie)))
            Using f As New FrmMain, d As New Dialogs(f)
                f.Show()
                f.CmdStd.PerformClick()
                Assert.Equal("変換作業が完了しました", d.Seen.Last)
            End Using
            Dim List = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(Std, GetType(List(Of StdMovie))), List(Of StdMovie))
            Assert.Equal({"s1.mp4", "s2.mov"}, List.Select(Function(s) s.Video))
        End Using
    End Sub

    <Fact>
    Public Sub CancelClosesTheWindow()
        Using base As New TestBase(), f As New FrmMain
            f.Show()
            f.CmdCancel.PerformClick()
            Assert.False(f.Visible)
        End Using
    End Sub
End Class
