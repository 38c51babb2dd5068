Imports System.IO
Imports BitMiracle.LibTiff.Classic
Imports Xunit

''' <summary>
''' The old X-ray system's folder, made for the tests: Panoramic.mdb (Patients, Images) and its
''' 16-bit TIFFs _&lt;UID&gt;.tif, 64 x 16 samples: columns 0-15 at 10000, 16-31 at 30000, the right half
''' at 60000. With the threshold 0.05 the top 5% of samples (the right half) is cut to 255, so the
''' left half's two bands become about 42 and 127.
''' </summary>
Public Class PanoramicTests
    Public Shared Sub Make(Folder As String)
        Directory.CreateDirectory(Folder)
        Mdb(Folder, "Panoramic.mdb",
            T("Patients", "UID,Patient_ID:s,Last_Name:s,Given_Name:s,Sex:s,BirthDate:d", {1, "7", "山田", "花子", "F", New Date(1970, 1, 2)}, {2, "X-1", "佐藤", "一郎", "M", DBNull.Value}),
            T("Images", "UID,Patient_UID,SessionDate:d", {100, 1, New Date(2012, 3, 4, 10, 30, 0)}, {101, 1, New Date(2012, 3, 5)}, {102, 2, New Date(2012, 3, 6)}))
        For Each UID As Integer In {100, 102}
            Using t As Tiff = Tiff.Open(Path.Combine(Folder, "_" & UID & ".tif"), "w")
                t.SetField(TiffTag.IMAGEWIDTH, 64)
                t.SetField(TiffTag.IMAGELENGTH, 16)
                t.SetField(TiffTag.BITSPERSAMPLE, 16)
                t.SetField(TiffTag.SAMPLESPERPIXEL, 1)
                t.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISBLACK)
                t.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG)
                t.SetField(TiffTag.ROWSPERSTRIP, 16)
                Dim Row As Byte() = Enumerable.Range(0, 64).SelectMany(Function(x) BitConverter.GetBytes(CUShort(If(x < 16, 10000, If(x < 32, 30000, 60000))))).ToArray
                For y As Integer = 0 To 15
                    t.WriteScanline(Row, y)
                Next
            End Using
        Next
    End Sub

    Private Shared Function Gray(File As String) As Integer()
        Using b As New Bitmap(File)
            Return {b.Width, b.Height, b.GetPixel(4, 8).R, b.GetPixel(28, 8).R}
        End Using
    End Function

    <Fact>
    Public Sub EachImageBecomesTheLeftHalfAsJpegWithARecordAndItsPatientsCard()
        Using base As New TestBase()
            Dim Old As String = Path.Combine(base.Folder, "old")
            Make(Old)
            Dim Seen As List(Of String)
            Using f As New Form1
                f.Show()
                f.tFile.Text = Path.Combine(Old, "Panoramic.mdb")
                f.tFolder.Text = Old
                f.ChkKanjya.Checked = True
                Using d As New Dialogs(f)
                    f.CmdStart.PerformClick()
                    Seen = d.Seen
                End Using
            End Using
            Assert.Equal({"開始しますか", "終了しました"}, Seen)
            Dim Import As String = Path.Combine(base.Folder, "7", "Import")
            Dim Px As Integer() = Gray(Path.Combine(Import, "100.jpg"))
            Assert.Equal({32, 16}, Px.Take(2))
            Assert.InRange(Px(2), 36, 48)
            Assert.InRange(Px(3), 121, 133)
            Dim II = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(Import, "100.xml"), GetType(ImageInfomation)), ImageInfomation)
            Assert.Equal({"100", "7", "XOther", "Panorama", "2012/03/04 0:00:00"}, {II.ID, II.KNo, II.ExeID.ToString, II.ImageType.ToString, II.ImageDate.ToString("yyyy/MM/dd H:mm:ss")})
            ' _101.tif is missing, and patient X-1 has no number.
            Assert.Equal({"100.jpg", "100.xml"}, Directory.GetFiles(Import).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(p) p))
            Assert.Equal({"7", "BS.xml", "old"}, Directory.GetFileSystemEntries(base.Folder).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(p) p, StringComparer.Ordinal))
            Dim KI = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(base.Folder, "7", "KI7.xml"), GetType(KanjyaItem)), KanjyaItem)
            Assert.Equal({"山田花子", "2", "1970/01/02"}, {KI.KanjyaMei, CStr(KI.Sex), KI.Tanjyobi.ToString("yyyy/MM/dd")})
        End Using
    End Sub

    <Fact>
    Public Sub ARangeOfNumbersBecomesJpegsOnlyEqualisedIfAsked()
        Using base As New TestBase()
            Dim Old As String = Path.Combine(base.Folder, "old")
            Dim Only As String = Path.Combine(base.Folder, "t1")
            Make(Old)
            Directory.CreateDirectory(Only)
            Using f As New Form1
                f.Show()
                f.tFolder.Text = Old
                f.t1.Text = Only
                f.tOnly1.Text = "100"
                f.tOnly2.Text = "102"
                f.ChkHistogramEqualizeCommand.Checked = True
                f.CmdOnly1.PerformClick()
            End Using
            Assert.Equal({"100.jpg", "102.jpg"}, Directory.GetFiles(Only).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(p) p))
            Dim Px As Integer() = Gray(Path.Combine(Only, "100.jpg"))
            Assert.Equal({32, 16}, Px.Take(2))
            Assert.True(Px(3) - Px(2) > 127 - 42, String.Join(" ", Px))
        End Using
    End Sub
End Class
