Imports System.IO
Imports System.Text
Imports Xunit

Public Class PicImportTests

    ''' <summary>
    ''' A small picture; a JPEG gets an EXIF directory whose DateTimeOriginal is Taken, when given.
    ''' </summary>
    Private Shared Sub SavePicture(FileName As String, Format As Imaging.ImageFormat, Optional Taken As String = Nothing)
        Using bmp As New Bitmap(40, 30), ms As New MemoryStream
            bmp.Save(ms, Format)
            Dim b = ms.ToArray()
            If Taken IsNot Nothing Then
                ' TIFF header, the first directory pointing (8769) at the EXIF directory at 26, which
                ' holds DateTimeOriginal (9003, ASCII) at 44.
                Dim text = Encoding.ASCII.GetBytes(Taken & vbNullChar)
                Dim seg As New MemoryStream, w As New BinaryWriter(seg)
                w.Write(Encoding.ASCII.GetBytes("Exif" & vbNullChar & vbNullChar & "II*" & vbNullChar))
                w.Write(8) : w.Write(1S) : w.Write(&H8769S) : w.Write(4S) : w.Write(1) : w.Write(26) : w.Write(0)
                w.Write(1S) : w.Write(&H9003S) : w.Write(2S) : w.Write(text.Length) : w.Write(44) : w.Write(0) : w.Write(text)
                Dim app1 = seg.ToArray()
                b = b.Take(2).Concat({&HFF, &HE1, CByte((app1.Length + 2) >> 8), CByte((app1.Length + 2) And 255)}).Concat(app1).Concat(b.Skip(2)).ToArray()
            End If
            File.WriteAllBytes(FileName, b)
        End Using
    End Sub

    ''' <summary>
    ''' Answers the message boxes that open while Action runs: Yes to the confirmation (確認), and
    ''' closes the others (the end notice, the offer to open the error log).
    ''' </summary>
    Private Shared Sub AnswerBoxes(f As Form, Action As Action)
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each o In Application.OpenForms.Cast(Of Form).Where(Function(d) d IsNot f).ToList
                                       If o.Text = "確認" Then o.AcceptButton.PerformClick() Else o.Close()
                                   Next
                               End Sub
            t.Start()
            Action()
        End Using
    End Sub

    <Fact>
    Public Sub NumberedFoldersArePicturesImportedByCaptureDate()
        Using base As New TestBase(GlobalBase.PatientRoolEnum.K4)
            Dim src = Path.Combine(base.Folder, "src")
            Directory.CreateDirectory(Path.Combine(src, "12"))
            SavePicture(Path.Combine(src, "12", "a.jpg"), Imaging.ImageFormat.Jpeg, "2024:02:01 09:00:00")
            SavePicture(Path.Combine(src, "12", "b.JPG"), Imaging.ImageFormat.Jpeg, "2024:02:01 08:00:00")
            SavePicture(Path.Combine(src, "12", "c.png"), Imaging.ImageFormat.Png)
            File.SetLastWriteTime(Path.Combine(src, "12", "c.png"), #3/4/2020 5:06:07 AM#)
            File.WriteAllText(Path.Combine(src, "12", "notes.txt"), "no picture")
            Directory.CreateDirectory(Path.Combine(src, "１３", "sub"))
            SavePicture(Path.Combine(src, "１３", "sub", "x.bmp"), Imaging.ImageFormat.Bmp)
            Directory.CreateDirectory(Path.Combine(src, "abc"))
            SavePicture(Path.Combine(src, "abc", "a.jpg"), Imaging.ImageFormat.Jpeg)
            Directory.CreateDirectory(Path.Combine(src, "14"))
            File.WriteAllText(Path.Combine(src, "14", "bad.jpg"), "broken")

            Using f As New FrmMain
                f.Show()
                Assert.Equal(base.Folder, f.TxtDcf.Text)
                f.TxtParent.Text = src
                AnswerBoxes(f, Sub() f.BtnImport.PerformClick())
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
                Using t As New Timer With {.Interval = 300}
                    AddHandler t.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(o) o IsNot f).ToList.ForEach(Sub(o) o.AcceptButton.PerformClick())
                    t.Start()
                    c.Button.PerformClick()
                End Using
                Assert.Equal(c.Folder, c.Box.Text)
            Next
        End Using
    End Sub
End Class
