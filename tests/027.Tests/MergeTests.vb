Imports System.IO
Imports Xunit

Public Class MergeTests

    <Fact>
    Public Sub OldPatientIsMergedUnderTheNewNumber()
        Using base As New TestBase()
            Dim OldDCF As String = Path.Combine(base.Folder, "old")
            Dim OldPatient As String = Path.Combine(OldDCF, "12")
            Directory.CreateDirectory(Path.Combine(OldPatient, "Thumbnail"))
            Directory.CreateDirectory(Path.Combine(OldPatient, "Clinical"))
            GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(OldPatient, "KI12.xml"), New KanjyaItem With {.KaruteNo = "12", .KanjyaMei = "山田 花子"}, GetType(KanjyaItem))
            File.WriteAllText(Path.Combine(OldPatient, "IMG5.jpg"), "jpeg")
            GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(OldPatient, "IMG5.xml"), New ImageInfomation With {.KNo = "12", .SourceFile = "C:\old\IMG5.jpg"}, GetType(ImageInfomation))
            File.WriteAllText(Path.Combine(OldPatient, "IMG6.jpg"), "no info file")
            File.WriteAllText(Path.Combine(OldPatient, "Thumbnail", "IMG5.jpg"), "thumb")
            File.WriteAllText(Path.Combine(OldPatient, "Clinical", "PLAQUE20240101.xml"), "chart")

            Using f As New Form1
                f.Show()
                f.tDCFOld.Text = OldDCF
                f.tKOld.Text = "12"
                f.tK.Text = "34"
                Using d As New Dialogs(f)
                    f.CmdOK.PerformClick()
                    Assert.StartsWith("完了しました。", Assert.Single(d.Seen))
                End Using
            End Using

            Dim NewPatient As String = Path.Combine(base.Folder, "34")
            Dim KI = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(NewPatient, "KI34.xml"), GetType(KanjyaItem)), KanjyaItem)
            Assert.Equal("34", KI.KaruteNo)
            Assert.Equal("山田 花子", KI.KanjyaMei)
            Assert.Equal("jpeg", File.ReadAllText(Path.Combine(NewPatient, "Import", "IMG1005.jpg")))
            Dim II = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(NewPatient, "Import", "IMG1005.xml"), GetType(ImageInfomation)), ImageInfomation)
            Assert.Equal("", II.SourceFile)
            Assert.Equal({"IMG1005.jpg", "IMG1005.xml"}, Directory.GetFiles(Path.Combine(NewPatient, "Import")).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(p) p))
            Assert.True(File.Exists(Path.Combine(NewPatient, "Clinical", "PLAQUE20240101.xml")))
            Assert.False(Directory.Exists(Path.Combine(NewPatient, "Thumbnail")))
        End Using
    End Sub

    <Fact>
    Public Sub AnImageNumberedWithATimestampGetsItsNewNumber()
        Using base As New TestBase()
            Dim OldPatient As String = Path.Combine(base.Folder, "old", "12")
            Directory.CreateDirectory(OldPatient)
            File.WriteAllText(Path.Combine(OldPatient, "IMG20240101123456.jpg"), "jpeg")
            GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(OldPatient, "IMG20240101123456.xml"), New ImageInfomation With {.KNo = "12"}, GetType(ImageInfomation))

            Using f As New Form1
                f.Show()
                f.tDCFOld.Text = Path.Combine(base.Folder, "old")
                f.tKOld.Text = "12"
                f.tK.Text = "34"
                Using New Dialogs(f)
                    f.CmdOK.PerformClick()
                End Using
            End Using

            Assert.Equal("jpeg", File.ReadAllText(Path.Combine(base.Folder, "34", "Import", "IMG20240101124456.jpg")))
        End Using
    End Sub

    <Fact>
    Public Sub ASecondMergeWithAnOldNumberThatIsNotANumberCopiesNothing()
        Using base As New TestBase()
            Dim OldPatient As String = Path.Combine(base.Folder, "old", "12")
            Directory.CreateDirectory(OldPatient)
            File.WriteAllText(Path.Combine(OldPatient, "memo.txt"), "12's")

            Using f As New Form1
                f.Show()
                f.tDCFOld.Text = Path.Combine(base.Folder, "old")
                f.tKOld.Text = "12"
                f.tK.Text = "34"
                Using d As New Dialogs(f)
                    f.CmdOK.PerformClick()
                    f.tKOld.Text = "A-3"
                    f.tK.Text = "56"
                    f.CmdOK.PerformClick()
                    Assert.Equal("カルテ番号を入力してください", d.Seen.Last)
                End Using
            End Using

            Assert.False(File.Exists(Path.Combine(base.Folder, "56", "memo.txt")))
        End Using
    End Sub
End Class
