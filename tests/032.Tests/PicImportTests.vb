Imports System.IO
Imports Xunit

Public Class PicImportTests

    <Fact>
    Public Sub NumberedFoldersArePicturesImportedByCaptureDate()
        Using base As New TestBase(GlobalBase.PatientRoolEnum.K4)
            Dim src = Path.Combine(base.Folder, "src")
            Directory.CreateDirectory(Path.Combine(src, "12"))
            SavePicture(Path.Combine(src, "12", "a.jpg"), Tag:=&H9003S, Text:="2024:02:01 09:00:00", InExif:=True)
            SavePicture(Path.Combine(src, "12", "b.JPG"), Tag:=&H9003S, Text:="2024:02:01 08:00:00", InExif:=True)
            SavePicture(Path.Combine(src, "12", "c.png"), Imaging.ImageFormat.Png)
            File.SetLastWriteTime(Path.Combine(src, "12", "c.png"), #3/4/2020 5:06:07 AM#)
            File.WriteAllText(Path.Combine(src, "12", "notes.txt"), "no picture")
            Directory.CreateDirectory(Path.Combine(src, "１３", "sub"))
            SavePicture(Path.Combine(src, "１３", "sub", "x.bmp"), Imaging.ImageFormat.Bmp)
            Directory.CreateDirectory(Path.Combine(src, "abc"))
            SavePicture(Path.Combine(src, "abc", "a.jpg"))
            Directory.CreateDirectory(Path.Combine(src, "14"))
            File.WriteAllText(Path.Combine(src, "14", "bad.jpg"), "broken")

            Using f As New FrmMain
                f.Show()
                Assert.Equal(base.Folder, f.TxtDcf.Text)
                f.TxtParent.Text = src
                Answer(f, Sub() f.BtnImport.PerformClick(), Function(d) d.Text = "確認")
            End Using

            Dim import = Path.Combine(base.Folder, "0012", "Import")
            Assert.Equal({"2020030400000000.jpg", "2020030400000000.xml", "2024020100000000.jpg", "2024020100000000.xml", "2024020100000001.jpg", "2024020100000001.xml"},
                         Directory.GetFiles(import).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(p) p))
            Dim first = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(import, "2024020100000000.xml"), GetType(ImageInfomation)), ImageInfomation)
            Assert.Equal(#2/1/2024 8:00:00 AM#, first.ImageDate)
            Assert.Equal("0012", first.KNo)
            Assert.Equal(ExeIDEnum.Picture, first.ExeID)
            Assert.Equal(ImageTypeEnum.IntraOral, first.ImageType)
            Using img = Image.FromFile(Path.Combine(import, "2020030400000000.jpg"))
                Assert.Equal(Imaging.PixelFormat.Format24bppRgb, img.PixelFormat)
            End Using
            Assert.Single(Directory.GetFiles(Path.Combine(base.Folder, "0013", "Import"), "*.jpg"))
            Assert.False(Directory.Exists(Path.Combine(base.Folder, "abc")))
            Assert.Empty(Directory.GetFiles(Path.Combine(base.Folder, "0014", "Import")))
            Assert.Contains("患者番号:14", File.ReadAllText(Path.Combine(base.Folder, "LOG", "Import", "Pic" & Today.ToString("yyyyMMdd") & "-1.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub SourceAndOutputFoldersAreChosenInTheFolderDialog()
        Using base As New TestBase(), f As New FrmMain
            f.Show()
            Dim other = Path.Combine(base.Folder, "other")
            Directory.CreateDirectory(other)
            For Each c In {New With {.Button = f.BtnRef, .Box = f.TxtParent, .Folder = base.Folder}, New With {.Button = f.BtnRef2, .Box = f.TxtDcf, .Folder = other}}
                f.FBD.SelectedPath = c.Folder
                Answer(f, Sub() c.Button.PerformClick(), Function(d) True)
                Assert.Equal(c.Folder, c.Box.Text)
            Next
        End Using
    End Sub
End Class
