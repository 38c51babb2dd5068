Imports Leadtools
Imports Leadtools.Codecs
Imports Leadtools.Drawing
Imports Leadtools.ImageProcessing

''' <summary>
''' Horseshoe chart: both arches seen from the biting side, the upper arch on top with its front
''' teeth at the top edge, the lower arch below with its front teeth at the bottom edge. Teeth are
''' addressed as in KokuImage (quadrant * 10 + position). Each tooth is the bitmap named k and its
''' number, or k and its number + 40 for a milk tooth (Koku 2), centred on its point of the arch;
''' magenta is the bitmaps' transparent colour. Its surfaces are the bitmaps named l, the number and
''' s: 1 buccal, 2 distal, 3 lingual, 4 mesial and 5 occlusal (teeth 4 to 8 only). In PlaqueMode
''' those surfaces show the plaque; otherwise the tooth is tinted with ShikanColor and the C and I
''' marks go on the surfaces.
''' </summary>
Public Class BateiImage
    Implements IDisposable

    Const BateiW As Integer = 800
    Const BateiH As Integer = 1200
    Public Property BackColor As Color = Color.FromArgb(255, 234, 234)

    ''' <summary>
    ''' Plaque surfaces are painted over in red; otherwise they are half-tinted with it.
    ''' </summary>
    Public Property PlaquePictureMoreContrast As Boolean = False
    Public Property PlaqueMode As Boolean = False
    Public Property WritePcrFlg As Boolean = False
    Public Property Pcr As Integer

    ''' <summary>
    ''' Interdental brushes, two digits per space as the record's other per-tooth strings: space
    ''' 10 (between 11 and 21), 11 to 17 (between 11-12 ... 17-18), 21 to 27, 30, 31 to 37 and 41 to
    ''' 47, the digits of space n at n * 2 - 2. The value is the ID of an item of ShikanBurashiData,
    ''' whose DesignKbn followed by n names the bitmap and whose Color, if any, fills it.
    ''' </summary>
    Public Property ShikanBurashiString As String = ""
    Public Property ShikanBurashiData As List(Of ShikanBurashiItem)
    Public Property DiagData As List(Of DiagSubItem)
    Public Property filename As String
    Public HantenFlg As Boolean

    Public Plaque(5, 50) As Integer
    Public Mode(50) As Integer
    Public Koku(50) As Integer
    Public Shikan(50) As Integer
    Public Shikon(50) As Integer
    Public ShikanColor(50) As Color
    Public CColor(50, 5) As Color
    Public CSize(50, 5) As Integer
    Public IColor(50, 5) As Color
    Public ISize(50, 5) As Integer

    ''' <summary>
    ''' Box of each tooth on the chart, from the last MakeBateiImages, for hit tests.
    ''' </summary>
    Public L(50) As Integer
    Public T(50) As Integer
    Public W(50) As Integer
    Public H(50) As Integer

    Public RIBatei As RasterImage

    ''' <summary>
    ''' Centre of positions 1 to 8 from the midline (x) and from the arch's front edge (y).
    ''' </summary>
    Shared ReadOnly UpperX As Integer() = {0, 38, 97, 139, 170, 191, 207, 215, 214}
    Shared ReadOnly UpperY As Integer() = {0, 56, 93, 143, 203, 263, 337, 422, 501}
    Shared ReadOnly LowerX As Integer() = {0, 25, 70, 110, 142, 163, 179, 184, 176}
    Shared ReadOnly LowerY As Integer() = {0, 53, 77, 120, 178, 240, 320, 415, 506}

    Dim codec As RasterCodecs
    Dim regionColor As New RasterColor(255, 0, 255)
    Dim FillCmd As New FillCommand
    Dim LRFlg As Boolean
    Dim ShikanBurashiMode As Boolean

    Public Sub New(Optional ByVal ShikanBurashiMode As Boolean = False)
        Dim InstallDir As String = ""
        Using RegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Cyvinex\DE")
            If RegKey IsNot Nothing Then InstallDir = RegKey.GetValue("InstallDir", "")
        End Using
        If InstallDir = "" Then InstallDir = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        RasterSupport.SetLicense(System.IO.Path.Combine(InstallDir, "lead.lic"), "YOUR_LEADTOOLS_DEVELOPER_KEY")
        codec = New RasterCodecs
        Me.ShikanBurashiMode = ShikanBurashiMode
    End Sub

    ''' <summary>
    ''' Draws the chart anew into RIBatei; with WriteLRFlg also the side labels.
    ''' </summary>
    Public Function MakeBateiImages(ByVal WriteLRFlg As Boolean) As Boolean
        LRFlg = WriteLRFlg
        If RIBatei IsNot Nothing Then RIBatei.Dispose()
        RIBatei = New RasterImage(RasterMemoryFlags.Conventional, BateiW, BateiH, 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)
        FillCmd.Color = RasterColorConverter.FromColor(BackColor)
        FillCmd.Run(RIBatei)
        For i1 As Integer = 1 To 4
            For i2 As Integer = 1 To 8
                MakeTooth(i1 * 10 + i2)
            Next
        Next
        If ShikanBurashiMode Then SetShikanBurashi()
        If PlaqueMode And WritePcrFlg Then
            WriteText("PCR:" & Pcr & "%", 24, BateiW / 2, BateiH / 2, True)
        End If
        If WriteLRFlg Then WriteLR()
        Return True
    End Function

    ''' <summary>
    ''' A tooth is drawn as KokuImage draws a crown: not for Mode 1, 2 or 9, nor for a Shikan other
    ''' than 0 or 1. Its box is set in any case.
    ''' </summary>
    Private Sub MakeTooth(ByVal sNo As Integer)
        Dim n As Integer = If(Koku(sNo) = 2, sNo + 40, sNo)
        Dim RI1 As RasterImage = LoadImage("k" & n)
        W(sNo) = If(RI1 Is Nothing, 0, RI1.ImageWidth)
        H(sNo) = If(RI1 Is Nothing, 0, RI1.ImageHeight)
        L(sNo) = CenterX(sNo) - W(sNo) \ 2
        T(sNo) = CenterY(sNo) - H(sNo) \ 2
        If RI1 Is Nothing Then Return
        If Mode(sNo) <> 1 And Mode(sNo) <> 2 And Mode(sNo) <> 9 And (Shikan(sNo) = 0 Or Shikan(sNo) = 1) Then
            Dim RG1 As RasterRegion = Shape(RI1)
            If ShikanColor(sNo) <> Nothing Then Tint(RI1, RG1, ShikanColor(sNo), True)
            For s As Integer = 1 To 5
                Dim RI2 As RasterImage = LoadImage("l" & n & s)
                Dim RG2 As RasterRegion = If(RI2 Is Nothing, RG1, Shape(RI2))
                If PlaqueMode Then
                    If Plaque(s, sNo) = 1 And RI2 IsNot Nothing Then Tint(RI1, RG2, Color.Red, Not PlaquePictureMoreContrast)
                Else
                    ' Caries as an ellipse and restorations as a box, Size percent of the surface's
                    ' bounds, on the surface's centre.
                    If CSize(sNo, s) > 0 Then Mark(RI1, RG2, CSize(sNo, s), CColor(sNo, s), True)
                    If ISize(sNo, s) > 0 Then Mark(RI1, RG2, ISize(sNo, s), IColor(sNo, s), False)
                End If
                If RI2 IsNot Nothing Then RI2.Dispose()
            Next
            RI1.SetRegion(Nothing, RG1, RasterRegionCombineMode.Set)
            Paste(RI1, L(sNo), T(sNo))
        End If
        RI1.Dispose()
    End Sub

    Private Function CenterX(ByVal sNo As Integer) As Integer
        Dim q As Integer = sNo \ 10
        Dim x As Integer = If(q < 3, UpperX(sNo Mod 10), LowerX(sNo Mod 10))
        Return BateiW \ 2 + If(q = 1 Or q = 4, -x, x)
    End Function

    Private Function CenterY(ByVal sNo As Integer) As Integer
        If sNo \ 10 < 3 Then Return UpperY(sNo Mod 10)
        Return BateiH - LowerY(sNo Mod 10)
    End Function

    Private Function LoadImage(ByVal Name As String) As RasterImage
        Dim bmp As Bitmap = CType(My.Resources.ResourceManager.GetObject(Name), Bitmap)
        If bmp Is Nothing Then Return Nothing
        Return RasterImageConverter.ConvertFromImage(bmp, ConvertFromImageOptions.None)
    End Function

    ''' <summary>
    ''' The pixels of a bitmap that are not magenta. The bitmap is left without a region.
    ''' </summary>
    Private Function Shape(ByVal RI As RasterImage) As RasterRegion
        RI.AddColorToRegion(regionColor, RasterRegionCombineMode.SetNot)
        Shape = RI.GetRegion(Nothing)
        RI.MakeRegionEmpty()
    End Function

    ''' <summary>
    ''' Lays Color over the pixels of RG on RI: half and half when Average, else in full.
    ''' </summary>
    Private Sub Tint(ByVal RI As RasterImage, ByVal RG As RasterRegion, ByVal Color As Color, ByVal Average As Boolean, Optional ByVal XFm As RasterRegionXForm = Nothing, Optional ByVal Box As LeadRect = Nothing, Optional ByVal Ellipse As Boolean = False)
        Using RI2 As New RasterImage(RasterMemoryFlags.Conventional, RI.ImageWidth, RI.ImageHeight, 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)
            FillCmd.Color = RasterColorConverter.FromColor(Color)
            FillCmd.Run(RI2)
            RI2.SetRegion(Nothing, RG, RasterRegionCombineMode.Set)
            If XFm IsNot Nothing Then
                If Ellipse Then
                    RI2.AddEllipseToRegion(XFm, Box, RasterRegionCombineMode.And)
                Else
                    RI2.AddRectangleToRegion(XFm, Box, RasterRegionCombineMode.And)
                End If
            End If
            Dim Cmd As New CombineFastCommand
            Cmd.DestinationImage = RI
            Cmd.DestinationRectangle = New LeadRect(0, 0, RI.ImageWidth, RI.ImageHeight)
            Cmd.Flags = If(Average, CombineFastCommandFlags.OperationAverage, CombineFastCommandFlags.Destination1)
            Cmd.Run(RI2)
        End Using
    End Sub

    Private Sub Mark(ByVal RI As RasterImage, ByVal RG As RasterRegion, ByVal Size As Integer, ByVal Color As Color, ByVal Ellipse As Boolean)
        Dim b As LeadRect = RG.GetBounds()
        Dim XFm As New RasterRegionXForm
        Dim mw As Integer = b.Width * Size \ 100
        Dim mh As Integer = b.Height * Size \ 100
        XFm.XOffset = b.X + (b.Width - mw) \ 2
        XFm.YOffset = b.Y + (b.Height - mh) \ 2
        Tint(RI, RG, Color, True, XFm, New LeadRect(0, 0, mw, mh), Ellipse)
    End Sub

    ''' <summary>
    ''' Copies the pixels of RI's region (all when it has none) onto the chart at (x, y).
    ''' </summary>
    Private Sub Paste(ByVal RI As RasterImage, ByVal x As Integer, ByVal y As Integer)
        Dim Cmd As New CombineFastCommand
        Cmd.DestinationImage = RIBatei
        Cmd.DestinationRectangle = New LeadRect(x, y, RI.ImageWidth, RI.ImageHeight)
        Cmd.Flags = CombineFastCommandFlags.Destination1
        Cmd.Run(RI)
    End Sub

    ''' <summary>
    ''' Draws each brush of ShikanBurashiString centred between its two teeth.
    ''' </summary>
    Private Sub SetShikanBurashi()
        If ShikanBurashiData Is Nothing Or String.IsNullOrEmpty(ShikanBurashiString) Then Return
        For Each p As Integer In {10, 11, 12, 13, 14, 15, 16, 17, 21, 22, 23, 24, 25, 26, 27, 30, 31, 32, 33, 34, 35, 36, 37, 41, 42, 43, 44, 45, 46, 47}
            If ShikanBurashiString.Length < p * 2 Then Exit For
            Dim ID As Integer = Val(ShikanBurashiString.Substring(p * 2 - 2, 2))
            Dim SB As ShikanBurashiItem = ShikanBurashiData.Where(Function(c) c.ID = ID).FirstOrDefault
            If ID = 0 Or SB Is Nothing Then Continue For
            Dim RI1 As RasterImage = LoadImage(SB.DesignKbn & p)
            If RI1 Is Nothing Then Continue For
            Dim RG1 As RasterRegion = Shape(RI1)
            If SB.Color <> "" Then Tint(RI1, RG1, ColorTranslator.FromHtml(SB.Color), False)
            RI1.SetRegion(Nothing, RG1, RasterRegionCombineMode.Set)
            ' Space 10 lies between 11 and 21, and 30 between 31 and 41.
            Dim a As Integer = If(p Mod 10 = 0, p + 1, p)
            Dim b As Integer = If(p Mod 10 = 0, p + 11, p + 1)
            Paste(RI1, (CenterX(a) + CenterX(b) - RI1.ImageWidth) \ 2, (CenterY(a) + CenterY(b) - RI1.ImageHeight) \ 2)
            RI1.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Each DIAGNOdent reading as "●" and its value, at the place of the tooth's bitmap where it was
    ''' taken (the bitmap Diag.GetHaImage shows). On a mirrored chart (Hanten) the reading goes to the
    ''' mirrored tooth, mirrored across it.
    ''' </summary>
    Public Sub SetDiagValue(ByVal Hanten As Boolean)
        If DiagData Is Nothing Then Return
        Using G As New RasterImageGdiPlusGraphicsContainer(RIBatei), F As New Font("Meiryo", 14)
            For Each D As DiagSubItem In DiagData
                Dim t1 As Integer = If(Hanten, ReverseI(D.sNo \ 10) * 10 + D.sNo Mod 10, D.sNo)
                Dim x As Integer = L(t1) + D.X
                If Hanten Then x = L(t1) + W(t1) - D.X - G.Graphics.MeasureString("●", F).Width
                G.Graphics.DrawString("●" & D.Value, F, Brushes.Black, x, T(t1) + D.Y)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The side labels, swapped when HantenFlg is set.
    ''' </summary>
    Public Sub WriteLR()
        WriteText(If(HantenFlg, "左", "右"), 30, 40, BateiH / 2, True)
        WriteText(If(HantenFlg, "右", "左"), 30, BateiW - 40, BateiH / 2, True)
    End Sub

    Private Sub WriteText(ByVal Str As String, ByVal Size As Integer, ByVal x As Single, ByVal y As Single, ByVal Center As Boolean)
        Using G As New RasterImageGdiPlusGraphicsContainer(RIBatei), F As New Font("Meiryo", Size)
            Dim Sz As SizeF = G.Graphics.MeasureString(Str, F)
            If Center Then
                x -= Sz.Width / 2
                y -= Sz.Height / 2
            End If
            G.Graphics.DrawString(Str, F, Brushes.Black, x, y)
        End Using
    End Sub

    ''' <summary>
    ''' Mirrors the chart left to right: the teeth of quadrants 1 and 2, and of 3 and 4, trade their
    ''' data, and the chart is drawn again as MakeBateiImages last drew it.
    ''' </summary>
    Public Sub Hanten()
        For i1 As Integer = 1 To 3 Step 2
            For i2 As Integer = 1 To 8
                Dim a As Integer = i1 * 10 + i2
                Dim b As Integer = a + 10
                Swap(Mode(a), Mode(b))
                Swap(Koku(a), Koku(b))
                Swap(Shikan(a), Shikan(b))
                Swap(Shikon(a), Shikon(b))
                Swap(ShikanColor(a), ShikanColor(b))
                For s As Integer = 1 To 5
                    Swap(Plaque(s, a), Plaque(s, b))
                    Swap(CColor(a, s), CColor(b, s))
                    Swap(CSize(a, s), CSize(b, s))
                    Swap(IColor(a, s), IColor(b, s))
                    Swap(ISize(a, s), ISize(b, s))
                Next
            Next
        Next
        MakeBateiImages(LRFlg)
    End Sub

    Private Shared Sub Swap(Of X)(ByRef a As X, ByRef b As X)
        Dim c As X = a
        a = b
        b = c
    End Sub

    Private Shared Function ReverseI(ByVal i As Integer) As Integer
        Return If(i = 1 Or i = 3, i + 1, i - 1)
    End Function

    ''' <summary>
    ''' Savefilename is ByRef, so when it is empty the caller gets back the filename used. False
    ''' when no name is set, no chart is made, or saving throws.
    ''' </summary>
    Public Function SaveBatei(Optional ByRef Savefilename As String = "") As Boolean
        If Savefilename = "" Then Savefilename = filename
        If Savefilename = "" Or RIBatei Is Nothing Then Return False
        Try
            codec.Save(RIBatei, Savefilename, RasterImageFormat.Jpeg, 24)
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If RIBatei IsNot Nothing Then RIBatei.Dispose()
        codec.Dispose()
        GC.SuppressFinalize(Me)
    End Sub
End Class
