Imports System.IO
Imports Xunit

''' <summary>
''' Charts drawn from made records through Ope, Diag and ReadLeadandSave, and then looked at: their
''' size and the colour of chosen pixels.
''' </summary>
Public Class ChartTests
    Implements IDisposable

    ReadOnly Base As New TestBase()
    ReadOnly gr As New GlobalRegistry(False, True)
    ReadOnly BS As New BaseSettingInfo With {.ColorInfo = New ColorItem}
    ReadOnly KI As New KanjyaItem With {.KaruteNo = "12"}

    Public Sub Dispose() Implements IDisposable.Dispose
        Base.Dispose()
    End Sub

    Function FileIn(Name As String) As String
        Return Path.Combine(Base.Folder, Name)
    End Function

#Region "Made records"
    Shared Function NewPlaque() As PlaqueItem
        Dim pj As New PlaqueItem With {.Kensabi = #5/1/2024#, .Pcr = 25}
        For n As Integer = 11 To 48
            pj.Kensashi(n) = 1
        Next
        Return pj
    End Function

    ''' <summary>
    ''' Six sites a tooth, depths 2 to 6, bleeding at every seventh site.
    ''' </summary>
    Shared Function NewPocket(Optional PMode As PocketModeEnum = PocketModeEnum.Mode6) As PocketItem
        Dim pj As New PocketItem With {.Kensabi = #5/1/2024#, .PMode = PMode, .BMode = PocketBloodModeEnum.PocketBloodBui}
        For n As Integer = 11 To 48
            pj.Kensashi(n) = 1
            For s As Integer = 1 To 6
                pj.Pocket(s, n) = 2 + (n + s) Mod 5
                pj.AL(s, n) = pj.Pocket(s, n) + 1
                pj.Furcation(s, n) = s Mod 3
                If (n + s) Mod 7 = 0 Then pj.Syuketsu(s, n) = 1
            Next
        Next
        Return pj
    End Function

    Shared Function NewKoku() As KokuItem
        Dim kj As New KokuItem With {.Main = New List(Of KokuSubItem)}
        For n As Integer = 0 To 50
            kj.Main.Add(New KokuSubItem With {.Mode = 1})
        Next
        Return kj
    End Function
#End Region

#Region "Looking at images"
    ''' <summary>
    ''' Centre of a tooth on the horseshoe chart.
    ''' </summary>
    Shared Function Center(sNo As Integer) As Point
        Using m As New BateiImage
            m.MakeBateiImages(False)
            Return New Point(m.L(sNo) + m.W(sNo) \ 2, m.T(sNo) + m.H(sNo) \ 2)
        End Using
    End Function

    Shared Function Pixel(img As Image, p As Point) As Color
        Using b As New Bitmap(img)
            Return b.GetPixel(p.X, p.Y)
        End Using
    End Function

    Shared Function Pixel(fn As String, p As Point) As Color
        Using img = Image.FromFile(fn)
            Return Pixel(img, p)
        End Using
    End Function

    Shared Sub Near(Expected As Color, Actual As Color)
        Assert.True(Math.Abs(CInt(Expected.R) - Actual.R) < 30 And Math.Abs(CInt(Expected.G) - Actual.G) < 30 And Math.Abs(CInt(Expected.B) - Actual.B) < 30, $"{Actual} is not near {Expected}")
    End Sub

    ''' <summary>
    ''' How many pixels are within 60 of the colour in each channel.
    ''' </summary>
    Shared Function Count(fn As String, c As Color) As Integer
        Return Count(fn, Function(r, g, b) Math.Abs(r - c.R) < 60 And Math.Abs(g - c.G) < 60 And Math.Abs(b - c.B) < 60)
    End Function

    Shared Function Count(fn As String, Match As Func(Of Integer, Integer, Integer, Boolean)) As Integer
        Using b As New Bitmap(fn)
            Dim data = b.LockBits(New Rectangle(0, 0, b.Width, b.Height), Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)
            Dim px(b.Width * b.Height - 1) As Integer
            Runtime.InteropServices.Marshal.Copy(data.Scan0, px, 0, px.Length)
            b.UnlockBits(data)
            Return px.Count(Function(v) Match(v >> 16 And 255, v >> 8 And 255, v And 255))
        End Using
    End Function

    Shared Function Size(fn As String) As Size
        Using img = Image.FromFile(fn)
            Return img.Size
        End Using
    End Function
#End Region

#Region "Plaque"
    <Fact>
    Public Sub PlaqueChartShowsThePlaqueOfEachTooth()
        Dim pj = NewPlaque()
        pj.Plaque(1, 16) = 1
        pj.Kensashi(26) = 3
        BS.PlaquePictureMoreContrast = True
        Assert.True(Ope.PlaqueImage(gr, BS, pj, FileIn("p.jpg")))
        Near(Color.Red, Pixel(FileIn("p.jpg"), Center(16)))
        Near(Color.White, Pixel(FileIn("p.jpg"), Center(11)))
        ' An excluded tooth is not drawn.
        Near(ColorTranslator.FromHtml(BS.ColorInfo.PlaqueBackground), Pixel(FileIn("p.jpg"), Center(26)))
    End Sub

    <Fact>
    Public Sub BrushIsDrawnBetweenItsTeethInItsColourInBrushMode()
        Dim pj = NewPlaque()
        ' Space 14 lies between 14 and 15: its digits are the 27th and 28th.
        pj.ShikanBurashi = New String("0"c, 26) & "07" & New String("0"c, 72)
        Dim Brushes As New List(Of ShikanBurashiItem) From {New ShikanBurashiItem With {.ID = 7, .DesignKbn = "SA", .Color = "#00FF00"}}
        Dim a = Center(14), b = Center(15)
        Dim Between As New Point((a.X + b.X) \ 2, (a.Y + b.Y) \ 2)
        Near(Color.Lime, Pixel(Ope.PlaqueImage(gr, BS, pj, True, Brushes), Between))
        Assert.NotEqual(Color.Lime.ToArgb, Pixel(Ope.PlaqueImage(gr, BS, pj, False, Brushes), Between).ToArgb)
    End Sub

    <Fact>
    Public Sub PlaqueRecordPageMarksEachSurface()
        Dim pj = NewPlaque()
        pj.Plaque(1, 11) = 1
        Assert.True(Ope.PlaqueKarteImage(gr, BS, pj, FileIn("k.jpg"), "所見"))
        ' Units of 70 px from (5, 20); tooth 11 is the eighth box, its top triangle surface 1.
        Assert.Equal(New Size(1200, 280), Size(FileIn("k.jpg")))
        Near(Color.Red, Pixel(FileIn("k.jpg"), New Point(530, 30)))
        Near(Color.White, Pixel(FileIn("k.jpg"), New Point(530, 82)))
    End Sub

    <Fact>
    Public Sub OcclusalSurfaceIsDrawnInModeE1Only()
        Dim pj = NewPlaque()
        pj.Plaque(5, 14) = 1
        pj.PMode = PlaqueModeEnum.E1
        Ope.PlaqueKarteImage(gr, BS, pj, FileIn("e1.jpg"))
        pj.PMode = PlaqueModeEnum.OLeary
        Ope.PlaqueKarteImage(gr, BS, pj, FileIn("ol.jpg"))
        ' Tooth 14 is the fifth box, x 285 to 355.
        Near(Color.Red, Pixel(FileIn("e1.jpg"), New Point(320, 50)))
        Near(Color.White, Pixel(FileIn("ol.jpg"), New Point(320, 50)))
    End Sub
#End Region

#Region "Pocket"
    <Fact>
    Public Sub PocketChartStacksItsTwoHalves()
        Dim CP = Path.Combine(gr.GetPatientFolder("12"), "CP")
        Directory.CreateDirectory(CP)
        Assert.True(Ope.PocketSaveImage(gr, BS, NewPocket(), KI, FileIn("s.jpg")))
        Assert.Equal(New Size(2100, 1800), Size(FileIn("s.jpg")))
        Assert.True(File.Exists(Path.Combine(CP, "POCKET20240501_1.jpg")) And File.Exists(Path.Combine(CP, "POCKET20240501_2.jpg")))
    End Sub

    <Fact>
    Public Sub OneSiteRecordGivesOneChart()
        Dim CP = Path.Combine(gr.GetPatientFolder("12"), "CP")
        Directory.CreateDirectory(CP)
        Assert.True(Ope.PocketSaveImage(gr, BS, NewPocket(PocketModeEnum.Mode1), KI, FileIn("s.jpg")))
        Assert.Equal(New Size(2100, 850), Size(FileIn("s.jpg")))
        Assert.Empty(Directory.GetFiles(CP))
    End Sub

    <Fact>
    Public Sub PocketAlFurcationAndComparisonChartsAreDrawn()
        Dim pj = NewPocket(), pj2 = NewPocket(PocketModeEnum.Mode4)
        Assert.True(Ope.PocketImage1(gr, BS, pj, KI, FileIn("1.jpg")))
        Assert.True(Ope.PocketAlImage1(gr, BS, pj, KI, FileIn("al1.jpg")))
        Assert.True(Ope.PocketImage(gr, BS, pj, KI, FileIn("a.jpg"), FileIn("b.jpg")))
        Assert.True(Ope.PocketAlImage(gr, BS, pj, KI, FileIn("alA.jpg"), FileIn("alB.jpg")))
        Assert.True(Ope.PocketFurcImage(gr, BS, pj, KI, FileIn("fA.jpg"), FileIn("fB.jpg")))
        For Each fn In {"1.jpg", "al1.jpg", "a.jpg", "b.jpg"}
            Assert.Equal(New Size(2100, 850), Size(FileIn(fn)))
        Next
        For Each fn In {"alA.jpg", "alB.jpg", "fA.jpg", "fB.jpg"}
            Assert.Equal(New Size(2100, 1200), Size(FileIn(fn)))
        Next
        Dim r = Ope.PocketHikakuImage(gr, BS, pj, pj2, KI)
        Assert.Equal(New Size(2100, 850), r.Image2.Size)
        Assert.NotNull(r.Image1)
        Assert.NotNull(Ope.PocketHikakuImage1(gr, BS, pj, pj2, KI).Image1)
    End Sub

    <Fact>
    Public Sub ToothBleedingAtSiteOneIsNotMixedWithPusAtSiteFour()
        Dim pj = NewPocket()
        pj.BMode = PocketBloodModeEnum.PocketBloodHa
        For n As Integer = 11 To 48
            For s As Integer = 1 To 6
                pj.Syuketsu(s, n) = 0
            Next
        Next
        pj.Syuketsu(1, 16) = 1
        pj.Haino(4, 16) = 1
        BS.ColorInfo.PocketSyuketsu = "#00C000"
        BS.ColorInfo.PocketSyuketsuHaino = "#00FFFF"
        Assert.True(Ope.PocketImage(gr, BS, pj, KI, FileIn("a.jpg"), FileIn("b.jpg")))
        Assert.True(Count(FileIn("b.jpg"), Color.FromArgb(0, 192, 0)) > 20)
        Assert.Equal(0, Count(FileIn("b.jpg"), Color.Cyan))
    End Sub

    <Fact>
    Public Sub PocketRecordPagesAreDrawnInEachMode()
        Dim pj = NewPocket()
        For Each Mode In {MakePocket.ModeEnum.Pocket, MakePocket.ModeEnum.Al, MakePocket.ModeEnum.Doyo, MakePocket.ModeEnum.SC}
            Assert.True(Ope.PocketKarteImage(gr, BS, pj, FileIn("k.jpg"), Mode))
            Assert.Equal(New Size(1200, 250), Size(FileIn("k.jpg")))
        Next
        Assert.True(Ope.PocketKarteImageWithDoyo(gr, BS, pj, FileIn("d.jpg"), NewPocket(), 2, True, "所見"))
        Assert.Equal(New Size(1200, 280), Size(FileIn("d.jpg")))
    End Sub

    <Fact>
    Public Sub ComparisonPrintsBleedingSitesInRed()
        Dim pj = NewPocket()
        BS.ColorInfo.PocketSyuketsu = "#C0C0FF"
        Ope.PocketKarteImageWithDoyo(gr, BS, pj, FileIn("alone.jpg"))
        Ope.PocketKarteImageWithDoyo(gr, BS, pj, FileIn("hikaku.jpg"), NewPocket())
        Dim Red = Function(r As Integer, g As Integer, b As Integer) r > 150 And g < 120 And b < 120
        Assert.Equal(0, Count(FileIn("alone.jpg"), Red))
        Assert.True(Count(FileIn("hikaku.jpg"), Red) > 50)
    End Sub

    <Fact>
    Public Sub FourSiteFurcationChartMarksBleedingOnTheWholeToothInItsSecondHalf()
        BS.ColorInfo.PocketSyuketsu = "#00C000"
        Assert.True(Ope.PocketFurcImage(gr, BS, NewPocket(PocketModeEnum.Mode4), KI, FileIn("4a.jpg"), FileIn("4b.jpg")))
        Assert.True(Ope.PocketFurcImage(gr, BS, NewPocket(), KI, FileIn("6a.jpg"), FileIn("6b.jpg")))
        ' Pocket mode 1 marks the whole tooth, where mode 3 marks only the bleeding site.
        Assert.True(Count(FileIn("4b.jpg"), Color.FromArgb(0, 192, 0)) > Count(FileIn("6b.jpg"), Color.FromArgb(0, 192, 0)) * 3 \ 2)
    End Sub
#End Region

#Region "Tooth condition, quotation"
    <Fact>
    Public Sub ToothConditionChartsTakeTheMasterColour()
        Dim kj = NewKoku()
        kj.Main(36).C = 1
        Dim ML As New KokuMaster With {.Items = New List(Of KokuMasterItem) From {New KokuMasterItem With {.ID = 1, .Ryakumei = "C2", .Color = "#0000FF"}}}
        Assert.True(Ope.KokuBateiImage(gr, BS, kj, ML, KI, FileIn("b.jpg")))
        Near(Color.FromArgb(128, 128, 255), Pixel(FileIn("b.jpg"), Center(36)))
        Near(Color.White, Pixel(FileIn("b.jpg"), Center(46)))
        Assert.True(Ope.KokuShiretsuImage(gr, BS, kj, ML, KI, FileIn("s.jpg")))
        Assert.Equal(New Size(2100, 850), Ope.KokuExistShiretsuImage(gr, BS, FileIn("s.jpg")).Size)
    End Sub

    <Fact>
    Public Sub MirroredChartPutsEachToothOnTheOtherSide()
        Dim kj = NewKoku()
        kj.Main(36).C = 1
        Dim ML As New KokuMaster With {.Items = New List(Of KokuMasterItem) From {New KokuMasterItem With {.ID = 1, .Color = "#0000FF"}}}
        BS.HantenFlg = True
        Ope.KokuBateiImage(gr, BS, kj, ML, KI, FileIn("b.jpg"))
        Near(Color.FromArgb(128, 128, 255), Pixel(FileIn("b.jpg"), Center(46)))
        Near(Color.White, Pixel(FileIn("b.jpg"), Center(36)))
    End Sub

    <Fact>
    Public Sub ChartsThatCannotBeSavedReportFailure()
        Dim fn = FileIn("missing\x.jpg")
        Dim ML As New KokuMaster With {.Items = New List(Of KokuMasterItem)}
        Assert.False(Ope.KokuShiretsuImage(gr, BS, NewKoku(), ML, KI, fn))
        Assert.False(Ope.KokuBateiImage(gr, BS, NewKoku(), ML, KI, fn))
        Assert.False(Ope.QuotationBateiImage(gr, BS, New QuotationDataItem, KI, New List(Of QuotationMasterItem), False, "", fn))
    End Sub

    <Fact>
    Public Sub QuotationTintsTheTeethOfEachItem()
        Dim q As New QuotationDataItem
        q.QI.Add(New QuotationItem With {.Meisyo = "CR", .Color = "#0000FF"})
        q.QI.Add(New QuotationItem With {.Meisyo = "Inlay"})
        q.QI(0).S(11) = 1
        q.QI(1).S(11) = 1
        q.QI(1).S(36) = 1
        Dim QM As New List(Of QuotationMasterItem) From {New QuotationMasterItem With {.Meisyo = "Inlay", .Color = "#FF0000"}}
        Assert.True(Ope.QuotationBateiImage(gr, BS, q, KI, QM, False, "", FileIn("q.jpg")))
        Near(Color.FromArgb(255, 128, 128), Pixel(FileIn("q.jpg"), Center(36)))
        ' On a shared tooth the first item wins, or the last one when FromLast is set.
        Near(Color.FromArgb(128, 128, 255), Pixel(FileIn("q.jpg"), Center(11)))
        Ope.QuotationBateiImage(gr, BS, q, KI, QM, True, "", FileIn("q.jpg"))
        Near(Color.FromArgb(255, 128, 128), Pixel(FileIn("q.jpg"), Center(11)))
    End Sub
#End Region

#Region "DIAGNOdent, re-save"
    Function NewDiag() As DiagItem
        Dim dd As New DiagItem With {.Data = New List(Of DiagSubItem) From {
            New DiagSubItem With {.sNo = 16, .Value = BS.Diag3Value, .X = 5, .Y = 5}}}
        For n As Integer = 11 To 48
            dd.Kensashi(n) = 1
        Next
        Return dd
    End Function

    <Fact>
    Public Sub DiagChartColoursTeethByTheirHighestReading()
        Using d As New Diag
            Assert.True(d.MakeImage(gr, BS, NewDiag()))
            Dim img = Leadtools.Drawing.RasterImageConverter.ConvertToImage(d.GetImage, Leadtools.Drawing.ConvertToImageOptions.None)
            Dim c = Center(16)
            Near(Color.FromArgb(255, 128, 128), Pixel(img, c))
            Near(Color.White, Pixel(img, Center(26)))
            Assert.Equal(16, d.GetPosition(c.X, c.Y))
            Assert.Equal(0, d.GetPosition(1, 1))
            Assert.Equal(d.MI.W(16), d.GetHaImage(16).ImageWidth)
            Assert.True(d.Save(FileIn("d.jpg")))
        End Using
    End Sub

    <Fact>
    Public Sub MirroredDiagChartColoursTheMirroredTooth()
        Using d As New Diag
            d.MakeImage(gr, BS, NewDiag(), True)
            Dim img = Leadtools.Drawing.RasterImageConverter.ConvertToImage(d.GetImage, Leadtools.Drawing.ConvertToImageOptions.None)
            Near(Color.FromArgb(255, 128, 128), Pixel(img, Center(26)))
            Near(Color.White, Pixel(img, Center(16)))
        End Using
    End Sub

    <Fact>
    Public Sub AnyImageIsSavedAgainAsJpeg()
        Using b As New Bitmap(20, 10)
            b.Save(FileIn("x.png"), Imaging.ImageFormat.Png)
        End Using
        Assert.True(ReadLeadandSave.Fixinfo(FileIn("x.png")))
        Assert.Equal({&HFF, &HD8}, File.ReadAllBytes(FileIn("x.png")).Take(2).Select(Function(v) CInt(v)))
        File.WriteAllText(FileIn("t.png"), "no image")
        Assert.False(ReadLeadandSave.Fixinfo(FileIn("t.png")))
    End Sub
#End Region
End Class
