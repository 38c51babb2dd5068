' Composes a chart of 32 slots, coded quadrant * 10 + position (11–18, 21–28, 31–38, 41–48), into
' one LEADTOOLS RasterImage held in RIShiretsu, then draws lines, numbers and text over it with
' GDI+. Callers fill the public per-slot arrays and flags, then call MakeShiretsuImages or Hanten,
' which run Calc to lay out the slots from BaseL, BaseT and BaseW and paste masked resource
' bitmaps through the shared BaseCombine command. The overlay, hit-test and region helpers reuse
' the L, T, W and H values stored by the layout, so they must run after it. Pure magenta
' (regionColor) marks pixels to leave out when bitmaps are pasted.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports Leadtools
Imports Leadtools.Codecs
Imports Leadtools.Drawing
Imports Leadtools.ImageProcessing
Imports Leadtools.ImageProcessing.Effects
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Public Class KokuImage
    Implements IDisposable

    ''' <summary>
    ''' Chooses when MakeShiniku runs relative to the slot bitmaps: Koku draws the Shiniku band
    ''' first so MakeShikon and MakeShikan paint over it, Pocket draws it last so it covers them,
    ''' and Toka draws it last with BaseCombine switched to OperationAverage so it blends with what
    ''' is already there.
    ''' </summary>
    Public Enum MakeMode
        Koku = 1
        Pocket = 2
        Toka = 3
    End Enum

    ''' <summary>
    ''' Size of the full canvas made by MakeRIShiretsu. WriteLR centres its labels vertically on
    ''' ShiretsuH, but its x positions are fixed at 100 and 1950, so they do not follow a changed
    ''' ShiretsuW.
    ''' </summary>
    Public Property ShiretsuW As Integer = 2100
    Public Property ShiretsuH As Integer = 850
    ''' <summary>
    ''' Heights of the Shiniku band inside a slot. In quadrants 1 and 2 the band starts at the slot
    ''' top. In quadrants 3 and 4 it is pushed down by H34Height - H34KonHeight, which is 367 - 249
    ''' = 118 with the defaults. The curve, line and Doyo code all use this same offset.
    ''' </summary>
    Public Property H12KonHeight As Integer = 276
    Public Property H34KonHeight As Integer = 249
    ''' <summary>
    ''' Slot heights for quadrants 1–2 and 3–4. With BaseT of 30 and 440, the upper row spans y
    ''' 30–433 and the lower row spans y 440–807, which fits inside the default ShiretsuH of 850.
    ''' </summary>
    Public Property H12Height As Integer = 403
    Public Property H34Height As Integer = 367
    Public Property PerBaseColor As New RasterColor(85, 62, 28)

    ''' <summary>
    ''' Colour for the part of the Shiniku band outside ShinikuHeight. The constructor also copies
    ''' it into every ShinikuColor entry for codes 11–48 as their starting colour.
    ''' </summary>
    Public Property ShinikuDColor As Color = Color.FromArgb(249, 202, 221)
    Public Property BackColor As Color = Color.FromArgb(255, 234, 234)
    Public Property PenWidth As Integer = 6
    Public Property SyuketsuColor As Color
    Public Property HainoColor As Color
    Public Property SyuketsuHainoColor As Color
    ''' <summary>
    ''' Doyo0Mode lets SetDoyoNumber draw slots whose Doyo is 0. DoyoImageMode is tested before
    ''' DoyoRomaMode, so when both are set, the image form wins.
    ''' </summary>
    Public Property Doyo0Mode As Boolean = False
    Public Property DoyoImageMode As Boolean = False
    Public Property DoyoRomaMode As Boolean = False
    Public Property FurcationMode As Boolean = False
    Public Property Pocket4mmColor As Color

    Public HantenFlg As Boolean
    ''' <summary>
    ''' PocketLineMode1 draws the curve from Pocket and PocketLineMode2 draws the curve from
    ''' Pocket2. PocketTaisyukuMode makes MakeShiniku and SetSyuketsu follow the Pocket curve
    ''' instead of straight bands. PocketOnlyB stops SetPocket from drawing lines and numbers, and
    ''' cuts the index text down to the Bop value.
    ''' </summary>
    Public Property PocketLineMode1 As Boolean = False
    Public Property PocketLineMode2 As Boolean = False
    Public Property PocketHikakuMode As Boolean = False
    Public Property PocketTaisyukuMode As Boolean = False
    Public Property PocketOnlyB As Boolean = False
    Public Property PocketBMode As PocketBloodModeEnum
    Public Property PocketLineColor As Color
    Public Property PocketLineColor2 As Color

    ''' <summary>
    ''' Read by GetPocketArray, SetSyuketsu and SetPocketNumber. Value 3 builds the curve from all
    ''' three site values of a slot, while other values use site 1 only. Value 1 also gives one
    ''' number per slot and one Syuketsu line per slot. Values other than 1 print three numbers.
    ''' </summary>
    Public PocketMode As Integer
    Public Property KokuFlg As Boolean = False
    Public Property PlaqueFlg As Boolean = False
    Public Property PocketFlg As Boolean = False
    ''' <summary>
    ''' Indexed (slot code, site 1–3); row and column 0 are not read by the drawing code. Pocket
    ''' feeds the curves, numbers, Syuketsu lines and the Taisyuku Shiniku shape. Pocket2 feeds the
    ''' second line. Hanten in ALMode swaps Pocket3 and Pocket5 into Pocket.
    ''' </summary>
    Public Pocket(50, 3) As Integer
    Public Pocket2(50, 3) As Integer
    ''' <summary>
    ''' Per slot and site, 0 means no line; values 1–3 index the Pens array in SetSyuketsu directly,
    ''' so no other values are allowed.
    ''' </summary>
    Public Syuketsu(50, 3) As Integer
    Public Syuketsu2(50, 3) As Integer

    Public Pocket3(50, 3) As Integer
    Public Pocket4(50, 3) As Integer

    Public Pocket5(50, 3) As Integer
    Public Pocket6(50, 3) As Integer
    ''' <summary>
    ''' Sites 1–6 per slot. SetFurcationNumber reads Furc, where values 1–3 choose the F1–F3 bitmaps
    ''' and 0 draws nothing.
    ''' </summary>
    Public Furc(50, 6) As Integer
    Public Furc2(50, 6) As Integer
    Public Furc3(50, 3) As Integer
    Public Furc4(50, 3) As Integer

    Public Property PocketIndexFlg As Boolean = False
    ''' <summary>
    ''' Integers printed as percentages by WritePocketIndex and WritePocketIndex2; this class only
    ''' displays them and never computes them.
    ''' </summary>
    Public PI4 As Integer
    Public Bop As Integer
    Public PI6 As Integer

    Public Doyo(50) As Integer
    Public ShikanColor(50) As Color
    Public ShikanNoColor(50) As Boolean
    Public IColor(50, 5) As Color
    Public ISize(50, 5) As Integer
    Public CColor(50, 5) As Color
    Public CSize(50, 5) As Integer

    ''' <summary>
    ''' A band drawn across the Shikan shape. WSDSize is a percentage of the shape height that is
    ''' halved before use, and 0 disables the band.
    ''' </summary>
    Public WSDColor(50) As Color
    Public WSDSize(50) As Integer

    ''' <summary>
    ''' ShinikuHeight is the percentage of the Shiniku band filled with ShinikuColor. At 100 the
    ''' whole band takes that colour; lower values leave the rest in ShinikuDColor.
    ''' </summary>
    Public ShinikuColor(50) As Color
    Public ShinikuHeight(50) As Integer
    Public PerColor(50) As Color
    ''' <summary>
    ''' Selects the bitmap family and layout for a slot. Value 9 makes MakeShikon and MakeShikan
    ''' draw nothing. Values 1 and 2 suppress the Shikan bitmap. Value 2 also takes its width from
    ''' BaseW(91–94). Numbers, Doyo and furcation marks are drawn only when Mode is 0.
    ''' </summary>
    Public Mode(50) As Integer
    ''' <summary>
    ''' Value 2 adds 40 to the code used for the width lookup and for the "a"/"b" bitmap names, so
    ''' slot 13 uses BaseW(53) and "a53".
    ''' </summary>
    Public Koku(50) As Integer
    Public Shikan(50) As Integer
    Public Shikon(50) As Integer
    Public ShikonColor(50) As Color
    ''' <summary>
    ''' Text lines per slot. The constructor creates an empty list for codes 11–48, and SetByomei
    ''' draws at most five lines of it.
    ''' </summary>
    Public Byomei(50) As List(Of String)
    ''' <summary>
    ''' Width table keyed by the code Calc computes. Codes 11–48 are the plain widths. Codes 51–55,
    ''' 61–65, 71–75 and 81–85 are the +40 entries used when Koku is 2, and they exist for positions
    ''' 1–5 only. Codes 91–94 give one width per quadrant for Mode 2.
    ''' </summary>
    Dim BaseW(100) As Integer
    ''' <summary>
    ''' Per-slot layout in canvas pixels, filled by Calc (or by MakeShiretsuImage for a single slot)
    ''' and read by every drawing, hit-test and region method.
    ''' </summary>
    Dim L(50) As Integer
    Dim W(50) As Integer
    Dim H(50) As Integer
    Dim T(50) As Integer
    ''' <summary>
    ''' Per-quadrant top y and anchor x. Quadrants 1 and 4 grow leftward from BaseL, and quadrants 2
    ''' and 3 grow rightward from it.
    ''' </summary>
    Public BaseT(4) As Integer
    Public BaseL(4) As Integer

    Dim codec As RasterCodecs
    ''' <summary>
    ''' Key colour for transparency: AddColorToRegion(regionColor, SetNot) selects every pixel that
    ''' is not this magenta, so pastes skip the magenta background of source bitmaps.
    ''' </summary>
    Dim regionColor As New RasterColor(255, 0, 255)
    Dim disposed As Boolean = False
    ''' <summary>
    ''' Shared fill command. Every caller sets Color just before Run, because the previous caller's
    ''' colour is still in it.
    ''' </summary>
    Dim FillCmd As New Leadtools.ImageProcessing.FillCommand
    ''' <summary>
    ''' Shared paste command. BaseChange points it at RIShiretsu, and each drawing method sets
    ''' DestinationRectangle (and sometimes Flags) before Run(source). Code that switches Flags must
    ''' restore Destination1 afterwards.
    ''' </summary>
    Dim BaseCombine As New CombineFastCommand
    ''' <summary>
    ''' Per-slot scratch images that MakeShikon creates on first use at W×H. Calc and
    ''' MakeShiretsuImage dispose them so a later width change is not drawn into a stale-size
    ''' buffer.
    ''' </summary>
    Public TempRI(50) As RasterImage
    Public RIShiretsu As RasterImage

    ''' <summary>
    ''' Finds the install folder, loads the LEADTOOLS licence and creates the codec. It then resets
    ''' the per-slot arrays for codes 11–48 and fills the fixed width and anchor tables that Calc
    ''' depends on.
    ''' </summary>
    Public Sub New()
        Dim InstallDir As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        ' The registry value overrides the assembly folder. A missing key or an empty value falls
        ' back to the folder of the running assembly, so the licence file is always looked up
        ' somewhere.
        Using RegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Cyvinex\DE")
            If Not RegKey Is Nothing Then
                InstallDir = RegKey.GetValue("InstallDir", "")
                RegKey.Close()
            End If
        End Using
        If InstallDir = "" Then
            InstallDir = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        End If
        ' The licence must be set before RasterCodecs or any other LEADTOOLS command is used,
        ' which is why this runs before the codec is created.
        RasterSupport.SetLicense(System.IO.Path.Combine(InstallDir, "lead.lic"), "YOUR_LEADTOOLS_DEVELOPER_KEY")
        codec = New RasterCodecs

        ' Codes 19, 20, 29 and the like also fall inside 11–48 and are reset too; the drawing
        ' loops never read them. Colours are set to Nothing (the default Color), which the drawing
        ' code treats as "no tint".
        For i1 As Integer = 11 To 48
            Byomei(i1) = New List(Of String)
            Shikan(i1) = 0
            ShinikuColor(i1) = ShinikuDColor
            ShinikuHeight(i1) = 100
            ShikanColor(i1) = Nothing
            ShikonColor(i1) = Nothing
            PerColor(i1) = Nothing
            WSDColor(i1) = Nothing
            WSDSize(i1) = 0
            For i2 As Integer = 1 To 5
                IColor(i1, i2) = Nothing
                ISize(i1, i2) = 0
                CColor(i1, i2) = Nothing
                CSize(i1, i2) = 0
            Next
        Next

        ' Widths in pixels for quadrant 1. Calc stacks them leftward from BaseL(1) = 1040, so slot
        ' 11 spans x 905–1040 and slot 12 spans 799–905.
        BaseW(18) = 115
        BaseW(17) = 122
        BaseW(16) = 139
        BaseW(15) = 100
        BaseW(14) = 115
        BaseW(13) = 107
        BaseW(12) = 106
        BaseW(11) = 135

        BaseW(21) = 135
        BaseW(22) = 106
        BaseW(23) = 107
        BaseW(24) = 115
        BaseW(25) = 100
        BaseW(26) = 139
        BaseW(27) = 121
        BaseW(28) = 116

        BaseW(48) = 131
        BaseW(47) = 131
        BaseW(46) = 143
        BaseW(45) = 93
        BaseW(44) = 95
        BaseW(43) = 86
        BaseW(42) = 92
        BaseW(41) = 98

        BaseW(31) = 98
        BaseW(32) = 92
        BaseW(33) = 86
        BaseW(34) = 95
        BaseW(35) = 93
        BaseW(36) = 142
        BaseW(37) = 131
        BaseW(38) = 130

        BaseW(55) = 126
        BaseW(54) = 107
        BaseW(53) = 90
        BaseW(52) = 85
        BaseW(51) = 106

        BaseW(61) = 106
        BaseW(62) = 86
        BaseW(63) = 89
        BaseW(64) = 107
        BaseW(65) = 127

        BaseW(75) = 134
        BaseW(74) = 119
        BaseW(73) = 82
        BaseW(72) = 72
        BaseW(71) = 61

        BaseW(81) = 60
        BaseW(82) = 71
        BaseW(83) = 82
        BaseW(84) = 118
        BaseW(85) = 134

        BaseW(91) = 149
        BaseW(92) = 149
        BaseW(93) = 130
        BaseW(94) = 130

        ' With these values, quadrant 1 runs leftward and quadrant 2 rightward from a 20-pixel gap
        ' between x 1040 and 1060 at y 30. Quadrants 4 and 3 repeat that at y 440.
        BaseT(1) = 30
        BaseT(2) = 30
        BaseT(3) = 440
        BaseT(4) = 440

        BaseL(1) = 1040
        BaseL(2) = 1060
        BaseL(3) = 1060
        BaseL(4) = 1040
    End Sub


    ''' <summary>
    ''' Standard dispose pattern; repeated calls do nothing after the first because of the disposed
    ''' flag.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Releases RIShiretsu, the codec and every TempRI slot. After this the instance cannot load or
    ''' save, because codec is disposed.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposed = False Then
            If disposing Then
                If RIShiretsu IsNot Nothing Then
                    RIShiretsu.Dispose()
                End If
                If codec IsNot Nothing Then
                    codec.Dispose()
                End If
                For i1 As Integer = 0 To 50
                    If TempRI(i1) IsNot Nothing Then
                        TempRI(i1).Dispose()
                    End If
                Next
            End If
            disposed = True
        End If
    End Sub

    ''' <summary>
    ''' Loads two chart images, stacks them on a white canvas with a caption above each and the
    ''' pocket index at the top right, and saves the result as a 24-bit JPEG to fn3. It returns
    ''' False when either load gives Nothing or any step throws, and True after a successful save.
    ''' </summary>
    Public Function MakePocketSaveImage(fn1 As String, fn2 As String, fn3 As String) As Boolean
        Dim RI1 As RasterImage = Nothing
        Dim RI2 As RasterImage = Nothing
        Dim RISave As RasterImage = Nothing
        Try
            RI1 = codec.Load(fn1)
            RI2 = codec.Load(fn2)
            If RI1 Is Nothing Or RI2 Is Nothing Then
                Return False
            End If
            ' The canvas height is two image heights plus 100 pixels for the captions. With
            ' 850-pixel inputs it is 1800 pixels: the first image at y 50–900, the second at y
            ' 950–1800, and the second caption at y 905.
            RISave = New RasterImage(RasterMemoryFlags.Conventional, RI1.ImageWidth, RI1.ImageHeight * 2 + 100, 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)
            FillCmd.Color = New RasterColor(255, 255, 255)
            FillCmd.Run(RISave)
            ' This local command shadows the BaseCombine field, so the field stays aimed at
            ' RIShiretsu for the other drawing methods.
            Dim BaseCombine As New CombineFastCommand
            BaseCombine.DestinationImage = RISave
            BaseCombine.SourcePoint = New LeadPoint(0, 0)
            BaseCombine.Flags = CombineFastCommandFlags.Destination1

            BaseCombine.DestinationRectangle = New LeadRect(0, 50, RI1.ImageWidth, RI1.ImageHeight)
            ' A full-image region is set before each paste so the combine covers the whole loaded
            ' image.
            RI1.AddRectangleToRegion(Nothing, New LeadRect(0, 0, RI1.Width, RI1.Height), RasterRegionCombineMode.Set)
            BaseCombine.Run(RI1)
            ' The second image's y comes from RI2's own height, so the layout assumes both inputs
            ' are the same height.
            BaseCombine.DestinationRectangle = New LeadRect(0, RI2.ImageHeight + 100, RI2.ImageWidth, RI2.ImageHeight)
            RI2.AddRectangleToRegion(Nothing, New LeadRect(0, 0, RI2.Width, RI2.Height), RasterRegionCombineMode.Set)
            BaseCombine.Run(RI2)

            Using Img As New RasterImageGdiPlusGraphicsContainer(RISave)
                Dim F As New Font("Meiryo", 18)
                Dim g1 As Graphics = Img.Graphics
                g1.DrawString("<<頬唇側>>", F, Brushes.Black, 0, 5)
                g1.DrawString("<<舌側>>", F, Brushes.Black, 0, 55 + RI1.ImageHeight)
                g1.Dispose()
            End Using

            ' WritePocketIndex2 puts the index text on a single line at the top right, clear of
            ' the captions at the left.
            If PocketIndexFlg = True Then
                WritePocketIndex2(RISave)
            End If

            RI1.Dispose()
            RI2.Dispose()
            codec.Save(RISave, fn3, RasterImageFormat.Jpeg, 24)
            RISave.Dispose()
        Catch ex As Exception
            If RI1 IsNot Nothing Then RI1.Dispose()
            If RI2 IsNot Nothing Then RI2.Dispose()
            If RISave IsNot Nothing Then RISave.Dispose()
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Aims the shared BaseCombine at RI and resets its origin and flags. It must run whenever
    ''' RIShiretsu is replaced, or later pastes go to the old image.
    ''' </summary>
    Public Sub BaseChange(RI As RasterImage)
        BaseCombine.DestinationImage = RI
        BaseCombine.SourcePoint = New LeadPoint(0, 0)
        BaseCombine.Flags = CombineFastCommandFlags.Destination1
    End Sub

    Public Property filename As String
    ''' <summary>
    ''' Saves RIShiretsu as a 24-bit JPEG. Because Savefilename is ByRef, a caller passing an empty
    ''' string gets the filename property written back into its variable. It returns False when both
    ''' names are empty, when there is no image, or when the save throws.
    ''' </summary>
    Public Function SaveShiretsu(Optional ByRef Savefilename As String = "") As Boolean
        If Savefilename = "" Then
            Savefilename = filename
        End If
        If Savefilename = "" Then
            Return False
        End If

        Try
            If RIShiretsu IsNot Nothing Then
                codec.Save(RIShiretsu, Savefilename, RasterImageFormat.Jpeg, 24)
                Return True
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Replaces the canvas with an external image and retargets BaseCombine. L, T, W and H are not
    ''' recomputed, so hit-testing and overlays keep using the last layout.
    ''' </summary>
    Public Sub LoadKokuFromImage(ByVal Img As System.Drawing.Image)
        RIShiretsu = RasterImageConverter.ConvertFromImage(Img, ConvertFromImageOptions.None)
        BaseChange(RIShiretsu)
    End Sub
    Public Sub LoadKokuFromImage(ByVal fn As String)
        RIShiretsu = codec.Load(fn)
        BaseChange(RIShiretsu)
    End Sub

    ''' <summary>
    ''' Writes PI4, PI6 and Bop on three lines (or Bop alone when PocketOnlyB is set) at the
    ''' bottom-left corner. Its y is the image height minus the measured text height minus 2.
    ''' </summary>
    Public Sub WritePocketIndex(RIIndex As RasterImage)
        Using Img As New RasterImageGdiPlusGraphicsContainer(RIIndex)
            Dim F As New Font("Meiryo", 20)
            Dim g1 As Graphics = Img.Graphics
            Dim Str As String
            If PocketOnlyB = False Then
                Str = "PI4:" & PI4 & "%" & vbCrLf _
                    & "PI6:" & PI6 & "%" & vbCrLf _
                    & "BOP:" & Bop & "%"
            Else
                Str = "BOP:" & Bop & "%"
            End If

            Dim Sz1 As SizeF = g1.MeasureString(Str, F)
            g1.DrawString(Str, F, Brushes.Black, 0, RIIndex.ImageHeight - Sz1.Height - 2)
            g1.Dispose()
        End Using
    End Sub

    ''' <summary>
    ''' Single-line form of the index, right-aligned at the top edge. Its x is the image width minus
    ''' the measured width minus 2, and its y is 2.
    ''' </summary>
    Public Sub WritePocketIndex2(RIIndex As RasterImage)
        Using Img As New RasterImageGdiPlusGraphicsContainer(RIIndex)
            Dim F As New Font("Meiryo", 20)
            Dim g1 As Graphics = Img.Graphics
            Dim Str As String
            If PocketOnlyB = False Then
                Str = "PI4:" & PI4 & "% " _
                    & "PI6:" & PI6 & "% " _
                    & "BOP:" & Bop & "%"
            Else
                Str = " BOP:" & Bop & "%"
            End If

            Dim Sz1 As SizeF = g1.MeasureString(Str, F)
            g1.DrawString(Str, F, Brushes.Black, RIIndex.ImageWidth - Sz1.Width - 2, 2)
            g1.Dispose()
        End Using
    End Sub

    ''' <summary>
    ''' Draws the two side labels on RIShiretsu at x 100 and 1950, vertically at (ShiretsuH - 50) /
    ''' 2 = 400 with the default height. HantenFlg swaps which label goes on which side, so the
    ''' caller sets it to match a Hanten call.
    ''' </summary>
    Public Sub WriteLR()
        Using Img As New RasterImageGdiPlusGraphicsContainer(RIShiretsu)
            Dim F As New Font("Meiryo", 30)
            Dim g1 As Graphics = Img.Graphics
            Dim Str1 As String = ""
            Dim Str2 As String = ""
            If HantenFlg = True Then
                Str1 = "左"
                Str2 = "右"
            Else
                Str1 = "右"
                Str2 = "左"
            End If
            g1.DrawString(Str1, F, Brushes.Black, 100, (ShiretsuH - 50) / 2)
            g1.DrawString(Str2, F, Brushes.Black, 1950, (ShiretsuH - 50) / 2)
            g1.Dispose()
        End Using
    End Sub
    ''' <summary>
    ''' Returns a System.Drawing copy of the current canvas for display; later drawing on RIShiretsu
    ''' does not change the returned image.
    ''' </summary>
    Public Function GetImage() As System.Drawing.Image
        Return RasterImageConverter.ConvertToImage(RIShiretsu, ConvertToImageOptions.None)
    End Function

    ''' <summary>
    ''' Swaps quadrant 1 with 2 and quadrant 3 with 4 in all the per-slot data, keeping positions,
    ''' then redraws. Because ReverseI undoes itself, a second call restores the original data. In
    ''' ALMode the MKMode and WriteKoku arguments are ignored and a fixed pocket sequence is drawn;
    ''' otherwise the chart is drawn from MKMode with the requested overlays.
    ''' </summary>
    Public Sub Hanten(ByVal MKMode As KokuImage.MakeMode, WriteKoku As Boolean, WritePocket As Boolean, Optional ALMode As Boolean = False)

        Dim Pocketb(50, 3) As Integer
        Dim Pocket2b(50, 3) As Integer
        Dim Pocket3b(50, 3) As Integer
        Dim Pocket4b(50, 3) As Integer
        Dim Pocket5b(50, 3) As Integer
        Dim Pocket6b(50, 3) As Integer
        Dim Furcb(50, 6) As Integer
        Dim Syuketsub(50, 3) As Integer
        Dim Syuketsu2b(50, 3) As Integer
        Dim Doyob(50) As Integer
        Dim ShikanColorb(50) As Color
        Dim ShikanNoColorb(50) As Boolean
        Dim IColorb(50, 5) As Color
        Dim ISizeb(50, 5) As Integer
        Dim CColorb(50, 5) As Color
        Dim CSizeb(50, 5) As Integer

        Dim WSDColorb(50) As Color
        Dim WSDSizeb(50) As Integer

        Dim ShinikuColorb(50) As Color
        Dim ShinikuHeightb(50) As Integer
        Dim PerColorb(50) As Color
        Dim Modeb(50) As Integer
        Dim Kokub(50) As Integer
        Dim Shikanb(50) As Integer
        Dim Shikonb(50) As Integer
        Dim ShikonColorb(50) As Color

        Dim Byomeib(50) As List(Of String)

        ' The source code is ReverseI(quadrant) * 10 + position, so slot 11 receives the data of
        ' slot 21, and slot 34 receives the data of slot 44.
        For i1 As Integer = 1 To 4
            For i2 As Integer = 1 To 8
                Dim Tp As Integer = i1 * 10 + i2
                For i3 As Integer = 1 To 3
                    Pocketb(Tp, i3) = Pocket(ReverseI(i1) * 10 + i2, i3)
                    Pocket2b(Tp, i3) = Pocket2(ReverseI(i1) * 10 + i2, i3)
                    Pocket3b(Tp, i3) = Pocket3(ReverseI(i1) * 10 + i2, i3)
                    Pocket4b(Tp, i3) = Pocket4(ReverseI(i1) * 10 + i2, i3)
                    Pocket5b(Tp, i3) = Pocket5(ReverseI(i1) * 10 + i2, i3)
                    Pocket6b(Tp, i3) = Pocket6(ReverseI(i1) * 10 + i2, i3)
                    Syuketsub(Tp, i3) = Syuketsu(ReverseI(i1) * 10 + i2, i3)
                    Syuketsu2b(Tp, i3) = Syuketsu2(ReverseI(i1) * 10 + i2, i3)
                Next
                For i3 As Integer = 1 To 5
                    IColorb(Tp, i3) = IColor(ReverseI(i1) * 10 + i2, i3)
                    ISizeb(Tp, i3) = ISize(ReverseI(i1) * 10 + i2, i3)
                    CColorb(Tp, i3) = CColor(ReverseI(i1) * 10 + i2, i3)
                    CSizeb(Tp, i3) = CSize(ReverseI(i1) * 10 + i2, i3)
                Next
                For i3 As Integer = 1 To 6
                    Furcb(Tp, i3) = Furc(ReverseI(i1) * 10 + i2, i3)
                Next
                Doyob(Tp) = Doyo(ReverseI(i1) * 10 + i2)
                ShikanColorb(Tp) = ShikanColor(ReverseI(i1) * 10 + i2)
                ShikanNoColorb(Tp) = ShikanNoColor(ReverseI(i1) * 10 + i2)
                WSDColorb(Tp) = WSDColor(ReverseI(i1) * 10 + i2)
                WSDSizeb(Tp) = WSDSize(ReverseI(i1) * 10 + i2)
                ShinikuColorb(Tp) = ShinikuColor(ReverseI(i1) * 10 + i2)
                ShinikuHeightb(Tp) = ShinikuHeight(ReverseI(i1) * 10 + i2)
                PerColorb(Tp) = PerColor(ReverseI(i1) * 10 + i2)
                Modeb(Tp) = Mode(ReverseI(i1) * 10 + i2)
                Kokub(Tp) = Koku(ReverseI(i1) * 10 + i2)
                Shikanb(Tp) = Shikan(ReverseI(i1) * 10 + i2)
                Shikonb(Tp) = Shikon(ReverseI(i1) * 10 + i2)
                ShikonColorb(Tp) = ShikonColor(ReverseI(i1) * 10 + i2)
                Byomeib(Tp) = Byomei(ReverseI(i1) * 10 + i2)
            Next
        Next

        ' The fields are replaced with the new arrays rather than updated in place. A caller still
        ' holding a reference to an old array keeps seeing unswapped data, and Byomei lists are
        ' shared between the old and new arrays.
        Pocket = Pocketb
        Pocket2 = Pocket2b
        Pocket3 = Pocket3b
        Pocket4 = Pocket4b
        Pocket5 = Pocket5b
        Pocket6 = Pocket6b
        Furc = Furcb
        Syuketsu = Syuketsub
        Syuketsu2 = Syuketsu2b

        Doyo = Doyob
        ShikanColor = ShikanColorb
        ShikanNoColor = ShikanNoColorb
        IColor = IColorb
        ISize = ISizeb
        CColor = CColorb
        CSize = CSizeb

        WSDColor = WSDColorb
        WSDSize = WSDSizeb
        ShinikuColor = ShinikuColorb
        ShinikuHeight = ShinikuHeightb
        PerColor = PerColorb
        Mode = Modeb
        Koku = Kokub
        Shikan = Shikanb
        Shikon = Shikonb
        ShikonColor = ShikonColorb
        Byomei = Byomeib

        If ALMode = True Then
            PocketLineMode1 = False
            PocketTaisyukuMode = True
            MakeShiretsuImages(MakeMode.Pocket)
            SetSyuketsu()
            PocketTaisyukuMode = False
            PocketLineMode1 = True
            Pocket = Pocket3
            SetPocketLine(1)
            PocketLineMode1 = False
            Pocket = Pocket5
            SetPocket()

        Else
            MakeShiretsuImages(MKMode)
            If WriteKoku = True Then
                SetByomei()
                WriteLR()
            End If
            If WritePocket = True Then
                SetSyuketsu()
                SetPocket()
            End If
        End If
        ' Both conditions are needed: PocketIndexFlg alone does not write the index when no pocket
        ' overlay was requested.
        If PocketIndexFlg = True And WritePocket = True Then
            WritePocketIndex(RIShiretsu)
        End If
    End Sub

    ''' <summary>
    ''' Clears the whole canvas to BackColor and redraws one slot at its stored L and T, in the same
    ''' layer order as MakeShiretsuImages. The slot positions must already exist from an earlier
    ''' layout.
    ''' </summary>
    Public Function MakeSoloImage(ByVal MKMode As KokuImage.MakeMode, ByVal sNo As Integer)
        BaseChange(RIShiretsu)
        BaseCombine.Flags = CombineFastCommandFlags.Destination1
        FillCmd.Color = RasterColorConverter.FromColor(BackColor)
        FillCmd.Run(RIShiretsu)
        If MKMode = MakeMode.Koku Then
            MakeShiniku(L(sNo), T(sNo), sNo)
        End If
        MakeShikon(L(sNo), T(sNo), sNo)
        MakeShikan(L(sNo), T(sNo), sNo)
        If MKMode = MakeMode.Pocket Then
            MakeShiniku(L(sNo), T(sNo), sNo)
        ElseIf MKMode = MakeMode.Toka Then
            BaseCombine.Flags = CombineFastCommandFlags.OperationAverage
            MakeShiniku(L(sNo), T(sNo), sNo)
            BaseCombine.Flags = CombineFastCommandFlags.Destination1
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds a fresh canvas, lays out all 32 slots with Calc and draws them in order: quadrants
    ''' 1–4, positions 1–8. It then smooths the edges of the whole image. Overlays such as
    ''' SetSyuketsu or SetPocket must be called after this, because it replaces RIShiretsu.
    ''' </summary>
    Public Function MakeShiretsuImages(ByVal MKMode As KokuImage.MakeMode) As Boolean
        MakeRIShiretsu()
        BaseChange(RIShiretsu)
        Calc()

        For i1 As Integer = 1 To 4
            For i2 As Integer = 1 To 8
                Dim sNo As Integer = i1 * 10 + i2
                ' Layer order depends on mode: Koku puts Shiniku under the Shikon and Shikan
                ' bitmaps, while Pocket and Toka paint it over them. Toka switches the shared
                ' flags to OperationAverage for that one call and restores Destination1 before the
                ' next slot.
                If MKMode = MakeMode.Koku Then
                    MakeShiniku(L(sNo), T(sNo), sNo)
                End If
                MakeShikon(L(sNo), T(sNo), sNo)
                MakeShikan(L(sNo), T(sNo), sNo)
                If MKMode = MakeMode.Pocket Then
                    MakeShiniku(L(sNo), T(sNo), sNo)
                ElseIf MKMode = MakeMode.Toka Then
                    BaseCombine.Flags = CombineFastCommandFlags.OperationAverage
                    MakeShiniku(L(sNo), T(sNo), sNo)
                    BaseCombine.Flags = CombineFastCommandFlags.Destination1
                End If
            Next
        Next

        ' The region left by the pastes is cleared so SmoothEdgesCommand works on the whole canvas
        ' rather than on the last pasted shape.
        RIShiretsu.MakeRegionEmpty()

        Dim SmoothEdgesCmd As New SmoothEdgesCommand
        SmoothEdgesCmd.Amount = 40
        SmoothEdgesCmd.Threshold = 10
        SmoothEdgesCmd.Run(RIShiretsu)

        Return True
    End Function

    ''' <summary>
    ''' Renders one slot into its own canvas of exactly W×H with L and T set to 0. For example, sNo
    ''' 36 with Koku 0 and Mode 0 gives W = BaseW(36) = 142 and H = H34Height = 367. Later hit-tests
    ''' and overlays therefore see this slot at the origin.
    ''' </summary>
    Public Function MakeShiretsuImage(ByVal sNo As Integer, ByVal MKMode As KokuImage.MakeMode) As Boolean
        ' Splits the two-digit code into quadrant and position by its decimal digits, so sNo must
        ' lie between 10 and 99.
        Dim k1 As Integer = CInt(sNo.ToString.Substring(0, 1))
        Dim k2 As Integer = CInt(sNo.ToString.Substring(1, 1))
        Dim k3 As Integer = sNo

        If Koku(sNo) = 2 Then
            k3 += 40
        End If

        If k1 < 3 Then
            H(sNo) = H12Height
        Else
            H(sNo) = H34Height
        End If
        If Mode(sNo) <> 2 Then
            W(sNo) = BaseW(k3)
        Else
            Select Case k1
                Case 1
                    W(sNo) = BaseW(91)
                Case 2
                    W(sNo) = BaseW(92)
                Case 3
                    W(sNo) = BaseW(93)
                Case 4
                    W(sNo) = BaseW(94)
            End Select
        End If

        L(sNo) = 0
        T(sNo) = 0
        ' The scratch image is dropped because MakeShikon reuses TempRI without resizing it, and
        ' this slot's width may have changed.
        If TempRI(sNo) IsNot Nothing Then
            TempRI(sNo).Dispose()
            TempRI(sNo) = Nothing
        End If

        ' RIShiretsu is replaced here and BaseCombine is retargeted directly. The flags are not
        ' reset, so they are whatever the last caller left.
        RIShiretsu = New RasterImage(RasterMemoryFlags.Conventional, W(sNo), H(sNo), 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)
        BaseCombine.DestinationImage = RIShiretsu
        FillCmd.Color = RasterColorConverter.FromColor(BackColor)
        FillCmd.Run(RIShiretsu)
        If MKMode = MakeMode.Koku Then
            MakeShiniku(L(sNo), T(sNo), sNo)
        End If
        MakeShikon(L(sNo), T(sNo), sNo)
        MakeShikan(L(sNo), T(sNo), sNo)
        If MKMode = MakeMode.Pocket Then
            MakeShiniku(L(sNo), T(sNo), sNo)
        ElseIf MKMode = MakeMode.Toka Then
            BaseCombine.Flags = CombineFastCommandFlags.OperationAverage
            MakeShiniku(L(sNo), T(sNo), sNo)
            BaseCombine.Flags = CombineFastCommandFlags.Destination1
        End If
        Dim SmoothEdgesCmd As New SmoothEdgesCommand
        SmoothEdgesCmd.Amount = 40
        SmoothEdgesCmd.Threshold = 10
        SmoothEdgesCmd.Run(RIShiretsu)
        Return True
    End Function

    ''' <summary>
    ''' Creates the full-size canvas and paints it BackColor. BaseCombine is not retargeted here;
    ''' callers follow this with BaseChange.
    ''' </summary>
    Public Sub MakeRIShiretsu()
        RIShiretsu = New RasterImage(RasterMemoryFlags.Conventional, ShiretsuW, ShiretsuH, 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)
        FillCmd.Color = RasterColorConverter.FromColor(BackColor)
        FillCmd.Run(RIShiretsu)
    End Sub


    Public Function MakeShikan(ByVal Left As Integer, ByVal Top As Integer, ByVal sNo As Integer) As Boolean
        Dim k1 As Integer = CInt(sNo.ToString.Substring(0, 1))
        Dim k2 As Integer = CInt(sNo.ToString.Substring(1, 1))
        Dim RI1 As RasterImage = Nothing
        ' Bitmaps come from resources named by a letter plus the code. "e" is used for Mode 3, "i"
        ' for Shikan 1, and "a" for Shikan 0. "a" takes code + 40 when Koku is 2, so slot 12 uses
        ' "a52".
        If Mode(sNo) <> 1 And Mode(sNo) <> 2 And Mode(sNo) <> 9 Then
            If Mode(sNo) = 3 Then
                RI1 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("e" & sNo), Bitmap), ConvertFromImageOptions.None)
            ElseIf Shikan(sNo) = 1 Then
                RI1 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("i" & sNo), Bitmap), ConvertFromImageOptions.None)
            ElseIf Shikan(sNo) = 0 Then
                If Koku(sNo) = 2 Then
                    RI1 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("a" & CStr(sNo + 40)), Bitmap), ConvertFromImageOptions.None)
                Else
                    RI1 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("a" & sNo), Bitmap), ConvertFromImageOptions.None)
                End If
            End If
        End If
        If RI1 IsNot Nothing Then
            ' RG1 keeps the shape, meaning every non-magenta pixel. Each mark below is intersected
            ' with it so nothing spills outside the outline. RG1 is also restored onto RI1 before
            ' the final paste.
            RI1.AddColorToRegion(regionColor, RasterRegionCombineMode.SetNot)
            Dim RG1 As RasterRegion = RI1.GetRegion(Nothing)
            Dim RI2 As New RasterImage(RasterMemoryFlags.Conventional, W(sNo), H(sNo), 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)
            Dim CombineCmmd As New CombineFastCommand
            ' RI1's region is cleared so it can serve as the destination of the averaging
            ' combines. RI2 is a same-size scratch image refilled with each mark colour.
            RI1.MakeRegionEmpty()
            ' A colour left at Nothing skips the tint. Otherwise a solid fill is averaged over the
            ' whole bitmap, which halves the distance of every pixel toward ShikanColor.
            If ShikanColor(sNo) <> Nothing Then
                FillCmd.Color = RasterColorConverter.FromColor(ShikanColor(sNo))
                FillCmd.Run(RI2)
                CombineCmmd.Flags = CombineFastCommandFlags.OperationAverage
                CombineCmmd.DestinationImage = RI1
                CombineCmmd.DestinationRectangle = New LeadRect(0, 0, W(sNo), H(sNo))
                CombineCmmd.Run(RI2)
            End If



            ' The band is the shape's bounds intersected with a full-width rectangle whose height
            ' is Height * WSDSize / 100 / 2. For bounds 200 high and WSDSize 50 that is 50 pixels.
            ' It sits at the top of the shape in quadrants 1–2 and at the bottom in quadrants 3–4.
            If WSDSize(sNo) > 0 Then
                Dim tbh As Integer
                Dim tbw As Integer
                Dim lbl1 As LeadRect
                RI2.MakeRegionEmpty()
                FillCmd.Color = RasterColorConverter.FromColor(WSDColor(sNo))
                FillCmd.Run(RI2)
                RI2.SetRegion(Nothing, RG1, RasterRegionCombineMode.Set)
                lbl1 = RG1.GetBounds()
                Dim XFm As New RasterRegionXForm
                tbh = lbl1.Height * WSDSize(sNo) / 100 / 2
                tbw = lbl1.Width
                XFm.XOffset = lbl1.X
                If k1 < 3 Then
                    XFm.YOffset = lbl1.Y
                Else
                    XFm.YOffset = (lbl1.Y + (lbl1.Height - tbh))
                End If
                RI2.AddRectangleToRegion(XFm, New LeadRect(0, 0, tbw, tbh), RasterRegionCombineMode.And)

                Dim RGw1 As RasterRegion = RI2.GetRegion(Nothing)
                RGw1.GetBounds()
                CombineCmmd.Flags = CombineFastCommandFlags.OperationAverage
                CombineCmmd.DestinationImage = RI1
                CombineCmmd.DestinationRectangle = New LeadRect(0, 0, W(sNo), H(sNo))
                CombineCmmd.Run(RI2)
                RGw1.Dispose()
            End If

            ' Picks the largest of CSize 1, 3 and 5 together with its colour. The tests use strict
            ' "<", so on a tie the lower index keeps its colour.
            Dim hh As Integer = 0
            Dim hc As Color = CColor(sNo, 1)
            hh = CSize(sNo, 1)
            If hh < CSize(sNo, 3) Then
                hh = CSize(sNo, 3)
                hc = CColor(sNo, 3)
            End If

            If hh < CSize(sNo, 5) Then
                hh = CSize(sNo, 5)
                hc = CColor(sNo, 5)
            End If

            ' The ellipse is hh percent of the bounds, centred horizontally and centred on the
            ' bottom edge in quadrants 1–2 or on the top edge in 3–4. Only the half inside the
            ' shape survives the And. For bounds (10, 20, 100, 200) and hh 40 it is 40×80 at x 40,
            ' y 180–260, centred on y 220.
            If hh > 0 Then
                Dim tbh As Integer
                Dim tbw As Integer
                Dim lbl1 As LeadRect
                RI2.MakeRegionEmpty()
                FillCmd.Color = RasterColorConverter.FromColor(hc)
                FillCmd.Run(RI2)
                RI2.SetRegion(Nothing, RG1, RasterRegionCombineMode.Set)
                lbl1 = RG1.GetBounds()
                Dim XFm As New RasterRegionXForm
                tbh = lbl1.Height * hh / 100
                tbw = lbl1.Width * hh / 100
                XFm.XOffset = (lbl1.X + (lbl1.Width - tbw) / 2)
                If k1 < 3 Then
                    XFm.YOffset = (lbl1.Y + (lbl1.Height - tbh) + tbh / 2)
                Else
                    XFm.YOffset = (lbl1.Y - tbh / 2)
                End If
                RI2.AddEllipseToRegion(XFm, New LeadRect(0, 0, tbw, tbh), RasterRegionCombineMode.And)

                Dim RGw1 As RasterRegion = RI2.GetRegion(Nothing)
                RGw1.GetBounds()
                CombineCmmd.Flags = CombineFastCommandFlags.OperationAverage
                CombineCmmd.DestinationImage = RI1
                CombineCmmd.DestinationRectangle = New LeadRect(0, 0, W(sNo), H(sNo))
                CombineCmmd.Run(RI2)
                RGw1.Dispose()
            End If

            ' Side ellipse centred on the shape's left edge in quadrants 1 and 4 and on the right
            ' edge in 2 and 3, vertically centred. CSize 4 below uses the opposite edge.
            If CSize(sNo, 2) > 0 Then
                Dim tbh As Integer
                Dim tbw As Integer
                Dim lbl1 As LeadRect
                RI2.MakeRegionEmpty()
                FillCmd.Color = RasterColorConverter.FromColor(CColor(sNo, 2))
                FillCmd.Run(RI2)
                RI2.SetRegion(Nothing, RG1, RasterRegionCombineMode.Set)
                lbl1 = RG1.GetBounds()
                Dim XFm As New RasterRegionXForm

                tbh = lbl1.Height * CSize(sNo, 2) / 100
                tbw = lbl1.Width * CSize(sNo, 2) / 100
                If k1 = 1 Or k1 = 4 Then
                    XFm.XOffset = (lbl1.X - tbw / 2)
                Else
                    XFm.XOffset = (lbl1.X + lbl1.Width - tbw / 2)
                End If
                XFm.YOffset = (lbl1.Y + (lbl1.Height - tbh) / 2)

                RI2.AddEllipseToRegion(XFm, New LeadRect(0, 0, tbw, tbh), RasterRegionCombineMode.And)

                Dim RGw1 As RasterRegion = RI2.GetRegion(Nothing)
                RGw1.GetBounds()
                CombineCmmd.Flags = CombineFastCommandFlags.OperationAverage
                CombineCmmd.DestinationImage = RI1
                CombineCmmd.DestinationRectangle = New LeadRect(0, 0, W(sNo), H(sNo))
                CombineCmmd.Run(RI2)
                RGw1.Dispose()
            End If

            If CSize(sNo, 4) > 0 Then
                Dim tbh As Integer
                Dim tbw As Integer
                Dim lbl1 As LeadRect
                RI2.MakeRegionEmpty()
                FillCmd.Color = RasterColorConverter.FromColor(CColor(sNo, 4))
                FillCmd.Run(RI2)
                RI2.SetRegion(Nothing, RG1, RasterRegionCombineMode.Set)
                lbl1 = RG1.GetBounds()
                Dim XFm As New RasterRegionXForm

                tbh = lbl1.Height * CSize(sNo, 4) / 100
                tbw = lbl1.Width * CSize(sNo, 4) / 100
                If k1 = 1 Or k1 = 4 Then
                    XFm.XOffset = (lbl1.X + lbl1.Width - tbw / 2)
                Else
                    XFm.XOffset = (lbl1.X - tbw / 2)
                End If
                XFm.YOffset = (lbl1.Y + (lbl1.Height - tbh) / 2)

                RI2.AddEllipseToRegion(XFm, New LeadRect(0, 0, tbw, tbh), RasterRegionCombineMode.And)

                Dim RGw1 As RasterRegion = RI2.GetRegion(Nothing)
                RGw1.GetBounds()
                CombineCmmd.Flags = CombineFastCommandFlags.OperationAverage
                CombineCmmd.DestinationImage = RI1
                CombineCmmd.DestinationRectangle = New LeadRect(0, 0, W(sNo), H(sNo))
                CombineCmmd.Run(RI2)
                RGw1.Dispose()
            End If

            ' Same choice of the largest of entries 1, 3 and 5 as for the C marks, but drawn as a
            ' rectangle clipped to the shape.
            hh = ISize(sNo, 1)
            hc = IColor(sNo, 1)
            If hh < ISize(sNo, 3) Then
                hh = ISize(sNo, 3)
                hc = IColor(sNo, 3)
            End If

            If hh < ISize(sNo, 5) Then
                hh = ISize(sNo, 5)
                hc = IColor(sNo, 5)
            End If
            If hh > 0 Then
                Dim tbh As Integer
                Dim tbw As Integer
                Dim lbl1 As LeadRect
                RI2.MakeRegionEmpty()
                FillCmd.Color = RasterColorConverter.FromColor(hc)
                FillCmd.Run(RI2)
                RI2.SetRegion(Nothing, RG1, RasterRegionCombineMode.Set)
                lbl1 = RG1.GetBounds()
                Dim XFm As New RasterRegionXForm
                tbh = lbl1.Height * hh / 100
                tbw = lbl1.Width * hh / 100
                XFm.XOffset = (lbl1.X + (lbl1.Width - tbw) / 2)
                If k1 < 3 Then
                    XFm.YOffset = (lbl1.Y + (lbl1.Height - tbh) + tbh / 2)
                Else
                    XFm.YOffset = (lbl1.Y - tbh / 2)
                End If
                RI2.AddRectangleToRegion(XFm, New LeadRect(0, 0, tbw, tbh), RasterRegionCombineMode.And)
                Dim RGw1 As RasterRegion = RI2.GetRegion(Nothing)
                RGw1.GetBounds()
                CombineCmmd.Flags = CombineFastCommandFlags.OperationAverage
                CombineCmmd.DestinationImage = RI1
                CombineCmmd.DestinationRectangle = New LeadRect(0, 0, W(sNo), H(sNo))
                CombineCmmd.Run(RI2)
                RGw1.Dispose()
            End If

            ' Side rectangles that mirror the C side ellipses: entry 2 sits on the left edge in
            ' quadrants 1 and 4, and entry 4 sits on the opposite edge.
            If ISize(sNo, 2) > 0 Then
                Dim tbh As Integer
                Dim tbw As Integer
                Dim lbl1 As LeadRect
                RI2.MakeRegionEmpty()
                FillCmd.Color = RasterColorConverter.FromColor(IColor(sNo, 2))
                FillCmd.Run(RI2)
                RI2.SetRegion(Nothing, RG1, RasterRegionCombineMode.Set)
                lbl1 = RG1.GetBounds()
                Dim XFm As New RasterRegionXForm

                tbh = lbl1.Height * ISize(sNo, 2) / 100
                tbw = lbl1.Width * ISize(sNo, 2) / 100
                If k1 = 1 Or k1 = 4 Then
                    XFm.XOffset = (lbl1.X - tbw / 2)
                Else
                    XFm.XOffset = (lbl1.X + lbl1.Width - tbw / 2)
                End If
                XFm.YOffset = (lbl1.Y + (lbl1.Height - tbh) / 2)

                RI2.AddRectangleToRegion(XFm, New LeadRect(0, 0, tbw, tbh), RasterRegionCombineMode.And)

                Dim RGw1 As RasterRegion = RI2.GetRegion(Nothing)
                RGw1.GetBounds()
                CombineCmmd.Flags = CombineFastCommandFlags.OperationAverage
                CombineCmmd.DestinationImage = RI1
                CombineCmmd.DestinationRectangle = New LeadRect(0, 0, W(sNo), H(sNo))
                CombineCmmd.Run(RI2)
                RGw1.Dispose()
            End If

            If ISize(sNo, 4) > 0 Then
                Dim tbh As Integer
                Dim tbw As Integer
                Dim lbl1 As LeadRect
                RI2.MakeRegionEmpty()
                FillCmd.Color = RasterColorConverter.FromColor(IColor(sNo, 4))
                FillCmd.Run(RI2)
                RI2.SetRegion(Nothing, RG1, RasterRegionCombineMode.Set)
                lbl1 = RG1.GetBounds()
                Dim XFm As New RasterRegionXForm

                tbh = lbl1.Height * ISize(sNo, 4) / 100
                tbw = lbl1.Width * ISize(sNo, 4) / 100
                If k1 = 1 Or k1 = 4 Then
                    XFm.XOffset = (lbl1.X + lbl1.Width - tbw / 2)
                Else
                    XFm.XOffset = (lbl1.X - tbw / 2)
                End If
                XFm.YOffset = (lbl1.Y + (lbl1.Height - tbh) / 2)

                RI2.AddRectangleToRegion(XFm, New LeadRect(0, 0, tbw, tbh), RasterRegionCombineMode.And)

                Dim RGw1 As RasterRegion = RI2.GetRegion(Nothing)
                RGw1.GetBounds()
                CombineCmmd.Flags = CombineFastCommandFlags.OperationAverage
                CombineCmmd.DestinationImage = RI1
                CombineCmmd.DestinationRectangle = New LeadRect(0, 0, W(sNo), H(sNo))
                CombineCmmd.Run(RI2)
                RGw1.Dispose()
            End If


            ' The shape region is restored so the paste into the chart copies only non-magenta
            ' pixels, including their averaged mark colours.
            RI1.SetRegion(Nothing, RG1, RasterRegionCombineMode.Set)

            BaseCombine.DestinationRectangle = New LeadRect(Left, Top, RI1.ImageWidth, RI1.ImageHeight)
            BaseCombine.Run(RI1)
            RG1.Dispose()
            RI1.Dispose()
            RI2.Dispose()
        End If

        Return True
    End Function


    ''' <summary>
    ''' Adds the slot's rectangle to the canvas region. When there is no region, or the current
    ''' region's bounds start at x 0, the rectangle replaces the region instead of being combined
    ''' with Or.
    ''' </summary>
    Public Sub SetAnimateAddRegion(ByVal TempNo As Integer)
        If RIShiretsu.HasRegion = True Then
            If RIShiretsu.GetRegion(Nothing).GetBounds.Left = 0 Then
                RIShiretsu.AddRectangleToRegion(Nothing, New LeadRect(L(TempNo), T(TempNo), W(TempNo), H(TempNo)), RasterRegionCombineMode.Set)
            Else
                RIShiretsu.AddRectangleToRegion(Nothing, New LeadRect(L(TempNo), T(TempNo), W(TempNo), H(TempNo)), RasterRegionCombineMode.Or)
            End If
        Else
            RIShiretsu.AddRectangleToRegion(Nothing, New LeadRect(L(TempNo), T(TempNo), W(TempNo), H(TempNo)), RasterRegionCombineMode.Set)
        End If
    End Sub

    ''' <summary>
    ''' Selects the union of the listed slots' rectangles; the first entry uses Set and later ones
    ''' use Or. An empty list leaves the region empty.
    ''' </summary>
    Public Sub SetAnimateRegionMulti(Lst As List(Of Integer))
        RIShiretsu.MakeRegionEmpty()
        For I As Integer = 0 To Lst.Count - 1
            Dim TempNo As Integer = Lst(I)
            If I = 0 Then
                RIShiretsu.AddRectangleToRegion(Nothing, New LeadRect(L(TempNo), T(TempNo), W(TempNo), H(TempNo)), RasterRegionCombineMode.Set)
            Else
                RIShiretsu.AddRectangleToRegion(Nothing, New LeadRect(L(TempNo), T(TempNo), W(TempNo), H(TempNo)), RasterRegionCombineMode.Or)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Hit-tests (x, y) against the stored slot rectangles, edges included, and selects the
    ''' matching one as the region. It returns the code, or 0 when no slot matches. Exit For leaves
    ''' only the inner loop, so within a quadrant the lower position wins; for instance x 905 on the
    ''' 11/12 border gives 11.
    ''' </summary>
    Public Function SetAnimateRegion(ByVal x As Integer, ByVal y As Integer) As Integer
        Dim RtNo As Integer = 0
        For i1 As Integer = 1 To 4
            For i2 As Integer = 1 To 8
                Dim TempNo As Integer = i1 * 10 + i2
                If L(TempNo) <= x And L(TempNo) + W(TempNo) >= x And T(TempNo) <= y And T(TempNo) + H(TempNo) >= y Then
                    RtNo = TempNo
                    Exit For
                End If
            Next
        Next

        If RtNo > 0 Then
            RIShiretsu.AddRectangleToRegion(Nothing, New LeadRect(L(RtNo), T(RtNo), W(RtNo), H(RtNo)), RasterRegionCombineMode.Set)
        End If
        Return RtNo
    End Function

    ''' <summary>
    ''' Same hit-test as SetAnimateRegion, but without touching the region. It returns 0 when the
    ''' point lies outside every slot or inside the gap between quadrants.
    ''' </summary>
    Public Function GetShiban(ByVal x As Integer, ByVal y As Integer) As Integer
        Dim RtNo As Integer = 0
        For i1 As Integer = 1 To 4
            For i2 As Integer = 1 To 8
                Dim TempNo As Integer = i1 * 10 + i2
                If L(TempNo) <= x And L(TempNo) + W(TempNo) >= x And T(TempNo) <= y And T(TempNo) + H(TempNo) >= y Then
                    RtNo = TempNo
                    Exit For
                End If
            Next
        Next
        Return RtNo
    End Function

    ''' <summary>
    ''' Pastes the Shikon bitmap for a slot, tinted by ShikonColor, then overlays the "j" mask
    ''' filled with PerColor when that colour is set. Mode picks "d", "g" or "f". Otherwise Shikon 0
    ''' picks "b" (code + 40 when Koku is 2) and Shikon 1 picks "c". Mode 9 and any other Shikon
    ''' value draw nothing.
    ''' </summary>
    Public Function MakeShikon(ByVal Left As Integer, ByVal Top As Integer, ByVal sNo As Integer) As Boolean
        Dim RI1 As RasterImage = Nothing
        If Mode(sNo) = 9 Then
        ElseIf Mode(sNo) = 1 Then
            RI1 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("d" & sNo), Bitmap), ConvertFromImageOptions.None)
        ElseIf Mode(sNo) = 2 Then
            RI1 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("g" & sNo), Bitmap), ConvertFromImageOptions.None)
        ElseIf Mode(sNo) = 3 Then
            RI1 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("f" & sNo), Bitmap), ConvertFromImageOptions.None)
        ElseIf Shikon(sNo) = 0 Then
            If Koku(sNo) = 2 Then
                RI1 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("b" & CStr(sNo + 40)), Bitmap), ConvertFromImageOptions.None)
            Else
                RI1 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("b" & sNo), Bitmap), ConvertFromImageOptions.None)
            End If
        ElseIf Shikon(sNo) = 1 Then
            RI1 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("c" & sNo), Bitmap), ConvertFromImageOptions.None)
        End If

        If RI1 IsNot Nothing Then
            RI1.AddColorToRegion(regionColor, RasterRegionCombineMode.SetNot)
            Dim RG1 As RasterRegion = RI1.GetRegion(Nothing)
            ' TempRI is created only when missing. Callers that change W dispose it first, because
            ' an old buffer would keep its old size.
            If TempRI(sNo) Is Nothing Then
                TempRI(sNo) = New RasterImage(RasterMemoryFlags.Conventional, W(sNo), H(sNo), 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)
            End If
            Dim CombineCmmd As New CombineFastCommand
            RI1.MakeRegionEmpty()
            TempRI(sNo).MakeRegionEmpty()
            If ShikonColor(sNo) <> Nothing Then
                FillCmd.Color = RasterColorConverter.FromColor(ShikonColor(sNo))
                FillCmd.Run(TempRI(sNo))
                CombineCmmd.Flags = CombineFastCommandFlags.OperationAverage
                CombineCmmd.DestinationImage = RI1
                CombineCmmd.DestinationRectangle = New LeadRect(0, 0, W(sNo), H(sNo))
                CombineCmmd.Run(TempRI(sNo))
            End If

            RI1.SetRegion(Nothing, RG1, RasterRegionCombineMode.Set)
            BaseCombine.DestinationRectangle = New LeadRect(Left, Top, RI1.ImageWidth, RI1.ImageHeight)
            BaseCombine.Run(RI1)

            ' The "j" bitmap serves only as a mask. TempRI is filled with PerColor and pasted
            ' through the mask's non-magenta region at the same rectangle, so the colour appears
            ' only where the mask has content.
            If PerColor(sNo) <> Nothing Then
                Dim RICopy As RasterImage = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("j" & sNo), Bitmap), ConvertFromImageOptions.None)
                RICopy.AddColorToRegion(regionColor, RasterRegionCombineMode.SetNot)
                Dim RG2 As RasterRegion = RICopy.GetRegion(Nothing)
                FillCmd.Color = RasterColorConverter.FromColor(PerColor(sNo))
                FillCmd.Run(TempRI(sNo))
                TempRI(sNo).SetRegion(Nothing, RG2, RasterRegionCombineMode.Set)
                BaseCombine.DestinationRectangle = New LeadRect(Left, Top, RI1.ImageWidth, RI1.ImageHeight)
                BaseCombine.Run(TempRI(sNo))
                RG2.Dispose()
                RICopy.Dispose()
            End If
            RG1.Dispose()
            RI1.Dispose()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Draws the Syuketsu lines for all 32 slots. In Taisyuku mode the lines follow the Pocket
    ''' curve from GetPocketArray; otherwise they are straight lines on the band edge. In PocketMode
    ''' 1 or PocketBloodHa mode a slot gets one line in the pen of its highest site value; in other
    ''' modes each site gets its own third of the slot.
    ''' </summary>
    Public Function SetSyuketsu() As Boolean
        ' Index 0 stays Nothing. Syuketsu values 1, 2 and 3 select the Syuketsu, Haino and
        ' combined colours directly, at PenWidth.
        Dim Pens(3) As Pen
        Pens(1) = New Pen(SyuketsuColor, PenWidth)
        Pens(2) = New Pen(HainoColor, PenWidth)
        Pens(3) = New Pen(SyuketsuHainoColor, PenWidth)

        Using Img As New RasterImageGdiPlusGraphicsContainer(RIShiretsu)
            Dim g1 As Graphics = Img.Graphics
            g1.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            For i1 As Integer = 1 To 4
                For i2 As Integer = 1 To 8
                    Dim sNo As Integer = i1 * 10 + i2

                    If PocketTaisyukuMode = True Then
                        If PocketMode = 1 Or PocketBMode = PocketBloodModeEnum.PocketBloodHa Then
                            If Syuketsu(sNo, 1) > 0 Or Syuketsu(sNo, 2) > 0 Or Syuketsu(sNo, 3) > 0 Then
                                Dim sp As Integer = Syuketsu(sNo, 1)
                                If Syuketsu(sNo, 2) > sp Then
                                    sp = Syuketsu(sNo, 2)
                                End If
                                If Syuketsu(sNo, 3) > sp Then
                                    sp = Syuketsu(sNo, 3)
                                End If
                                ' Curve points are slot-local. Adding L and T, plus the 118-pixel
                                ' band offset in quadrants 3–4, puts them on the same baseline as
                                ' MakeShiniku's band.
                                Dim lst01 As List(Of Point) = GetPocketArray(Pocket, sNo)
                                Dim lst02 As New List(Of Point)
                                For Each pt1 As Point In lst01
                                    pt1.X += L(sNo)
                                    pt1.Y += T(sNo)
                                    If i1 > 2 Then
                                        pt1.Y += (H34Height - H34KonHeight)
                                    End If
                                    lst02.Add(pt1)
                                Next
                                g1.DrawLines(Pens(sp), lst02.ToArray)
                            End If
                        Else
                            For i3 As Integer = 1 To 3
                                If Syuketsu(sNo, i3) > 0 Then
                                    Dim lst01 As List(Of Point) = GetPocketArray(Pocket, sNo)
                                    Dim lst02 As New List(Of Point)
                                    For Each pt1 As Point In lst01
                                        pt1.X += L(sNo)
                                        pt1.Y += T(sNo)
                                        If i1 > 2 Then
                                            pt1.Y += (H34Height - H34KonHeight)
                                        End If
                                        lst02.Add(pt1)
                                    Next
                                    ' Each site takes about a third of the curve points, with
                                    ' small overlaps. In PocketMode 3 the curve has 31 points, so
                                    ' the thirds are 0–11, 9–20 and 20–30, after Integer rounding
                                    ' and the clamp to the last index. GetReversePenNo reverses
                                    ' the order of the thirds in quadrants 2 and 3.
                                    Dim lst03 As New List(Of Point)
                                    Dim Cnt As Integer = lst02.Count
                                    Dim sPos As Integer
                                    Select Case GetReversePenNo(i1, i3)
                                        Case 1
                                            sPos = 0
                                        Case 2
                                            sPos = Cnt / 3 - 1
                                        Case 3
                                            sPos = Cnt * 2 / 3 - 1
                                    End Select
                                    Dim fPos As Integer = sPos + Cnt / 3 + 1
                                    If fPos > Cnt - 1 Then
                                        fPos = Cnt - 1
                                    End If
                                    For I As Integer = sPos To fPos
                                        lst03.Add(lst02(I))
                                    Next

                                    g1.DrawLines(Pens(Syuketsu(sNo, i3)), lst03.ToArray)
                                End If
                            Next
                        End If
                    Else
                        ' The straight line runs along the band edge where a zero-depth pocket
                        ' curve would lie: y = T + 276 in quadrants 1–2 (306 for the top row) and
                        ' T + 118 in quadrants 3–4 (558 for the bottom row).
                        If PocketMode = 1 Or PocketBMode = PocketBloodModeEnum.PocketBloodHa Then
                            If Syuketsu(sNo, 1) > 0 Or Syuketsu(sNo, 2) > 0 Or Syuketsu(sNo, 3) > 0 Then
                                Dim sp As Integer = Syuketsu(sNo, 1)
                                If Syuketsu(sNo, 2) > sp Then
                                    sp = Syuketsu(sNo, 2)
                                End If
                                If Syuketsu(sNo, 3) > sp Then
                                    sp = Syuketsu(sNo, 3)
                                End If
                                If i1 < 3 Then
                                    g1.DrawLine(Pens(sp), L(sNo), T(sNo) + H12KonHeight, L(sNo) + W(sNo), T(sNo) + H12KonHeight)
                                Else
                                    g1.DrawLine(Pens(sp), L(sNo), T(sNo) + H34Height - H34KonHeight, L(sNo) + W(sNo), T(sNo) + H34Height - H34KonHeight)
                                End If
                            End If
                        Else
                            ' Site i3 covers one third of the width. With W 135, site 1 in
                            ' quadrant 1 spans L to L + 45. ReverseSPosNo mirrors the order in
                            ' quadrants 2 and 3.
                            For i3 As Integer = 1 To 3
                                If Syuketsu(sNo, i3) > 0 Then
                                    If i1 = 1 Then
                                        g1.DrawLine(Pens(Syuketsu(sNo, i3)), CSng(L(sNo) + (i3 - 1) * W(sNo) / 3), T(sNo) + H12KonHeight, CSng(L(sNo) + i3 * W(sNo) / 3), T(sNo) + H12KonHeight)
                                    ElseIf i1 = 2 Then
                                        g1.DrawLine(Pens(Syuketsu(sNo, i3)), CSng(L(sNo) + (ReverseSPosNo(i3) - 1) * W(sNo) / 3), T(sNo) + H12KonHeight, CSng(L(sNo) + ReverseSPosNo(i3) * W(sNo) / 3), T(sNo) + H12KonHeight)
                                    ElseIf i1 = 3 Then
                                        g1.DrawLine(Pens(Syuketsu(sNo, i3)), CSng(L(sNo) + (ReverseSPosNo(i3) - 1) * W(sNo) / 3), T(sNo) + H34Height - H34KonHeight, CSng(L(sNo) + ReverseSPosNo(i3) * W(sNo) / 3), T(sNo) + H34Height - H34KonHeight)
                                    ElseIf i1 = 4 Then
                                        g1.DrawLine(Pens(Syuketsu(sNo, i3)), CSng(L(sNo) + (i3 - 1) * W(sNo) / 3), T(sNo) + H34Height - H34KonHeight, CSng(L(sNo) + i3 * W(sNo) / 3), T(sNo) + H34Height - H34KonHeight)
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            Next

        End Using
        For i As Integer = 1 To 3
            Pens(i).Dispose()
        Next
        Return True
    End Function

    ''' <summary>
    ''' Mirrors a site number 1–3 so that site 1 maps to the rightmost third; any other input falls
    ''' back to 1.
    ''' </summary>
    Private Function ReverseSPosNo(ByVal Value As Integer) As Integer
        Select Case Value
            Case 1
                Return 3
            Case 2
                Return 2
            Case 3
                Return 1
            Case Else
                Return 1
        End Select
    End Function

    Public Sub SetPocket()
        If PocketOnlyB = False Then

            If PocketLineMode2 = True Then
                SetPocketLine(2)
            End If


            If PocketLineMode1 = True Then
                SetPocketLine(1)
            End If
            SetPocketNumber()
            SetDoyoNumber()

            If FurcationMode = True Then
                SetFurcationNumber()
            End If

        End If
        WriteLR()
    End Sub

    ''' <summary>
    ''' Draws one continuous curve per quadrant from Pocket (Mode 1, PocketLineColor) or Pocket2
    ''' (other values, PocketLineColor2). Inside this method the Mode parameter hides the Mode
    ''' field.
    ''' </summary>
    Public Function SetPocketLine(ByVal Mode As Integer) As Boolean
        Dim PocketTmp As Array = Nothing
        Dim Penc As Color
        ' Any selection left by SetRegion or the animate helpers is cleared before drawing on the
        ' canvas.
        RIShiretsu.MakeRegionEmpty()
        If Mode = 1 Then
            PocketTmp = Pocket
            Penc = PocketLineColor
        Else
            PocketTmp = Pocket2
            Penc = PocketLineColor2
        End If

        Using Img As New RasterImageGdiPlusGraphicsContainer(RIShiretsu)
            Dim g1 As Graphics = Img.Graphics
            g1.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Using Pen As New Pen(Penc, PenWidth)
                For i1 As Integer = 1 To 4
                    Dim lst01(50) As List(Of Point)
                    For i2 As Integer = 1 To 8
                        Dim sNo As Integer = i1 * 10 + i2
                        Dim LstMain As List(Of Point) = GetPocketArray(PocketTmp, sNo)
                        Dim lst02 As New List(Of Point)
                        For Each pt1 As Point In LstMain
                            pt1.X += L(sNo)
                            pt1.Y += T(sNo)
                            If i1 > 2 Then
                                pt1.Y += (H34Height - H34KonHeight)
                            End If
                            lst02.Add(pt1)
                        Next
                        lst01(sNo) = lst02
                    Next

                    ' Slots are joined in left-to-right screen order. Quadrants 1 and 4 grow
                    ' leftward, so ReverseNo starts them at position 8, for example 18, 17, …, 11.
                    ' The points inside each slot already run left to right, so the joined
                    ' polyline never doubles back.
                    Dim lst03 As New List(Of Point)
                    For i2 As Integer = 1 To 8
                        Dim sNo As Integer = i1 * 10 + ReverseNo(i1, i2)
                        For Each pt1 As Point In lst01(sNo)
                            lst03.Add(pt1)
                        Next
                    Next
                    g1.DrawLines(Pen, lst03.ToArray)
                Next
            End Using
        End Using
        Return True
    End Function


    ''' <summary>
    ''' Prints pocket values for slots with Mode 0 and Shikon below 9. Values above 3 use
    ''' Pocket4mmColor and the rest use black. In PocketMode 1 it prints a single site-1 value;
    ''' otherwise it prints the two outer sites on one row and the middle site on the next.
    ''' </summary>
    Public Sub SetPocketNumber()

        Using Img As New RasterImageGdiPlusGraphicsContainer(RIShiretsu)

            Dim F As Font
            Dim BaseBr As New SolidBrush(Pocket4mmColor)
            Dim BlackBr As SolidBrush = Brushes.Black
            Dim Br As SolidBrush = Brushes.Black
            Dim SpcBr As SolidBrush = Brushes.Black
            Dim BottomBr As SolidBrush = Brushes.Black

            For i1 As Integer = 1 To 4
                For i2 As Integer = 1 To 8
                    Dim sNo As Integer = i1 * 10 + i2
                    If Mode(sNo) = 0 And Shikon(sNo) < 9 Then

                        Dim g1 As Graphics = Img.Graphics
                        g1.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                        Dim PoTpT As String = ""
                        Dim PoSpT As String = ""
                        Dim PoBpT As String = ""


                        If PocketMode = 1 Then
                            PoTpT = Pocket(sNo, 1)
                            F = New Font("ＭＳ ゴシック", 24)
                            If Pocket(sNo, 1) > 3 Then
                                Br = BaseBr
                            Else
                                Br = BlackBr
                            End If
                        Else
                            ' The two outer values are padded with two spaces on opposite sides
                            ' and drawn at the same point, so one lands at the left and the other
                            ' at the right, each in its own brush. Quadrants 2 and 3 swap sites 1
                            ' and 3 to match their mirrored site order.
                            If i1 = 1 Or i1 = 4 Then
                                PoTpT = Pocket(sNo, 1) & "  "
                                PoBpT = "  " & Pocket(sNo, 3)

                                If Pocket(sNo, 1) > 3 Then
                                    Br = BaseBr
                                Else
                                    Br = BlackBr
                                End If
                                If Pocket(sNo, 3) > 3 Then
                                    BottomBr = BaseBr
                                Else
                                    BottomBr = BlackBr
                                End If
                            Else
                                PoTpT = Pocket(sNo, 3) & "  "
                                PoBpT = "  " & Pocket(sNo, 1)

                                If Pocket(sNo, 3) > 3 Then
                                    Br = BaseBr
                                Else
                                    Br = BlackBr
                                End If
                                If Pocket(sNo, 1) > 3 Then
                                    BottomBr = BaseBr
                                Else
                                    BottomBr = BlackBr
                                End If
                            End If
                            PoSpT = Pocket(sNo, 2)
                            If Pocket(sNo, 2) > 3 Then
                                SpcBr = BaseBr
                            Else
                                SpcBr = BlackBr
                            End If
                            F = New Font("ＭＳ ゴシック", 18)
                        End If

                        ' The width comes from the padded outer string when there is one, so both
                        ' overlaid strings share the same centred x.
                        Dim Sz1 As SizeF = g1.MeasureString(PoBpT, F)

                        If PoBpT <> "" Then
                            Sz1 = g1.MeasureString(PoBpT, F)
                        Else
                            Sz1 = g1.MeasureString(PoTpT, F)
                        End If


                        Dim SpSz As SizeF = g1.MeasureString(PoSpT, F)
                        Dim T1 As Single
                        Dim T2 As Single
                        ' Quadrants 1–2 start at the slot top, with the middle value one line
                        ' below. Quadrants 3–4 put the outer values on the bottom line of the slot
                        ' (T + 367 - line height) and the middle value one line above.
                        If i1 < 3 Then
                            T1 = T(sNo)
                            T2 = T(sNo) + Sz1.Height
                        Else
                            T1 = T(sNo) + H34Height - Sz1.Height
                            T2 = T(sNo) + H34Height - Sz1.Height * 2
                        End If

                        g1.DrawString(PoTpT, F, Br, L(sNo) + W(sNo) / 2 - Sz1.Width / 2, T1)
                        If PoBpT <> "" Then
                            g1.DrawString(PoBpT, F, BottomBr, L(sNo) + W(sNo) / 2 - Sz1.Width / 2, T1)
                        End If
                        If PoSpT <> "" Then
                            g1.DrawString(PoSpT, F, SpcBr, L(sNo) + W(sNo) / 2 - SpSz.Width / 2, T2)
                        End If
                        F.Dispose()
                    End If
                Next
            Next

            BaseBr.Dispose()
        End Using
    End Sub

    ''' <summary>
    ''' Draws furcation marks for slots 14, 16–18, 24, 26–28, 36–38 and 46–48 when Mode is 0 and
    ''' Shikon is neither 1 nor 9 or above. It pastes the slot's "Furc" base bitmap centred under
    ''' quadrants 1–2 or above quadrants 3–4. Each site with a Furc value of 1–3 then gets an F1–F3
    ''' icon placed from a fixed per-slot table.
    ''' </summary>
    Public Sub SetFurcationNumber()
        For i1 As Integer = 1 To 4
            For i2 As Integer = 1 To 8
                Dim sNo As Integer = i1 * 10 + i2
                If sNo = 11 Or sNo = 12 Or sNo = 13 Or sNo = 15 Or sNo = 21 Or sNo = 22 Or sNo = 23 Or sNo = 25 Or sNo = 31 Or sNo = 32 Or sNo = 33 Or sNo = 34 Or sNo = 35 Or sNo = 41 Or sNo = 42 Or sNo = 43 Or sNo = 44 Or sNo = 45 Then

                ElseIf Mode(sNo) = 0 And Shikon(sNo) < 9 And Shikon(sNo) <> 1 Then
                    ' For the default layout, upper marks start at 30 + 403 + 20 = 453 and lower
                    ' marks at 440 - 120 = 320.
                    Dim Top1 As Single
                    If i1 < 3 Then
                        Top1 = T(sNo) + H12Height + 20
                    Else
                        Top1 = T(sNo) - 120
                    End If

                    Dim RI1 As RasterImage = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("Furc" & sNo), Bitmap), ConvertFromImageOptions.None)

                    If RI1 IsNot Nothing Then
                        BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + W(sNo) / 2 - RI1.Width / 2, Top1, RI1.ImageWidth, RI1.ImageHeight)
                        RI1.MakeRegionEmpty()
                        RI1.AddColorToRegion(regionColor, RasterRegionCombineMode.SetNot)
                        BaseCombine.Run(RI1)
                        RI1.Dispose()
                    End If

                    For i3 As Integer = 1 To 6
                        If Furc(sNo, i3) > 0 Then
                            Dim RI2 As RasterImage = Nothing
                            Dim Plus1 As Integer = 0
                            Dim Plus2 As Integer = 0
                            Select Case Furc(sNo, i3)
                                Case 0
                                Case 1
                                    RI2 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("F1"), Bitmap), ConvertFromImageOptions.None)
                                Case 2
                                    RI2 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("F2"), Bitmap), ConvertFromImageOptions.None)
                                Case 3
                                    RI2 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("F3"), Bitmap), ConvertFromImageOptions.None)
                            End Select

                            If RI2 IsNot Nothing Then
                                ' Each slot/site pair has a fixed offset from the slot's left edge
                                ' and from Top1. Quadrant 2 mirrors quadrant 1: site 4 in slot 14
                                ' matches site 6 in slot 24. Flips and rotations turn the one
                                ' shared icon to face the right way, and Plus1 and Plus2 are
                                ' always 0 here.
                                If (sNo = 14 And i3 = 4) Or (sNo = 24 And i3 = 6) Then
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 5 + Plus1, Top1 + 35 + Plus2, RI2.ImageWidth, RI2.ImageHeight)
                                End If
                                If (sNo = 14 And i3 = 6) Or (sNo = 24 And i3 = 4) Then
                                    Dim FlipCmmd As New FlipCommand
                                    FlipCmmd.Horizontal = True
                                    FlipCmmd.Run(RI2)
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 70 + Plus1, Top1 + 35 + Plus2, RI2.ImageWidth, RI2.ImageHeight)
                                End If
                                If (sNo = 16 And i3 = 2) Or (sNo = 26 And i3 = 2) Then
                                    ' RotateCommand takes hundredths of a degree, so 90 * 100 is a
                                    ' quarter turn; the quadrant 3–4 entries use -9000 for the
                                    ' opposite turn.
                                    Dim roundCmmd As New RotateCommand
                                    roundCmmd.Angle = 90 * 100
                                    roundCmmd.Run(RI2)
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 53 + Plus1, Top1 + Plus2, RI2.ImageWidth, RI2.ImageHeight)
                                End If
                                If (sNo = 16 And i3 = 4) Or (sNo = 26 And i3 = 6) Then
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 15 + Plus1, Top1 + 48 + Plus2, RI2.ImageWidth, RI2.ImageHeight)
                                End If
                                If (sNo = 16 And i3 = 6) Or (sNo = 26 And i3 = 4) Then
                                    Dim FlipCmmd As New FlipCommand
                                    FlipCmmd.Horizontal = True
                                    FlipCmmd.Run(RI2)
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 90 + Plus1, Top1 + 48 + Plus2, RI2.ImageWidth, RI2.ImageHeight)
                                End If

                                If (sNo = 17 And i3 = 2) Or (sNo = 27 And i3 = 2) Then
                                    Dim roundCmmd As New RotateCommand
                                    roundCmmd.Angle = 90 * 100
                                    roundCmmd.Run(RI2)
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 43 + Plus1, Top1 + Plus2 - 5, RI2.ImageWidth, RI2.ImageHeight)
                                End If
                                If (sNo = 17 And i3 = 4) Or (sNo = 27 And i3 = 6) Then
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 10 + Plus1, Top1 + 38 + Plus2, RI2.ImageWidth, RI2.ImageHeight)
                                End If
                                If (sNo = 17 And i3 = 6) Or (sNo = 27 And i3 = 4) Then
                                    Dim FlipCmmd As New FlipCommand
                                    FlipCmmd.Horizontal = True
                                    FlipCmmd.Run(RI2)
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 75 + Plus1, Top1 + 43 + Plus2, RI2.ImageWidth, RI2.ImageHeight)
                                End If

                                If (sNo = 18 And i3 = 2) Or (sNo = 28 And i3 = 2) Then
                                    Dim roundCmmd As New RotateCommand
                                    roundCmmd.Angle = 90 * 100
                                    roundCmmd.Run(RI2)
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 40 + Plus1, Top1 + Plus2 - 5, RI2.ImageWidth, RI2.ImageHeight)
                                End If
                                If (sNo = 18 And i3 = 4) Or (sNo = 28 And i3 = 6) Then
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 10 + Plus1, Top1 + 38 + Plus2, RI2.ImageWidth, RI2.ImageHeight)
                                End If
                                If (sNo = 18 And i3 = 6) Or (sNo = 28 And i3 = 4) Then
                                    Dim FlipCmmd As New FlipCommand
                                    FlipCmmd.Horizontal = True
                                    FlipCmmd.Run(RI2)
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 70 + Plus1, Top1 + 38 + Plus2, RI2.ImageWidth, RI2.ImageHeight)
                                End If

                                If (sNo = 36 And i3 = 2) Or (sNo = 46 And i3 = 2) Then
                                    Dim roundCmmd As New RotateCommand
                                    roundCmmd.Angle = -90 * 100
                                    roundCmmd.Run(RI2)
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 50 + Plus1, Top1 + Plus2 + 70, RI2.ImageWidth, RI2.ImageHeight)
                                End If
                                If (sNo = 36 And i3 = 5) Or (sNo = 46 And i3 = 5) Then
                                    Dim roundCmmd As New RotateCommand
                                    roundCmmd.Angle = 90 * 100
                                    roundCmmd.Run(RI2)
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 50 + Plus1, Top1 + Plus2, RI2.ImageWidth, RI2.ImageHeight)
                                End If

                                If (sNo = 37 And i3 = 2) Or (sNo = 47 And i3 = 2) Then
                                    Dim roundCmmd As New RotateCommand
                                    roundCmmd.Angle = -90 * 100
                                    roundCmmd.Run(RI2)
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 45 + Plus1, Top1 + Plus2 + 70, RI2.ImageWidth, RI2.ImageHeight)
                                End If
                                If (sNo = 37 And i3 = 5) Or (sNo = 47 And i3 = 5) Then
                                    Dim roundCmmd As New RotateCommand
                                    roundCmmd.Angle = 90 * 100
                                    roundCmmd.Run(RI2)
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 45 + Plus1, Top1 + Plus2, RI2.ImageWidth, RI2.ImageHeight)
                                End If

                                If (sNo = 38 And i3 = 2) Or (sNo = 48 And i3 = 2) Then
                                    Dim roundCmmd As New RotateCommand
                                    roundCmmd.Angle = -90 * 100
                                    roundCmmd.Run(RI2)
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 45 + Plus1, Top1 + Plus2 + 70, RI2.ImageWidth, RI2.ImageHeight)
                                End If
                                If (sNo = 38 And i3 = 5) Or (sNo = 48 And i3 = 5) Then
                                    Dim roundCmmd As New RotateCommand
                                    roundCmmd.Angle = 90 * 100
                                    roundCmmd.Run(RI2)
                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + 45 + Plus1, Top1 + Plus2, RI2.ImageWidth, RI2.ImageHeight)
                                End If

                                RI2.MakeRegionEmpty()
                                RI2.AddColorToRegion(regionColor, RasterRegionCombineMode.SetNot)
                                BaseCombine.Run(RI2)
                                RI2.Dispose()
                            End If
                        End If
                    Next
                End If
            Next
        Next

    End Sub


    ''' <summary>
    ''' Draws the Doyo value for slots with Mode 0 and Shikon below 9 when Doyo is above 0 or
    ''' Doyo0Mode is set. It uses a D1–D3 bitmap (DoyoImageMode), a Roman-numeral string
    ''' (DoyoRomaMode) or the plain number, centred on the slot.
    ''' </summary>
    Public Sub SetDoyoNumber()
        Using Img As New RasterImageGdiPlusGraphicsContainer(RIShiretsu)
            Using F As New Font("ＭＳ ゴシック", 24)

                For i1 As Integer = 1 To 4
                    For i2 As Integer = 1 To 8
                        Dim sNo As Integer = i1 * 10 + i2
                        If Mode(sNo) = 0 And Shikon(sNo) < 9 And (Doyo(sNo) > 0 Or Doyo0Mode = True) Then
                            Dim g1 As Graphics = Img.Graphics
                            g1.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                            Dim Top1 As Single
                            ' In quadrants 1–2 the centre line is a quarter of the way into the
                            ' area below the band: 30 + 276 + 127 / 4 = 337.75. In quadrants 3–4
                            ' it is three quarters of the way through the area above the band: 440
                            ' + 118 * 3 / 4 = 528.5.
                            If i1 < 3 Then
                                Top1 = T(sNo) + H12KonHeight + (H12Height - H12KonHeight) / 4
                            Else
                                Top1 = T(sNo) + (H34Height - H34KonHeight) * 3 / 4
                            End If
                            If DoyoImageMode = True Then
                                Dim RI1 As RasterImage = Nothing
                                Select Case Doyo(sNo)
                                    Case 0
                                    Case 1
                                        RI1 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("D1"), Bitmap), ConvertFromImageOptions.None)
                                    Case 2
                                        RI1 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("D2"), Bitmap), ConvertFromImageOptions.None)
                                    Case 3
                                        RI1 = RasterImageConverter.ConvertFromImage(CType(My.Resources.ResourceManager.GetObject("D3"), Bitmap), ConvertFromImageOptions.None)
                                End Select
                                If RI1 IsNot Nothing Then
                                    ' Orients the one shared bitmap per quadrant. Quadrant 1 is
                                    ' flipped top-to-bottom, quadrant 2 both ways, quadrant 3
                                    ' left-to-right, and quadrant 4 is left as loaded.
                                    If i1 = 1 Then
                                        Dim FlipCmmd As New FlipCommand
                                        FlipCmmd.Horizontal = False
                                        FlipCmmd.Run(RI1)
                                    ElseIf i1 = 2 Then
                                        Dim FlipCmmd As New FlipCommand
                                        FlipCmmd.Horizontal = True
                                        FlipCmmd.Run(RI1)
                                        FlipCmmd.Horizontal = False
                                        FlipCmmd.Run(RI1)
                                    ElseIf i1 = 3 Then
                                        Dim FlipCmmd As New FlipCommand
                                        FlipCmmd.Horizontal = True
                                        FlipCmmd.Run(RI1)
                                    ElseIf i1 = 4 Then

                                    End If


                                    BaseCombine.DestinationRectangle = New LeadRect(L(sNo) + W(sNo) / 2 - RI1.Width / 2, Top1 - RI1.Height / 2, RI1.ImageWidth, RI1.ImageHeight)
                                    RI1.MakeRegionEmpty()
                                    RI1.AddColorToRegion(regionColor, RasterRegionCombineMode.SetNot)
                                    BaseCombine.Run(RI1)
                                    RI1.Dispose()
                                End If
                            ElseIf DoyoRomaMode = True Then
                                Dim RomaStr As String = ""
                                Select Case Doyo(sNo)
                                    Case 0
                                        RomaStr = "0"
                                    Case 1
                                        RomaStr = "Ⅰ"
                                    Case 2
                                        RomaStr = "Ⅱ"
                                    Case 3
                                        RomaStr = "Ⅲ"
                                End Select
                                Dim Sz1 As SizeF = g1.MeasureString(RomaStr, F)
                                g1.DrawString(RomaStr, F, Brushes.Black, L(sNo) + W(sNo) / 2 - Sz1.Width / 2, Top1 - Sz1.Height / 2)
                            Else
                                Dim Sz1 As SizeF = g1.MeasureString(Doyo(sNo), F)
                                g1.DrawString(Doyo(sNo), F, Brushes.Black, L(sNo) + W(sNo) / 2 - Sz1.Width / 2, Top1 - Sz1.Height / 2)
                            End If
                        End If
                    Next
                Next

            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the canvas region with the slot's stored rectangle.
    ''' </summary>
    Public Sub SetRegion(ByVal sNo As Integer)
        RIShiretsu.AddRectangleToRegion(Nothing, New LeadRect(L(sNo), T(sNo), W(sNo), H(sNo)), RasterRegionCombineMode.Set)
    End Sub

    ''' <summary>
    ''' Draws one slot's Byomei text: up to five lines centred on the slot. Lines stack downward
    ''' from the top in quadrants 1–2 and upward from the bottom in 3–4. A missing list returns at
    ''' once, which also skips the region clear at the end.
    ''' </summary>
    Public Sub SetByomei(ByVal sNo As Integer)
        Dim Quadrant As Integer = sNo \ 10
        Using Img As New RasterImageGdiPlusGraphicsContainer(RIShiretsu)
            If Byomei(sNo) Is Nothing Then Return
            Dim g1 As Graphics = Img.Graphics
            g1.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Dim Top As Single
            Dim DFont As Font
            Dim XCnt = 0
            If Quadrant < 3 Then
                Top = T(sNo)
            Else
                Top = T(sNo) + H34Height
            End If
            For Each Str1 As String In Byomei(sNo)
                Dim FontSize As Integer = 24
                Dim Sz As SizeF
                ' Starts at 24 points and drops one point at a time until the measured width is
                ' below the slot width, so long text shrinks to fit instead of wrapping.
                Do
                    DFont = New Font("ＭＳ Ｐゴシック", FontSize)
                    Sz = g1.MeasureString(Str1, DFont)
                    If Sz.Width >= W(sNo) Then
                        DFont.Dispose()
                        FontSize -= 1
                        Continue Do
                    End If
                    Exit Do
                Loop

                ' In quadrants 3–4, Top starts at the slot bottom (T + 367) and is moved up before
                ' each line, so the first string ends up lowest.
                If Quadrant < 3 Then
                    g1.DrawString(Str1, DFont, Brushes.Black, L(sNo) + W(sNo) / 2 - Sz.Width / 2, Top)
                    Top += Sz.Height
                Else
                    Top -= Sz.Height
                    g1.DrawString(Str1, DFont, Brushes.Black, L(sNo) + W(sNo) / 2 - Sz.Width / 2, Top)
                End If
                DFont.Dispose()

                ' XCnt counts lines already drawn; the check follows the draw, so the loop stops
                ' after the fifth line.
                If XCnt = 4 Then
                    Exit For
                End If
                XCnt += 1
            Next

        End Using
        RIShiretsu.MakeRegionEmpty()
    End Sub

    ''' <summary>
    ''' Same text layout as SetByomei(sNo), applied to all 32 slots in one graphics container. This
    ''' form does not clear the canvas region afterwards.
    ''' </summary>
    Public Sub SetByomei()
        Using Img As New RasterImageGdiPlusGraphicsContainer(RIShiretsu)
            For i1 As Integer = 1 To 4
                For i2 As Integer = 1 To 8
                    Dim sNo As Integer = i1 * 10 + i2
                    If Byomei(sNo) IsNot Nothing Then
                        Dim g1 As Graphics = Img.Graphics
                        g1.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                        Dim Top As Single
                        Dim DFont As Font
                        Dim XCnt = 0
                        If i1 < 3 Then
                            Top = T(sNo)
                        Else
                            Top = T(sNo) + H34Height
                        End If
                        For Each Str1 As String In Byomei(sNo)
                            Dim FontSize As Integer = 24
                            Dim Sz As SizeF
                            Do
                                DFont = New Font("ＭＳ Ｐゴシック", FontSize)
                                Sz = g1.MeasureString(Str1, DFont)
                                If Sz.Width >= W(sNo) Then
                                    DFont.Dispose()
                                    FontSize -= 1
                                    Continue Do
                                End If
                                Exit Do
                            Loop

                            If i1 < 3 Then
                                g1.DrawString(Str1, DFont, Brushes.Black, L(sNo) + W(sNo) / 2 - Sz.Width / 2, Top)
                                Top += Sz.Height
                            Else
                                Top -= Sz.Height
                                g1.DrawString(Str1, DFont, Brushes.Black, L(sNo) + W(sNo) / 2 - Sz.Width / 2, Top)
                            End If
                            DFont.Dispose()

                            If XCnt = 4 Then
                                Exit For
                            End If
                            XCnt += 1
                        Next
                    End If
                Next
            Next

        End Using
    End Sub


    ''' <summary>
    ''' Lays out all 32 slots. T comes from BaseT, H from the quadrant row, and W from BaseW using
    ''' the code (+40 when Koku is 2, or 91–94 for Mode 2). L chains from the previous position:
    ''' leftward in quadrants 1 and 4, rightward in 2 and 3.
    ''' </summary>
    Private Sub Calc()
        For i1 As Integer = 1 To 4
            For i2 As Integer = 1 To 8
                Dim sNo As Integer = i1 * 10 + i2
                Dim k3 As Integer = sNo
                If Koku(sNo) = 2 Then
                    k3 += 40
                End If
                T(sNo) = BaseT(i1)
                If i1 < 3 Then
                    H(sNo) = H12Height
                Else
                    H(sNo) = H34Height
                End If
                ' Example for quadrant 1: position 1 gives L = 1040 - 135 = 905, and position 2
                ' gives L = 905 - 106 = 799. In quadrant 2, position 2 starts where position 1
                ' ends, at 1060 + 135 = 1195.
                If Mode(sNo) <> 2 Then
                    W(sNo) = BaseW(k3)
                    If i2 > 1 Then
                        If i1 = 1 Or i1 = 4 Then
                            L(sNo) = L(sNo - 1) - W(sNo)
                        Else
                            L(sNo) = L(sNo - 1) + W(sNo - 1)
                        End If
                    Else
                        If i1 = 1 Or i1 = 4 Then
                            L(sNo) = BaseL(i1) - W(sNo)
                        Else
                            L(sNo) = BaseL(i1)
                        End If
                    End If
                Else
                    ' Mode 2 always chains from the previous position's stored L and W, even at
                    ' position 1.
                    Select Case i1
                        Case 1
                            L(sNo) = L(sNo - 1) - BaseW(91)
                            W(sNo) = BaseW(91)
                        Case 2
                            L(sNo) = L(sNo - 1) + W(sNo - 1)
                            W(sNo) = BaseW(92)
                        Case 3
                            L(sNo) = L(sNo - 1) + W(sNo - 1)
                            W(sNo) = BaseW(93)
                        Case 4
                            L(sNo) = L(sNo - 1) - BaseW(94)
                            W(sNo) = BaseW(94)
                    End Select
                End If

                ' Disposed here because MakeShikon reuses an existing TempRI at its old size, and
                ' W may just have changed.
                If TempRI(sNo) IsNot Nothing Then
                    TempRI(sNo).Dispose()
                    TempRI(sNo) = Nothing
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Maps a site to the third of the curve it covers: unchanged in quadrants 1 and 4 and reversed
    ''' (1↔3) in 2 and 3. This matches ReverseSPosNo for the straight-line case.
    ''' </summary>
    Private Function GetReversePenNo(ByVal i As Integer, ByVal i3 As Integer) As Integer
        If i = 1 Or i = 4 Then
            Return i3
        Else
            If i3 = 1 Then
                Return 3
            ElseIf i3 = 2 Then
                Return 2
            Else
                Return 1
            End If
        End If
    End Function



    ''' <summary>
    ''' Builds a slot-local polyline for the pocket values in pkt. PocketMode 3 gives 31 points over
    ''' three thirds of the slot; other modes give 11 points using site 1 only. Each segment starts
    ''' halfway between a value and its left neighbour, bends to the value near the segment centre,
    ''' and ends halfway to its right neighbour. Y is measured up from the band's lower edge in
    ''' quadrants 1–2 and down from its top in 3–4.
    ''' </summary>
    Private Function GetPocketArray(ByVal pkt As Array, ByVal sNo As Integer) As List(Of Point)
        Dim ret As New List(Of Point)
        Dim k1 As Integer = CInt(sNo.ToString.Substring(0, 1))
        Dim k2 As Integer = CInt(sNo.ToString.Substring(1, 1))
        ' Pixels per pocket unit: 80% of the band height split into 10 units, so 22.08 for the
        ' upper band (276) and 19.92 for the lower band (249).
        Dim KPHeight12 As Single = H12KonHeight * 0.8 / 10
        Dim KPHeight34 As Single = H34KonHeight * 0.8 / 10
        Dim KPWidth As Single
        ' Start x of each site's third (0, W/3, 2W/3, W); non-3 modes use only zure(0).
        Dim zure(4) As Integer
        zure(0) = 0
        zure(1) = W(sNo) * 2 / 6
        zure(2) = W(sNo) * 4 / 6
        zure(3) = W(sNo)

        Dim PointMode As Integer = 6
        Dim Pwc As Single
        Dim KPoint2(PointMode) As Integer
        Dim KPoint3(PointMode) As Integer
        Dim KPHeight As Integer = 32

        Dim KonHeight(4) As Integer

        Dim str As Integer = 0
        ' Weights for the approach and departure halves. KPoint2 halves from 32 to 1 and KPoint3
        ' doubles from 1 to 32. Divided by KPHeight (32), the weight on the half-difference Pwc
        ' goes from 1 at a segment edge to 1/32 near its centre.
        KPoint2(0) = 32
        KPoint2(1) = 16
        KPoint2(2) = 8
        KPoint2(3) = 4
        KPoint2(4) = 2
        KPoint2(5) = 1

        KPoint3(0) = 1
        KPoint3(1) = 2
        KPoint3(2) = 4
        KPoint3(3) = 8
        KPoint3(4) = 16
        KPoint3(5) = 32

        ' KonHeight holds the values in screen order: the left neighbour's nearest site, the
        ' slot's three sites, then the right neighbour's nearest site. Quadrants 1 and 4 read
        ' sites 1–3 right to left and take the neighbours from sNo + 1 and sNo - 1. At positions 1
        ' and 8 the slot's own edge value is repeated.
        If PocketMode = 3 Then
            KPWidth = W(sNo) / 32
            If k1 = 1 Or k1 = 4 Then
                If k2 = 8 Then
                    KonHeight(0) = pkt(sNo, 1)
                Else
                    KonHeight(0) = pkt(sNo + 1, 3)
                End If
                KonHeight(1) = pkt(sNo, 1)
                KonHeight(2) = pkt(sNo, 2)
                KonHeight(3) = pkt(sNo, 3)
                If k2 = 1 Then
                    KonHeight(4) = pkt(sNo, 3)
                Else
                    KonHeight(4) = pkt(sNo - 1, 1)
                End If
            Else

                If k2 = 1 Then
                    KonHeight(0) = pkt(sNo, 3)
                Else
                    KonHeight(0) = pkt(sNo - 1, 1)
                End If
                KonHeight(1) = pkt(sNo, 3)
                KonHeight(2) = pkt(sNo, 2)
                KonHeight(3) = pkt(sNo, 1)
                If k2 = 8 Then
                    KonHeight(4) = pkt(sNo, 1)
                Else
                    KonHeight(4) = pkt(sNo + 1, 3)
                End If
            End If

            If k1 = 1 Or k1 = 2 Then

                For I As Integer = 1 To 3
                    Pwc = (KonHeight(I) - KonHeight(I - 1)) / 2
                    For I2 As Integer = str To PointMode - 1
                        Dim X As Single
                        If I2 <> PointMode - 1 Then
                            X = zure(I - 1) + KPWidth * I2
                        Else
                            X = zure(I - 1) + W(sNo) / 6
                        End If
                        Dim Y As Single = H12KonHeight - (KonHeight(I) * KPHeight12 - KPHeight12 * Pwc / KPHeight * KPoint2(I2))
                        ret.Add(New Point(X, Y))
                    Next
                    ' After the first third, the I2 = 0 point is skipped, because the previous
                    ' third already ends at about that x.
                    If str = 0 Then
                        str = 1
                    End If
                    Pwc = (KonHeight(I) - KonHeight(I + 1)) / 2
                    For I2 As Integer = 1 To PointMode - 1
                        Dim X As Single = zure(I - 1) + KPWidth * (I2 + PointMode)
                        Dim Y As Single = H12KonHeight - (KonHeight(I) * KPHeight12 - KPHeight12 * Pwc / KPHeight * KPoint3(I2))
                        ret.Add(New Point(X, Y))
                    Next
                Next
            Else
                For I As Integer = 1 To 3
                    Pwc = (KonHeight(I) - KonHeight(I - 1)) / 2
                    For I2 As Integer = str To PointMode - 1
                        Dim X As Single
                        If I2 <> PointMode - 1 Then
                            X = zure(I - 1) + KPWidth * I2
                        Else
                            X = zure(I - 1) + W(sNo) / 6
                        End If
                        Dim Y As Single = KonHeight(I) * KPHeight34 - KPHeight34 * Pwc / KPHeight * KPoint2(I2)
                        ret.Add(New Point(X, Y))
                    Next
                    If str = 0 Then
                        str = 1
                    End If
                    Pwc = (KonHeight(I) - KonHeight(I + 1)) / 2
                    For I2 As Integer = 1 To PointMode - 1
                        Dim X As Single = zure(I - 1) + KPWidth * (I2 + PointMode)
                        Dim Y As Single = KonHeight(I) * KPHeight34 - KPHeight34 * Pwc / KPHeight * KPoint3(I2)
                        ret.Add(New Point(X, Y))
                    Next
                Next
            End If
            Return ret
        Else
            ' With one value per slot, 11 points span the full width, using KPWidth = W / 11.
            ' Example in quadrant 1: own value 4 and left neighbour 2 give Pwc 1. The first point
            ' is at y 276 - (88.32 - 22.08) ≈ 210, height 3, the midpoint. The centre point at x
            ' W/2 is at y ≈ 188, close to 4.
            KPWidth = W(sNo) / 11

            If k1 = 1 Or k1 = 4 Then
                If k2 = 8 Then
                    KonHeight(0) = pkt(sNo, 1)
                Else
                    KonHeight(0) = pkt(sNo + 1, 1)
                End If
                KonHeight(1) = pkt(sNo, 1)
                If k2 = 1 Then
                    KonHeight(2) = pkt(sNo, 1)
                Else
                    KonHeight(2) = pkt(sNo - 1, 1)
                End If
            Else
                If k2 = 1 Then
                    KonHeight(0) = pkt(sNo, 1)
                Else
                    KonHeight(0) = pkt(sNo - 1, 1)
                End If
                KonHeight(1) = pkt(sNo, 1)
                If k2 = 8 Then
                    KonHeight(2) = pkt(sNo, 1)
                Else
                    KonHeight(2) = pkt(sNo + 1, 1)
                End If
            End If
            If k1 = 1 Or k1 = 2 Then
                Pwc = (KonHeight(1) - KonHeight(0)) / 2
                For I2 As Integer = str To PointMode - 1
                    Dim X As Single
                    If I2 <> PointMode - 1 Then
                        X = zure(0) + KPWidth * I2
                    Else
                        X = zure(0) + W(sNo) / 2
                    End If
                    Dim Y As Single = H12KonHeight - (KonHeight(1) * KPHeight12 - KPHeight12 * Pwc / KPHeight * KPoint2(I2))
                    ret.Add(New Point(X, Y))
                Next
                If str = 0 Then
                    str = 1
                End If
                Pwc = (KonHeight(1) - KonHeight(2)) / 2
                For I2 As Integer = 1 To PointMode - 1
                    Dim X As Single = zure(0) + KPWidth * (I2 + PointMode)
                    Dim Y As Single = H12KonHeight - (KonHeight(1) * KPHeight12 - KPHeight12 * Pwc / KPHeight * KPoint3(I2))
                    ret.Add(New Point(X, Y))
                Next

            Else
                Pwc = (KonHeight(1) - KonHeight(0)) / 2
                For I2 As Integer = str To PointMode - 1
                    Dim X As Single
                    If I2 <> PointMode - 1 Then
                        X = zure(0) + KPWidth * I2
                    Else
                        X = zure(0) + W(sNo) / 2
                    End If
                    Dim Y As Single = KonHeight(1) * KPHeight34 - KPHeight34 * Pwc / KPHeight * KPoint2(I2)
                    ret.Add(New Point(X, Y))
                Next
                If str = 0 Then
                    str = 1
                End If
                Pwc = (KonHeight(1) - KonHeight(2)) / 2
                For I2 As Integer = 1 To PointMode - 1
                    Dim X As Single = zure(0) + KPWidth * (I2 + PointMode)
                    Dim Y As Single = KonHeight(1) * KPHeight34 - KPHeight34 * Pwc / KPHeight * KPoint3(I2)
                    ret.Add(New Point(X, Y))
                Next

            End If

            Return ret
        End If
    End Function


    ''' <summary>
    ''' Paints the Shiniku band for a slot and pastes it at (Left, Top), or 118 pixels lower in
    ''' quadrants 3–4. Normally it is a solid or partial fill based on ShinikuHeight. In Taisyuku
    ''' mode it is shaped by the Pocket curve, with magenta marking the parts left out.
    ''' </summary>
    Private Sub MakeShiniku(ByVal Left As Integer, ByVal Top As Integer, ByVal sNo As Integer)
        Dim RI As RasterImage = Nothing
        Dim k1 As Integer = CInt(sNo.ToString.Substring(0, 1))
        Dim k2 As Integer = CInt(sNo.ToString.Substring(1, 1))
        Dim SinikuH As Integer = 0
        If k1 = 1 Or k1 = 2 Then
            RI = New RasterImage(RasterMemoryFlags.Conventional, W(sNo), H12KonHeight, 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)
            SinikuH = H12KonHeight
        Else
            RI = New RasterImage(RasterMemoryFlags.Conventional, W(sNo), H34KonHeight, 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)
            SinikuH = H34KonHeight
        End If

        If PocketTaisyukuMode = False Then
            ' Partial fill example: band 276 and ShinikuHeight 50 give KonH 138. In quadrants 1–2,
            ' KonT = 276 - 138 = 138, so the lower half takes ShinikuColor; in quadrants 3–4 the
            ' upper part is filled instead.
            If ShinikuHeight(sNo) = 100 Then
                FillCmd.Color = RasterColorConverter.FromColor(ShinikuColor(sNo))
                FillCmd.Run(RI)
            Else
                FillCmd.Color = RasterColorConverter.FromColor(ShinikuDColor)
                FillCmd.Run(RI)
                Dim KonH As Integer = SinikuH * ShinikuHeight(sNo) / 100
                Dim KonT As Integer = 0

                If k1 = 1 Or k1 = 2 Then
                    KonT = SinikuH - KonH
                Else
                    KonT = 0
                End If

                RI.AddRectangleToRegion(Nothing, New LeadRect(0, KonT, W(sNo), KonH), RasterRegionCombineMode.Set)
                FillCmd.Color = RasterColorConverter.FromColor(ShinikuColor(sNo))
                FillCmd.Run(RI)
                RI.MakeRegionEmpty()
            End If
        Else
            ' The band starts all magenta. The polygon is the area between the band's outer edge
            ' and the pocket curve (top edge in quadrants 1–2, bottom edge in 3–4), filled with
            ' ShinikuColor. Only that part is pasted, leaving what lies beyond the curve
            ' uncovered.
            FillCmd.Color = regionColor
            FillCmd.Run(RI)
            Dim lst1 As List(Of Point) = GetPocketArray(Pocket, sNo)
            Dim lst_pt As New List(Of LeadPoint)
            If k1 = 1 Or k1 = 2 Then
                lst_pt.Add(New LeadPoint(0, 0))
            End If

            For Each pt1 As Point In lst1
                lst_pt.Add(New LeadPoint(pt1.X, pt1.Y))
            Next
            If k1 = 1 Or k1 = 2 Then
                lst_pt.Add(New LeadPoint(W(sNo), 0))
            Else
                lst_pt.Add(New LeadPoint(W(sNo), H34Height))
                lst_pt.Add(New LeadPoint(0, H34Height))
            End If
            RI.AddPolygonToRegion(Nothing, lst_pt.ToArray, LeadFillMode.Winding, RasterRegionCombineMode.Set)
            FillCmd.Color = RasterColorConverter.FromColor(ShinikuColor(sNo))
            FillCmd.Run(RI)
            RI.MakeRegionEmpty()
        End If

        If k1 = 1 Or k1 = 2 Then
            BaseCombine.DestinationRectangle = New LeadRect(Left, Top, RI.ImageWidth, RI.ImageHeight)
        Else
            BaseCombine.DestinationRectangle = New LeadRect(Left, Top + H34Height - H34KonHeight, RI.ImageWidth, RI.ImageHeight)
        End If

        ' The key-colour region keeps magenta out of the paste. In the normal branch nothing is
        ' magenta unless ShinikuColor itself is, so the whole band is copied.
        RI.AddColorToRegion(regionColor, RasterRegionCombineMode.SetNot)
        BaseCombine.Run(RI)
        RI.Dispose()
        RI = Nothing
    End Sub


    ''' <summary>
    ''' Gives the position to visit at step No when walking a quadrant left to right. Quadrants 1
    ''' and 4 run 8→1, while 2 and 3 keep their order. Inputs outside 1–8 in quadrants 1 and 4, or a
    ''' quadrant outside 1–4, return 0.
    ''' </summary>
    Private Function ReverseNo(ByVal Quadrant As Integer, ByVal No As Integer) As Integer
        If Quadrant = 2 Or Quadrant = 3 Then
            Return No
        Else
            Select Case No
                Case 1
                    Return 8
                Case 2
                    Return 7
                Case 3
                    Return 6
                Case 4
                    Return 5
                Case 5
                    Return 4
                Case 6
                    Return 3
                Case 7
                    Return 2
                Case 8
                    Return 1
            End Select
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Swaps quadrants 1↔2 and 3↔4 for Hanten; any other value returns 0.
    ''' </summary>
    Private Function ReverseI(ByVal i As Integer) As Integer
        Select Case i
            Case 1
                Return 2
            Case 2
                Return 1
            Case 3
                Return 4
            Case 4
                Return 3
        End Select
        Return 0
    End Function
End Class
