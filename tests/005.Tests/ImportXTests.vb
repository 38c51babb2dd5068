Imports System.IO
Imports Xunit

''' <summary>
''' IMPORT X takes a patient's X-ray pictures of the day through PmBridge.dll (the stand-in
''' stubs/PmBridge, serving the folder PMBRIDGE_FOLDER names).
''' </summary>
Public Class ImportXTests

    <Fact>
    Public Sub PicturesOfTheDayAreImportedWithTheirTypeAndTeeth()
        Using base As New TestBase()
            Dim xray = Path.Combine(base.Folder, "xray"), import = Path.Combine(base.Folder, "12", "Import")
            Directory.CreateDirectory(Path.Combine(xray, "12"))
            Directory.CreateDirectory(import)
            ' Mask positions 10 and 25 are teeth 22 and 41; 00043 is imported already.
            For Each name In {"20240305_1_42_10-25", "20240305_2_44", "20240306_1_45", "20240305_3_43"}
                SavePicture(Path.Combine(xray, "12", name & ".bmp"), Imaging.ImageFormat.Bmp)
            Next
            File.WriteAllText(Path.Combine(import, "00043.jpg"), "kept")
            Environment.SetEnvironmentVariable("PMBRIDGE_FOLDER", xray)
            Dim gr As New GlobalRegistry(False, True)

            Dim gc As New GCImport(gr, gr.BS, New Leadtools.Codecs.RasterCodecs) With {.KNo = gr.GetPatientNo("12"), .Satsueibi = #3/5/2024#}
            Assert.True(gc.Import())
            Assert.Equal("", gc.LastError)
            Assert.Equal({"00042.jpg", "00042.xml", "00043.jpg", "00044.jpg", "00044.xml"}, Directory.GetFiles(import).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(p) p))
            Assert.Equal("kept", File.ReadAllText(Path.Combine(import, "00043.jpg")))
            Using img = Image.FromFile(Path.Combine(import, "00042.jpg"))
                Assert.Equal(Imaging.ImageFormat.Jpeg, img.RawFormat)
            End Using
            Dim intra = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(import, "00042.xml"), GetType(ImageInfomation)), ImageInfomation)
            Assert.Equal(ImageTypeEnum.IntraOral, intra.ImageType)
            Assert.Equal(ExeIDEnum.GC, intra.ExeID)
            Assert.Equal(#3/5/2024#, intra.ImageDate)
            Assert.Equal({22, 41}, Enumerable.Range(0, 91).Where(Function(i) intra.D(i) = "1"))
            Dim dental = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(import, "00044.xml"), GetType(ImageInfomation)), ImageInfomation)
            Assert.Equal(ImageTypeEnum.Dental, dental.ImageType)
            Assert.Empty(Enumerable.Range(0, 91).Where(Function(i) dental.D(i) = "1"))

            ' A chart starts with no Import folder; the import makes it.
            Directory.CreateDirectory(Path.Combine(xray, "13"))
            Directory.CreateDirectory(Path.Combine(base.Folder, "13"))
            SavePicture(Path.Combine(xray, "13", "20240305_2_46.bmp"), Imaging.ImageFormat.Bmp)
            gc.KNo = gr.GetPatientNo("13")
            Assert.True(gc.Import())
            Assert.Equal("", gc.LastError)
            Assert.Equal({"00046.jpg", "00046.xml"}, Directory.GetFiles(Path.Combine(base.Folder, "13", "Import")).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(p) p))

            gc.KNo = "99"
            Assert.False(gc.Import())
            Assert.Equal("Romexisにカルテ番号99は登録されていません(ECODE=3)", gc.LastError)
            Environment.SetEnvironmentVariable("PMBRIDGE_FOLDER", Nothing)
        End Using
    End Sub
End Class
