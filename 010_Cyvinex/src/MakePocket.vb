' Draws a 32-tooth chart into a LEADTOOLS raster image and saves it as a JPEG. A caller sets BS,
' PJ (and PJ2 when comparing), TW, TH and Mode, then calls MakePocketImage or
' MakePocketWithDoyoImage, then Save. Both drawing methods fit the cell size to TW x TH, store it
' in Bw and Bh, place the four quadrant origins in BX and BY, and replace RI with a new image.
' Each tooth is drawn as one cell, four triangles or six cells. ReverseNo, GetPosition,
' GetHPosition and GetVPosition mirror positions so that quadrant 1 is upper-left, 2 upper-right,
' 3 lower-right and 4 lower-left. CheckColor compares PJ with PJ2 for comparison fills, and
' Dispose releases the image and the codec created in the constructor.
Imports Leadtools
Imports Leadtools.Codecs
Imports Leadtools.Drawing
Imports Leadtools.ImageProcessing
Imports System.Drawing.Text


''' <summary>
''' Inputs are public properties, while Bw, Bh, BX, BY and RI are overwritten by each drawing call,
''' so one instance holds one chart at a time.
''' </summary>
Public Class MakePocket
    Implements System.IDisposable

    ''' <summary>
    ''' Supplies the three flag colours as HTML colour strings, plus the PocketHikakuModePyFlg,
    ''' PocketDoyo0Mode and PocketDoyoRomaMode switches. It must be set before either drawing method
    ''' runs.
    ''' </summary>
    Public Property BS As BaseSettingInfo

    Public Property gr As GlobalRegistry

    ''' <summary>
    ''' Data for the chart being drawn, indexed by tooth number No = quadrant * 10 + position (11 to
    ''' 48), with a site index of 1 to 6 on the two-dimensional arrays. Its PMode picks the cell
    ''' layout and the width formula.
    ''' </summary>
    Public Property PJ As PocketItem

    ''' <summary>
    ''' Data compared against PJ by CheckColor and by the Doyo comparison. VB's And evaluates both
    ''' operands, so CheckColor reads PJ2 even when PocketHikakuKbn is 0, and PJ2 must be set
    ''' whenever HikakuMode is on.
    ''' </summary>
    Public Property PJ2 As PocketItem

    ''' <summary>
    ''' Target width in pixels, which becomes the image width and drives the choice of Bw.
    ''' </summary>
    Public Property TW As Integer

    ''' <summary>
    ''' Target height. MakePocketImage needs TH &gt; 5.5 * Bh and MakePocketWithDoyoImage needs TH
    ''' &gt; 7.5 * Bh.
    ''' </summary>
    Public Property TH As Integer

    ''' <summary>
    ''' Image from the most recent drawing call. Save and Dispose act on whichever image is current.
    ''' </summary>
    Public RI As RasterImage
    ''' <summary>
    ''' Created once in the constructor after the licence is set, and used only by Save.
    ''' </summary>
    Dim codec As RasterCodecs

    ''' <summary>
    ''' Default target path for Save when no name is passed.
    ''' </summary>
    Public Property filename As String

    ''' <summary>
    ''' Cell width and height in pixels, written by the drawing methods as outputs. A tooth box is 3
    ''' * Bw wide and 2 * Bh tall.
    ''' </summary>
    Public Property Bw As Integer
    Public Property Bh As Integer


    ''' <summary>
    ''' Fill for every part of a tooth whose Kensashi value is 3. Such teeth also get no numbers and
    ''' a gray label.
    ''' </summary>
    Public Property KesonBrush As New System.Drawing.SolidBrush(Color.Gray)
    ''' <summary>
    ''' Comparison fills. RColor marks a value that rose against PJ2 or a flag that appeared, and
    ''' BColor marks one that fell or a flag that went away.
    ''' </summary>
    Public Property BColor As New System.Drawing.SolidBrush(ColorTranslator.FromHtml("#87DEDE"))
    Public Property RColor As New System.Drawing.SolidBrush(ColorTranslator.FromHtml("#FF6666"))
    Public Property BlackColor As System.Drawing.SolidBrush = Brushes.Black
    ''' <summary>
    ''' Text colour, used only in HikakuMode, for a number whose site has Syuketsu or Haino set.
    ''' </summary>
    Public Property RedColor As System.Drawing.SolidBrush = Brushes.Red

    ''' <summary>
    ''' When True, a value of "0" is drawn. When False, a cell whose string is exactly "0" stays
    ''' blank. Drawing in Furcation mode sets it to False, and nothing in this class sets it back.
    ''' </summary>
    Public Property ZeroPrintFlg As Boolean = True
    ''' <summary>
    ''' Minimum change between PJ.Pocket and PJ2.Pocket that CheckColor colours. A value of 0 or
    ''' less turns the depth comparison off.
    ''' </summary>
    Public Property PocketHikakuKbn As Integer = 0
    ''' <summary>
    ''' Turns on CheckColor's comparison of the Syuketsu and Haino flags between PJ and PJ2.
    ''' </summary>
    Public Property PocketHikakuSFlg As Boolean = False
    ''' <summary>
    ''' Top-left origin of each quadrant, indexed 1 to 4, with index 0 unused. Quadrants 1 and 4
    ''' start at the left margin, 2 and 3 one cell past the left half, and 1 and 2 are on the upper
    ''' row.
    ''' </summary>
    Dim BX(4) As Integer
    Dim BY(4) As Integer


    ''' <summary>
    ''' Read only by MakePocketWithDoyoImage. There it switches fills to CheckColor and the Doyo
    ''' difference, and it draws flagged numbers in RedColor.
    ''' </summary>
    Public Property HikakuMode As Boolean = False

    ''' <summary>
    ''' Chooses which PJ array supplies the numbers and, together with PJ.PMode, which tooth layout
    ''' is drawn.
    ''' </summary>
    Public Mode As ModeEnum


    ''' <summary>
    ''' The drawing methods map Pocket, Taisyuku, Fuchaku, Furcation and Doyo to a layout. Al, SC,
    ''' MainX and Bunkatsu leave PosMode at 0, which the drawing loops treat like the six-cell
    ''' layout.
    ''' </summary>
    Public Enum ModeEnum
        Pocket
        Taisyuku
        Fuchaku
        Furcation
        Doyo
        Al
        SC
        MainX
        Bunkatsu
    End Enum

    Dim _SyosaiText As String
    ''' <summary>
    ''' A non-empty value makes MakePocketWithDoyoImage add 30 pixels below TH and write the text
    ''' there. MakePocketImage ignores it.
    ''' </summary>
    Public Property SyosaiText As String
        Get
            Return _SyosaiText
        End Get
        Set(value As String)
            _SyosaiText = value
        End Set
    End Property
    ''' <summary>
    ''' Takes the install directory from the InstallDir value of the program's HKEY_LOCAL_MACHINE
    ''' key, or else the running assembly's directory. It then registers lead.lic from that
    ''' directory with LEADTOOLS and creates the codec object.
    ''' </summary>
    Sub New()
        Dim path As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

        Using regkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Cyvinex\DE")
            If regkey IsNot Nothing Then
                path = regkey.GetValue("InstallDir", "")
                regkey.Close()
            End If
        End Using
        ' Covers both a missing key and a key without InstallDir, because GetValue then returns
        ' its empty default.
        If path = "" Then
            path = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        End If
        Const strLicensePassword As String = "YOUR_LEADTOOLS_LICENSE_KEY"

        ' The licence is set before the codec is constructed on the next line, so every later
        ' LEADTOOLS call in this class comes after licensing.
        RasterSupport.SetLicense(
            System.IO.Path.Combine(path, "lead.lic"),
            strLicensePassword)

        codec = New RasterCodecs
    End Sub

    ''' <summary>
    ''' Draws the chart without Doyo rows. It sizes the cells, creates a white TW x TH 24-bit image
    ''' in RI, draws the two guide lines, and then draws each of the 32 teeth's cells, values and
    ''' label. Modes Pocket and Al colour cells from Syuketsu and Haino, and the other modes use the
    ''' alternating background. It always returns True, and drawing exceptions propagate to the
    ''' caller.
    ''' </summary>
    Public Function MakePocketImage() As Boolean

        Dim No As Integer

        ' Picks the widest even cell width, from 60 down to 20, whose chart fits inside TW. The
        ' chart is 49 cells wide: two halves of 8 teeth x 3 cells, plus a one-cell gap. From that
        ' are taken the pixels saved where tooth borders overlap: 7 in general, and 16 for the Mode6
        ' layout. Example: TW = 1200, not Mode6: 26 needs 1267 and is too wide, 24 needs 1169, so Bw =
        ' 24. If even 20 does not fit, Bw keeps whatever value it already had.
        For w As Integer = 60 To 20 Step -2
            If PJ.PMode = PocketModeEnum.Mode6 Then
                If TW > w * 49 - 16 Then
                    Bw = w
                    Exit For
                End If
            Else
                If TW > w * 49 - 7 Then
                    Bw = w
                    Exit For
                End If
            End If
        Next

        ' Picks the largest even cell height from 100 down to 36 whose 5.5-row chart fits TH: rows
        ' start at 0 and 3.5 * Bh and are each 2 * Bh tall. Example: TH = 400 rejects 74 (407) and
        ' takes 72 (396). If 36 does not fit either, Bh keeps its previous value.
        For h As Integer = 100 To 36 Step -2
            If TH > h * 5.5 Then
                Bh = h
                Exit For
            End If
        Next

        Dim tmpX As Integer = 0
        If PJ.PMode = PocketModeEnum.Mode6 Then
            ' Centres the chart horizontally. Example: TW = 1200, Bw = 24, not Mode6 gives (1200 -
            ' 1169) / 2 = 15.5. The Integer assignment rounds halves to even, so this becomes 16.
            tmpX = (TW - (Bw * 49 - 16)) / 2
        Else
            tmpX = (TW - (Bw * 49 - 7)) / 2
        End If

        ' Quadrants 1 and 4 start at the margin, while 2 and 3 start 25 cells later. This leaves
        ' one empty cell column after the 24 cells of the left half.
        BX(1) = tmpX
        BX(2) = Bw * 25 + tmpX
        BX(3) = Bw * 25 + tmpX
        BX(4) = tmpX

        BY(1) = 0
        BY(2) = 0
        ' The lower row starts 3.5 rows down, which leaves 1.5 rows between the 2-row-tall upper
        ' teeth and the lower teeth for the labels and the horizontal line. Bh is even, so 3.5 *
        ' Bh is a whole number.
        BY(3) = Bh * 3.5
        BY(4) = Bh * 3.5

        ' A new image replaces RI on each call: 24-bit BGR with a top-left origin, filled white so
        ' that undrawn areas show as white background.
        RI = New RasterImage(RasterMemoryFlags.Conventional, TW, TH, 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)
        Dim RFillCommand As New Leadtools.ImageProcessing.FillCommand
        RFillCommand.Color = Leadtools.Drawing.RasterColorConverter.FromColor(System.Drawing.Color.White)
        RFillCommand.Run(RI)

        'グラフィックコンテナの作成
        Using container As New RasterImageGdiPlusGraphicsContainer(RI)
            'グラフィックコンテナの描画にSystem.Drawingを使用するための設定
            Dim graphics As System.Drawing.Graphics = container.Graphics

            Dim myPen As New System.Drawing.Pen(Brushes.Black, 1)
            ' Three fills, for Syuketsu only, Haino only and both, parsed from the colour strings
            ' in BS.ColorInfo.
            Dim _SyuketsuColor As New System.Drawing.SolidBrush(ColorTranslator.FromHtml(BS.ColorInfo.PocketSyuketsu))
            Dim _HainoColor As New System.Drawing.SolidBrush(ColorTranslator.FromHtml(BS.ColorInfo.PocketHaino))
            Dim _SyuketsuHainoColor As New System.Drawing.SolidBrush(ColorTranslator.FromHtml(BS.ColorInfo.PocketSyuketsuHaino))

            Dim _BlackColor As System.Drawing.SolidBrush = Brushes.Black
            Dim _GrayColor As System.Drawing.SolidBrush = Brushes.Gray
            Dim _Color As System.Drawing.SolidBrush
            Dim _BackColor(48) As System.Drawing.SolidBrush
            Dim tmpString As String = ""
            ' Odd tooth numbers get a tinted fill and even ones white, so neighbouring teeth
            ' alternate (11 tinted, 12 white). Index 0 is never read, because No is at least 11.
            For i As Integer = 1 To 48
                If i Mod 2 = 0 Then
                    _BackColor(i) = Brushes.White
                Else
                    _BackColor(i) = New System.Drawing.SolidBrush(ColorTranslator.FromHtml("#E7F6FD"))
                End If
            Next


            Dim P_1 As New System.Drawing.Point
            Dim P_2 As New System.Drawing.Point
            Dim _Rect As System.Drawing.Rectangle
            '歯記号書く
            P_1 = New System.Drawing.Point(0, 0)
            P_2 = New System.Drawing.Point(0, 0)
            graphics.DrawLine(myPen, P_1, P_2)

            P_1.X = BX(1)
            ' The horizontal line sits 2.75 * Bh down, midway through the 1.5-row gap that begins
            ' at 2 * Bh. It ends at the right edge of the right half, where 7 and 15 are the
            ' pixels lost to overlapping borders in the one-cell or four-triangle layouts and in
            ' the six-cell layout.
            P_1.Y = BY(1) + Bh * 2.75
            If PJ.PMode = PocketModeEnum.Mode1 Or PJ.PMode = PocketModeEnum.Mode4 Then
                P_2.X = BX(2) + Bw * 24 - 7
            Else
                P_2.X = BX(2) + Bw * 24 - 15
            End If
            P_2.Y = BY(1) + Bh * 2.75
            graphics.DrawLine(myPen, P_1, P_2)

            ' The vertical divider is placed in the empty column between the halves. Example: Bw =
            ' 24 and tmpX = 16 give BX(2) = 616, so the line is at x = 601 for PMode Mode1 or
            ' Mode4 and at x = 595 otherwise.
            If PJ.PMode = PocketModeEnum.Mode1 Or PJ.PMode = PocketModeEnum.Mode4 Then
                P_1.X = BX(2) - Bw / 2 - 3
                P_2.X = BX(2) - Bw / 2 - 3
            Else
                P_1.X = BX(2) - Bw + 3
                P_2.X = BX(2) - Bw + 3
            End If

            P_1.Y = BY(1)
            ' The divider spans from the top of the upper row to the bottom of the lower row, 5.5
            ' rows in all.
            P_2.Y = BY(3) + Bh * 2

            graphics.DrawLine(myPen, P_1, P_2)

            ' PosMode picks the tooth layout: one 3 x 2 cell (HouseiMode), four triangles
            ' (BoreMode) or six Bw x Bh cells (HibuX2Mode). A Mode not listed here leaves PosMode
            ' at 0 and goes to the six-cell branch below.
            Const HouseiMode As Integer = 1
            Const BoreMode As Integer = 4
            Const HibuX2Mode As Integer = 6
            Dim PosMode As Integer
            If Mode = ModeEnum.Pocket Then
                If PJ.PMode = PocketModeEnum.Mode1 Then
                    PosMode = HouseiMode
                ElseIf PJ.PMode = PocketModeEnum.Mode4 Then
                    PosMode = BoreMode
                Else
                    PosMode = HibuX2Mode
                End If
            Else
                If Mode = ModeEnum.Fuchaku Then
                    PosMode = HouseiMode
                ElseIf Mode = ModeEnum.Furcation Then
                    PosMode = HibuX2Mode
                ElseIf Mode = ModeEnum.Taisyuku Then
                    PosMode = HouseiMode
                ElseIf Mode = ModeEnum.Doyo Then
                    PosMode = HouseiMode
                End If
            End If
            Dim KaniFontSize As Integer
            ' The number font scales with the smaller of Bh/36 and Bw/20, from a base of 20, 12 or
            ' 8 for the three layouts. Example: Bh = 72 and Bw = 24 give 40 in HouseiMode, capped
            ' to 24.
            If PosMode = HouseiMode Then
                KaniFontSize = Bh / 36 * 20
                If KaniFontSize > (Bw / 20 * 20) Then
                    KaniFontSize = Bw / 20 * 20
                End If
            ElseIf PosMode = BoreMode Then
                KaniFontSize = Bh / 36 * 12
                If KaniFontSize > (Bw / 20 * 12) Then
                    KaniFontSize = Bw / 20 * 12
                End If
            Else
                KaniFontSize = Bh / 36 * 8
                If KaniFontSize > (Bw / 20 * 8) Then
                    KaniFontSize = Bw / 20 * 8
                End If
            End If
            Dim KaniFont As New Font("Meiryo", KaniFontSize)
            ' The label font uses base 10 at the same scale. In MakePocketWithDoyoImage it also
            ' writes the Doyo values and SyosaiText.
            Dim WaribikiFontSize As Integer = Bh / 36 * 10
            If WaribikiFontSize > (Bw / 20 * 10) Then
                WaribikiFontSize = Bw / 20 * 10
            End If
            Dim WaribikiFont As New Font("Meiryo", WaribikiFontSize)

            '1-28 代入     
            Dim s As SizeF
            ' No1 is the quadrant and No2 the position within it, giving No = 11 to 18, 21 to 28,
            ' 31 to 38 and 41 to 48, the index into every PJ array.
            For No1 As Integer = 1 To 4
                For No2 As Integer = 1 To 8
                    No = No1 * 10 + No2
                    If PosMode = HouseiMode Then
                        ' A tooth whose Kensashi is 3 is filled with KesonBrush, and the < 3 test
                        ' below skips its text whatever its data holds.
                        If PJ.Kensashi(No) = 3 Then
                            _Color = KesonBrush
                        Else
                            If Mode = ModeEnum.Pocket Then
                                tmpString = PJ.Pocket(1, No)
                            ElseIf Mode = ModeEnum.Al Then
                                tmpString = PJ.AL(1, No)
                            ElseIf Mode = ModeEnum.Taisyuku Then
                                tmpString = PJ.Taisyuku(No)
                            ElseIf Mode = ModeEnum.Fuchaku Then
                                tmpString = PJ.Fuchaku(No)
                            ElseIf Mode = ModeEnum.Doyo Then
                                ' Doyo values of 0 or less become an empty string, so nothing
                                ' shows even when ZeroPrintFlg is True.
                                If PJ.Doyo(No) > 0 Then
                                    tmpString = PJ.Doyo(No)
                                Else
                                    tmpString = ""
                                End If
                            End If

                            If Mode = ModeEnum.Pocket Or Mode = ModeEnum.Al Then
                                ' Having both flags set selects the combined colour. This case is
                                ' tested first so that neither single-flag branch can take it.
                                If PJ.Syuketsu(1, No) = 1 And PJ.Haino(1, No) = 1 Then
                                    _Color = _SyuketsuHainoColor
                                ElseIf PJ.Syuketsu(1, No) = 1 Then
                                    _Color = _SyuketsuColor
                                ElseIf PJ.Haino(1, No) = 1 Then
                                    _Color = _HainoColor
                                Else
                                    _Color = _BackColor(No)
                                End If
                            Else
                                _Color = _BackColor(No)
                            End If
                        End If
                        _Rect.Width = Bw * 3
                        _Rect.Height = Bh * 2
                        ' Each tooth is 3 * Bw wide and is shifted one pixel left per position, so
                        ' adjacent teeth share a border line. Example: Bw = 24 and slot 3 give BX
                        ' + 144 - 2 = BX + 142.
                        _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * Bw * 3 - (ReverseNo(No1, No2) - 1)
                        _Rect.Y = BY(No1)
                        graphics.FillRectangle(_Color, _Rect)
                        graphics.DrawRectangle(myPen, _Rect)
                        ' Text is drawn when zeros are allowed or the value is not "0", and only
                        ' for teeth with Kensashi below 3.
                        If (ZeroPrintFlg Or tmpString <> "0") And PJ.Kensashi(No) < 3 Then
                            s = graphics.MeasureString(tmpString, KaniFont)

                            ' The text is centred at 1.5 * Bw across the box, and its vertical
                            ' centre at Bh is nudged down by a third of the font size.
                            graphics.DrawString(tmpString, KaniFont, _BlackColor, _Rect.X + 1.5 * Bw - s.Width / 2, _Rect.Y + Bh - s.Height / 2 + KaniFontSize / 3)

                        End If
                    ElseIf PosMode = BoreMode Then
                        Dim RibonPosX As Integer = 0
                        Dim RibonPosY As Integer = 0
                        ' Origin of the tooth's 3 * Bw x 2 * Bh box. The four triangles meet at
                        ' its centre (Bw2, BH2).
                        RibonPosX = BX(No1) + (ReverseNo(No1, No2) - 1) * Bw * 3 - (ReverseNo(No1, No2) - 1)
                        RibonPosY = BY(No1)

                        For i As Integer = 1 To 4

                            If PJ.Kensashi(No) = 3 Then
                                _Color = KesonBrush
                            Else
                                If Mode = ModeEnum.Pocket Or Mode = ModeEnum.Al Then
                                    If PJ.Syuketsu(i, No) = 1 And PJ.Haino(i, No) = 1 Then
                                        _Color = _SyuketsuHainoColor
                                    ElseIf PJ.Syuketsu(i, No) = 1 Then
                                        _Color = _SyuketsuColor
                                    ElseIf PJ.Haino(i, No) = 1 Then
                                        _Color = _HainoColor
                                    Else
                                        _Color = _BackColor(No)
                                    End If
                                Else
                                    _Color = _BackColor(No)
                                End If
                            End If

                            ' Bw is always even, so Bw * 1.5 is exact in the Integer.
                            Dim Bw2 As Integer = Bw * 1.5
                            Dim BH2 As Integer = Bh
                            ' GetPosition mirrors the site order by quadrant, so each site keeps
                            ' the same side of the tooth relative to the chart's centre lines.
                            Dim PolyPos As Integer = GetPosition(No1, i)
                            _Rect.Width = Bw
                            _Rect.Height = Bh / 2

                            Dim polygonPts As New List(Of PointF)()
                            ' Each case is a closed triangle, with its first point repeated, whose
                            ' base is one edge of the box: case 1 the left edge, 2 the top, 3 the
                            ' right and 4 the bottom. _Rect only places the number near that
                            ' triangle.
                            Select Case PolyPos
                                Case 1 '右上
                                    polygonPts.Add(New PointF(0, 0))
                                    polygonPts.Add(New PointF(0, BH2 * 2))
                                    polygonPts.Add(New PointF(Bw2, BH2))
                                    polygonPts.Add(New PointF(0, 0))
                                    _Rect.Y = BY(No1) + Bh * 0.5 + Bh * 10 / 36
                                    _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * 3 * Bw - (ReverseNo(No1, No2) - 1) + Bw * 0.25 - (Bw * 3 / 20)
                                Case 2 '左上
                                    polygonPts.Add(New PointF(0, 0))
                                    polygonPts.Add(New PointF(Bw2 * 2, 0))
                                    polygonPts.Add(New PointF(Bw2, BH2))
                                    polygonPts.Add(New PointF(0, 0))
                                    _Rect.Y = BY(No1) + Bh * 4 / 36
                                    _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * 3 * Bw - (ReverseNo(No1, No2) - 1) + Bw
                                Case 3 '左下
                                    polygonPts.Add(New PointF(Bw2, BH2))
                                    polygonPts.Add(New PointF(Bw2 * 2, 0))
                                    polygonPts.Add(New PointF(Bw2 * 2, BH2 * 2))
                                    polygonPts.Add(New PointF(Bw2, BH2))
                                    _Rect.Y = BY(No1) + 0.5 * Bh + Bh * 10 / 36
                                    _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * 3 * Bw - (ReverseNo(No1, No2) - 1) + Bw * 1.75 + (Bw * 3 / 20)
                                Case 4 '右下
                                    polygonPts.Add(New PointF(0, BH2 * 2))
                                    polygonPts.Add(New PointF(Bw2 * 2, BH2 * 2))
                                    polygonPts.Add(New PointF(Bw2, BH2))
                                    polygonPts.Add(New PointF(0, BH2 * 2))
                                    _Rect.Y = BY(No1) + Bh + Bh * 12 / 36
                                    _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * 3 * Bw - (ReverseNo(No1, No2) - 1) + Bw
                            End Select
                            ' The points are built relative to the box and shifted to the tooth
                            ' origin here. PointF is a structure, so each point is copied out,
                            ' changed and written back.
                            For j As Integer = 0 To polygonPts.Count - 1
                                Dim newP As PointF = polygonPts(j)
                                newP.X += RibonPosX
                                newP.Y += RibonPosY
                                polygonPts(j) = newP
                            Next j
                            graphics.FillPolygon(_Color, polygonPts.ToArray())
                            graphics.DrawPolygon(myPen, polygonPts.ToArray())

                            If Mode = ModeEnum.Pocket Then
                                tmpString = PJ.Pocket(i, No)
                            ElseIf Mode = ModeEnum.Al Then
                                tmpString = PJ.AL(i, No)
                            End If
                            If (ZeroPrintFlg Or tmpString <> "0") And PJ.Kensashi(No) < 3 Then
                                s = graphics.MeasureString(tmpString, KaniFont)

                                ' The number is centred over the site's Bw-wide _Rect and raised
                                ' by Bh/8.
                                graphics.DrawString(tmpString, KaniFont, _BlackColor, _Rect.X + (_Rect.Width / 2) - (s.Width / 2), _Rect.Y - Bh / 8)
                            End If


                        Next
                    Else
                        ' A tooth has six sites in two rows of three. GetHPosition gives the
                        ' column (0 to 2) and GetVPosition the row (0 or 1), both mirrored by
                        ' quadrant.
                        For i As Integer = 1 To 6
                            Dim HP As Integer = GetHPosition(No1, i)
                            Dim VP As Integer = GetVPosition(No1, i)

                            If PJ.Kensashi(No) = 3 Then
                                _Color = KesonBrush
                            Else
                                If Mode = ModeEnum.Pocket Or Mode = ModeEnum.Al Then
                                    If PJ.Syuketsu(i, No) = 1 And PJ.Haino(i, No) = 1 Then
                                        _Color = _SyuketsuHainoColor
                                    ElseIf PJ.Syuketsu(i, No) = 1 Then
                                        _Color = _SyuketsuColor
                                    ElseIf PJ.Haino(i, No) = 1 Then
                                        _Color = _HainoColor
                                    Else
                                        _Color = _BackColor(No)
                                    End If
                                Else
                                    _Color = _BackColor(No)
                                End If
                            End If
                            If Mode = ModeEnum.Pocket Then
                                tmpString = PJ.Pocket(i, No)
                            ElseIf Mode = ModeEnum.Al Then
                                tmpString = PJ.AL(i, No)
                            ElseIf Mode = ModeEnum.Furcation Then
                                tmpString = PJ.Furcation(i, No)
                                ' Switching to Furcation values turns ZeroPrintFlg off for the
                                ' rest of this call and for later calls, so zero values stay
                                ' blank.
                                ZeroPrintFlg = False
                            Else
                                tmpString = ""
                            End If
                            _Rect.Width = Bw
                            _Rect.Height = Bh
                            ' This reduces to BX + (r - 1) * (3 * Bw - 2) + HP * (Bw - 1) + 1 with
                            ' r = ReverseNo, so cells overlap by one pixel and teeth advance by 3
                            ' * Bw - 2. Example: Bw = 24, r = 2 and HP = 1 give BX + 94.
                            _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * Bw * 3 + Bw * HP - (HP - 1) - (ReverseNo(No1, No2) - 1) * 3 + (ReverseNo(No1, No2) - 1)
                            ' The second row starts at Bh - 1, so it shares its top border with
                            ' the first row.
                            _Rect.Y = BY(No1) + Bh * VP - VP
                            graphics.FillRectangle(_Color, _Rect)
                            graphics.DrawRectangle(myPen, _Rect)

                            If (ZeroPrintFlg Or tmpString <> "0") And PJ.Kensashi(No) < 3 Then
                                s = graphics.MeasureString(tmpString, KaniFont)

                                graphics.DrawString(tmpString, KaniFont, _BlackColor, _Rect.X + Bw / 2 - s.Width / 2, _Rect.Y + Bh / 2 - s.Height / 2 + KaniFontSize / 3)

                            End If
                        Next

                    End If
                    ' Builds the tooth label. Kensashi 1 and 3 give the full-width position digit,
                    ' 2 gives a full-width letter (positions 6 to 8 get none), and any other value
                    ' gives an empty label.
                    tmpString = ""
                    Select Case PJ.Kensashi(No)
                        Case 1
                            tmpString = ChangeWide(No2)
                        Case 2
                            tmpString = ChangeNyushi(No2)
                        Case 3
                            tmpString = ChangeWide(No2)
                    End Select

                    ' The label is centred under the tooth's 1.5 * Bw midpoint. Upper-row labels
                    ' sit just above the horizontal line at 2.75 * Bh, and lower-row labels just
                    ' below it.
                    Dim s2 As SizeF = graphics.MeasureString(tmpString, WaribikiFont)
                    If PosMode = HouseiMode Or PosMode = BoreMode Then
                        _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * Bw * 3 - ReverseNo(No1, No2) - 1 + 1.5 * Bw - s2.Width / 2
                    Else
                        _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * Bw * 3 - (ReverseNo(No1, No2) - 1) * 2 + 1.5 * Bw - s2.Width / 2
                    End If
                    If No1 < 3 Then
                        _Rect.Y = BY(1) + Bh * 2.75 - s2.Height + WaribikiFontSize / 3
                    Else
                        _Rect.Y = BY(1) + Bh * 2.75
                    End If

                    ' Labels of Kensashi 3 teeth are gray to match their KesonBrush fill.
                    If PJ.Kensashi(No) = 3 Then
                        graphics.DrawString(tmpString, WaribikiFont, _GrayColor, _Rect.X, _Rect.Y)
                    Else
                        graphics.DrawString(tmpString, WaribikiFont, _BlackColor, _Rect.X, _Rect.Y)
                    End If
                Next

            Next


        End Using
        Return True
    End Function

    ''' <summary>
    ''' Returns the comparison fill for site Pos of tooth sNo, or Nothing when neither test marks a
    ''' change, in which case callers use the background. C1 comes from the depth difference and C2
    ''' from the flag comparison. BS.PocketHikakuModePyFlg decides which one wins when both are set.
    ''' </summary>
    Private Function CheckColor(ByVal sNo As Integer, ByVal Pos As Integer) As System.Drawing.SolidBrush
        Dim _Color As System.Drawing.SolidBrush = Nothing
        Dim C1 As System.Drawing.SolidBrush = Nothing
        Dim C2 As System.Drawing.SolidBrush = Nothing
        ' The depth test runs only with a positive threshold, when PJ2 is not OnlyB and its tooth
        ' has Kensashi below 3. Example: PocketHikakuKbn = 2 and PJ2 = 3 give RColor for a current
        ' 5 (5 > 4), BColor for a current 1 (3 - 1 = 2 > 1), and nothing for a current 4.
        If PocketHikakuKbn > 0 And Not PJ2.OnlyB And PJ2.Kensashi(sNo) < 3 Then
            If PJ.Pocket(Pos, sNo) > PJ2.Pocket(Pos, sNo) + PocketHikakuKbn - 1 Then
                C1 = RColor
            ElseIf PJ2.Pocket(Pos, sNo) - PJ.Pocket(Pos, sNo) > PocketHikakuKbn - 1 Then
                C1 = BColor
            End If
        End If
        ' Bleeding/pus test. F is 1 for the current exam and SF for the earlier one when either
        ' bleeding or pus is flagged. In per-site mode (PocketBloodBui) the site's own flags are read; otherwise
        ' site 1 stands for the whole tooth. Red means the flag appeared, blue means it went away.
        If PocketHikakuSFlg And PJ2.Kensashi(sNo) < 3 Then
            Dim F As Integer = 0
            Dim SF As Integer = 0
            If PJ.BMode = PocketBloodModeEnum.PocketBloodBui Then
                If PJ.Syuketsu(Pos, sNo) = 1 Then
                    F = 1
                End If
                If PJ.Haino(Pos, sNo) = 1 Then
                    F = 1
                End If
            Else
                If PJ.Syuketsu(1, sNo) = 1 Then
                    F = 1
                End If
                If PJ.Haino(1, sNo) = 1 Then
                    F = 1
                End If
            End If
            If PJ2.BMode = PocketBloodModeEnum.PocketBloodBui Then
                If PJ2.Syuketsu(Pos, sNo) = 1 Then
                    SF = 1
                End If
                If PJ2.Haino(Pos, sNo) = 1 Then
                    SF = 1
                End If
            Else
                If PJ2.Syuketsu(1, sNo) = 1 Then
                    SF = 1
                End If
                If PJ2.Haino(1, sNo) = 1 Then
                    SF = 1
                End If
            End If
            ' F and SF differ only when the flag state changed between the two exams. Equal states
            ' leave C2 as Nothing.
            If F <> SF Then
                If F = 0 Then
                    C2 = BColor
                Else
                    C2 = RColor
                End If
            End If
        End If
        ' With PocketHikakuModePyFlg set, the depth colour takes priority and the flag colour
        ' fills in only when there is no depth colour. Without the flag, the order is reversed.
        If BS.PocketHikakuModePyFlg Then
            If C1 Is Nothing Then
                If C2 IsNot Nothing Then
                    _Color = C2
                End If
            Else
                _Color = C1
            End If
        Else
            If C2 Is Nothing Then
                If C1 IsNot Nothing Then
                    _Color = C1
                End If
            Else
                _Color = C2
            End If
        End If
        Return _Color
    End Function

    ''' <summary>
    ''' Draws the same chart with an extra row of Doyo cells above the upper teeth and below the
    ''' lower teeth, an optional SyosaiText footer and, in HikakuMode, comparison colours against
    ''' PJ2. Layout, fonts and labels match MakePocketImage. Flag colours apply only in Mode Pocket,
    ''' and PJ.BMode PocketBloodHa lets site 1's flags cover the whole tooth. It always returns
    ''' True.
    ''' </summary>
    Public Function MakePocketWithDoyoImage() As Boolean

        Dim No As Integer

        For w As Integer = 60 To 20 Step -2
            If PJ.PMode = PocketModeEnum.Mode6 Then
                If TW > w * 49 - 16 Then
                    Bw = w
                    Exit For
                End If
            Else
                If TW > w * 49 - 7 Then
                    Bw = w
                    Exit For
                End If
            End If
        Next

        ' Heights down to 20 are allowed here and the chart needs 7.5 rows: a Doyo row, two tooth
        ' rows, the 1.5-row gap, two tooth rows and another Doyo row. Example: TH = 600 rejects 80
        ' (600 is not greater) and takes 78.
        For h As Integer = 100 To 20 Step -2
            If TH > h * 7.5 Then
                Bh = h
                Exit For
            End If
        Next

        Dim tmpX As Integer = 0
        If PJ.PMode = PocketModeEnum.Mode6 Then
            tmpX = (TW - (Bw * 49 - 16)) / 2
        Else
            tmpX = (TW - (Bw * 49 - 7)) / 2
        End If

        BX(1) = tmpX
        BX(2) = Bw * 25 + tmpX
        BX(3) = Bw * 25 + tmpX
        BX(4) = tmpX

        ' Everything moves down one row to make room for the upper Doyo row at y = 0.
        BY(1) = Bh
        BY(2) = Bh
        BY(3) = Bh * 4.5
        BY(4) = Bh * 4.5

        ' The extra 30 pixels at the bottom hold SyosaiText, which is drawn starting at y = TH.
        If SyosaiText <> "" Then
            RI = New RasterImage(RasterMemoryFlags.Conventional, TW, TH + 30, 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)
        Else
            RI = New RasterImage(RasterMemoryFlags.Conventional, TW, TH, 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)
        End If
        Dim RFillCommand As New Leadtools.ImageProcessing.FillCommand
        RFillCommand.Color = Leadtools.Drawing.RasterColorConverter.FromColor(System.Drawing.Color.White)
        RFillCommand.Run(RI)

        'グラフィックコンテナの作成
        Using container As New RasterImageGdiPlusGraphicsContainer(RI)
            'グラフィックコンテナの描画にSystem.Drawingを使用するための設定
            Dim graphics As System.Drawing.Graphics = container.Graphics

            Dim myPen As New System.Drawing.Pen(Brushes.Black, 1)
            Dim _SyuketsuColor As New System.Drawing.SolidBrush(ColorTranslator.FromHtml(BS.ColorInfo.PocketSyuketsu))
            Dim _HainoColor As New System.Drawing.SolidBrush(ColorTranslator.FromHtml(BS.ColorInfo.PocketHaino))
            Dim _SyuketsuHainoColor As New System.Drawing.SolidBrush(ColorTranslator.FromHtml(BS.ColorInfo.PocketSyuketsuHaino))

            Dim _BlackColor As System.Drawing.SolidBrush = Brushes.Black
            Dim _GrayColor As System.Drawing.SolidBrush = Brushes.Gray
            Dim _Color As System.Drawing.SolidBrush
            Dim _BackColor(48) As System.Drawing.SolidBrush
            Dim tmpString As String = ""
            For i As Integer = 1 To 48
                If i Mod 2 = 0 Then
                    _BackColor(i) = Brushes.White
                Else
                    _BackColor(i) = New System.Drawing.SolidBrush(ColorTranslator.FromHtml("#E7F6FD"))
                End If
            Next


            Dim P_1 As New System.Drawing.Point
            Dim P_2 As New System.Drawing.Point
            Dim _Rect As System.Drawing.Rectangle
            '歯記号書く
            P_1 = New System.Drawing.Point(0, 0)
            P_2 = New System.Drawing.Point(0, 0)
            graphics.DrawLine(myPen, P_1, P_2)

            P_1.X = BX(1)
            P_1.Y = BY(1) + Bh * 2.75
            If PJ.PMode = PocketModeEnum.Mode1 Or PJ.PMode = PocketModeEnum.Mode4 Then
                P_2.X = BX(2) + Bw * 24 - 7
            Else
                P_2.X = BX(2) + Bw * 24 - 15
            End If
            P_2.Y = BY(1) + Bh * 2.75
            graphics.DrawLine(myPen, P_1, P_2)

            If PJ.PMode = PocketModeEnum.Mode1 Or PJ.PMode = PocketModeEnum.Mode4 Then
                P_1.X = BX(2) - Bw / 2 - 3
                P_2.X = BX(2) - Bw / 2 - 3
            Else
                P_1.X = BX(2) - Bw + 3
                P_2.X = BX(2) - Bw + 3
            End If

            ' The divider runs from y = 0 to the bottom of the lower Doyo row, at BY(3) + 3 * Bh =
            ' 7.5 * Bh.
            P_1.Y = BY(1) - Bh
            P_2.Y = BY(3) + Bh * 3

            graphics.DrawLine(myPen, P_1, P_2)

            Const HouseiMode As Integer = 1
            Const BoreMode As Integer = 4
            Const HibuX2Mode As Integer = 6
            Dim PosMode As Integer
            If Mode = ModeEnum.Pocket Then
                If PJ.PMode = PocketModeEnum.Mode1 Then
                    PosMode = HouseiMode
                ElseIf PJ.PMode = PocketModeEnum.Mode4 Then
                    PosMode = BoreMode
                Else
                    PosMode = HibuX2Mode
                End If
            Else
                If Mode = ModeEnum.Fuchaku Then
                    PosMode = HouseiMode
                ElseIf Mode = ModeEnum.Furcation Then
                    PosMode = HibuX2Mode
                ElseIf Mode = ModeEnum.Taisyuku Then
                    PosMode = HouseiMode
                ElseIf Mode = ModeEnum.Doyo Then
                    PosMode = HouseiMode
                End If
            End If
            Dim KaniFontSize As Integer
            If PosMode = HouseiMode Then
                KaniFontSize = Bh / 36 * 20
                If KaniFontSize > (Bw / 20 * 20) Then
                    KaniFontSize = Bw / 20 * 20
                End If
            ElseIf PosMode = BoreMode Then
                KaniFontSize = Bh / 36 * 12
                If KaniFontSize > (Bw / 20 * 12) Then
                    KaniFontSize = Bw / 20 * 12
                End If
            Else
                KaniFontSize = Bh / 36 * 8
                If KaniFontSize > (Bw / 20 * 8) Then
                    KaniFontSize = Bw / 20 * 8
                End If
            End If
            Dim KaniFont As New Font("Meiryo", KaniFontSize)
            Dim WaribikiFontSize As Integer = Bh / 36 * 10
            If WaribikiFontSize > (Bw / 20 * 10) Then
                WaribikiFontSize = Bw / 20 * 10
            End If
            Dim WaribikiFont As New Font("Meiryo", WaribikiFontSize)

            Dim s As SizeF
            If SyosaiText <> "" Then
                s = graphics.MeasureString(SyosaiText, WaribikiFont)
                ' The text is right-aligned with a 30-pixel margin inside the extra strip.
                graphics.DrawString(SyosaiText, WaribikiFont, Brushes.Black, TW - s.Width - 30, TH)
            End If


            '1-28 代入    
            For No1 As Integer = 1 To 4
                For No2 As Integer = 1 To 8
                    No = No1 * 10 + No2
                    ' The Doyo cell spans the whole tooth. In the six-cell layout it starts one
                    ' pixel in and is two pixels narrower, matching the 3 * Bw - 2 span of the
                    ' overlapped cells.
                    If PosMode = HibuX2Mode Then
                        _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * Bw * 3 - (ReverseNo(No1, No2) - 1) * 2 + 1
                        _Rect.Width = Bw * 3 - 2
                    Else
                        _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * Bw * 3 - (ReverseNo(No1, No2) - 1)
                        _Rect.Width = Bw * 3
                    End If

                    ' Upper Doyo cells sit one row above the upper teeth. Lower ones start at the
                    ' last pixel of the lower teeth, so they share that border.
                    If No1 < 3 Then
                        _Rect.Y = BY(No1) - Bh
                    Else
                        _Rect.Y = BY(No1) + 2 * Bh - 1
                    End If

                    _Rect.Height = Bh
                    If PJ.Kensashi(No) = 3 Then
                        _Color = KesonBrush
                    Else
                        ' Equal Doyo values keep the background. Otherwise a value higher than
                        ' PJ2's gives RColor and a lower one BColor, unless PJ2's tooth has
                        ' Kensashi 3.
                        If HikakuMode Then
                            If PJ.Doyo(No) = PJ2.Doyo(No) Then
                                _Color = _BackColor(No)
                            Else
                                If PJ2.Kensashi(No) < 3 Then
                                    If PJ.Doyo(No) > PJ2.Doyo(No) Then
                                        _Color = RColor
                                    Else
                                        _Color = BColor
                                    End If
                                Else
                                    _Color = _BackColor(No)
                                End If
                            End If
                        Else
                            _Color = _BackColor(No)
                        End If
                    End If
                    graphics.FillRectangle(_Color, _Rect)
                    graphics.DrawRectangle(myPen, _Rect)

                    ' The Doyo value is written when positive, or also at zero when
                    ' BS.PocketDoyo0Mode is set, and never for Kensashi 3 teeth.
                    If (PJ.Doyo(No) > 0 Or BS.PocketDoyo0Mode) And PJ.Kensashi(No) < 3 Then

                        Dim strHanntei As String = ""


                        ' Roman mode shows 0 to 3 as "0" or a Roman numeral. Any other value
                        ' leaves the cell text empty.
                        If BS.PocketDoyoRomaMode Then
                            Select Case PJ.Doyo(No)
                                Case 0
                                    strHanntei = "0"
                                Case 1
                                    strHanntei = "Ⅰ"
                                Case 2
                                    strHanntei = "Ⅱ"
                                Case 3
                                    strHanntei = "Ⅲ"
                                Case Else
                                    '何もせず
                            End Select

                        Else
                            strHanntei = PJ.Doyo(No)
                        End If

                        s = graphics.MeasureString(strHanntei, WaribikiFont)

                        graphics.DrawString(strHanntei, WaribikiFont, _BlackColor, _Rect.X + 1.5 * Bw - s.Width / 2, _Rect.Y + Bh / 2 - s.Height / 2 + WaribikiFontSize / 3)

                    End If
                    If PosMode = HouseiMode Then
                        If PJ.Kensashi(No) = 3 Then
                            _Color = KesonBrush
                        Else
                            If Mode = ModeEnum.Pocket Then
                                tmpString = PJ.Pocket(1, No)
                            ElseIf Mode = ModeEnum.Al Then
                                tmpString = PJ.AL(1, No)
                            ElseIf Mode = ModeEnum.Taisyuku Then
                                tmpString = PJ.Taisyuku(No)
                            ElseIf Mode = ModeEnum.Fuchaku Then
                                tmpString = PJ.Fuchaku(No)
                            ElseIf Mode = ModeEnum.Doyo Then
                                ' Unlike MakePocketImage, a Doyo value of 0 here becomes "0" and
                                ' is hidden only when ZeroPrintFlg is False.
                                tmpString = PJ.Doyo(No)
                            End If

                            If Mode = ModeEnum.Pocket Then
                                If HikakuMode Then
                                    ' In HikakuMode the fill shows the change against PJ2 instead
                                    ' of the current flags. A Nothing result means no change and
                                    ' falls back to the background.
                                    _Color = CheckColor(No, 1)
                                    If _Color Is Nothing Then
                                        _Color = _BackColor(No)
                                    End If
                                Else
                                    If PJ.Syuketsu(1, No) = 1 And PJ.Haino(1, No) = 1 Then
                                        _Color = _SyuketsuHainoColor
                                    ElseIf PJ.Syuketsu(1, No) = 1 Then
                                        _Color = _SyuketsuColor
                                    ElseIf PJ.Haino(1, No) = 1 Then
                                        _Color = _HainoColor
                                    Else
                                        _Color = _BackColor(No)
                                    End If

                                End If
                            Else
                                _Color = _BackColor(No)
                            End If
                        End If
                        _Rect.Width = Bw * 3
                        _Rect.Height = Bh * 2
                        _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * Bw * 3 - (ReverseNo(No1, No2) - 1)
                        _Rect.Y = BY(No1)
                        graphics.FillRectangle(_Color, _Rect)
                        graphics.DrawRectangle(myPen, _Rect)
                        If (ZeroPrintFlg Or tmpString <> "0") And PJ.Kensashi(No) < 3 Then
                            s = graphics.MeasureString(tmpString, KaniFont)
                            ' Flagged sites show their number in RedColor, because in HikakuMode
                            ' the fill no longer shows the flags.
                            If HikakuMode And (PJ.Syuketsu(1, No) = 1 Or PJ.Haino(1, No) = 1) Then
                                graphics.DrawString(tmpString, KaniFont, RedColor, _Rect.X + 1.5 * Bw - s.Width / 2, _Rect.Y + Bh - s.Height / 2 + KaniFontSize / 3)
                            Else
                                graphics.DrawString(tmpString, KaniFont, _BlackColor, _Rect.X + 1.5 * Bw - s.Width / 2, _Rect.Y + Bh - s.Height / 2 + KaniFontSize / 3)
                            End If
                        End If
                    ElseIf PosMode = BoreMode Then
                        Dim RibonPosX As Integer = 0
                        Dim RibonPosY As Integer = 0
                        RibonPosX = BX(No1) + (ReverseNo(No1, No2) - 1) * Bw * 3 - (ReverseNo(No1, No2) - 1)
                        RibonPosY = BY(No1)

                        For i As Integer = 1 To 4

                            If PJ.Kensashi(No) = 3 Then
                                _Color = KesonBrush
                            Else

                                If Mode = ModeEnum.Pocket Then
                                    If HikakuMode Then
                                        _Color = CheckColor(No, i)
                                        If _Color Is Nothing Then
                                            _Color = _BackColor(No)
                                        End If
                                    Else
                                        Dim _i As Integer = i
                                        ' In per-tooth mode (PocketBloodHa), site 1's bleeding and pus flags colour
                                        ' every site of the tooth.
                                        If PJ.BMode = PocketBloodModeEnum.PocketBloodHa Then
                                            _i = 1
                                        End If
                                        If PJ.Syuketsu(_i, No) = 1 And PJ.Haino(_i, No) = 1 Then
                                            _Color = _SyuketsuHainoColor
                                        ElseIf PJ.Syuketsu(_i, No) = 1 Then
                                            _Color = _SyuketsuColor
                                        ElseIf PJ.Haino(_i, No) = 1 Then
                                            _Color = _HainoColor
                                        Else
                                            _Color = _BackColor(No)
                                        End If
                                    End If
                                Else
                                    _Color = _BackColor(No)
                                End If

                            End If

                            ' The triangles are built exactly as in MakePocketImage, relative to
                            ' the tooth box and then shifted by RibonPosX and RibonPosY.
                            Dim Bw2 As Integer = Bw * 1.5
                            Dim BH2 As Integer = Bh
                            Dim PolyPos As Integer = GetPosition(No1, i)
                            _Rect.Width = Bw
                            _Rect.Height = Bh / 2

                            Dim polygonPts As New List(Of PointF)()
                            Select Case PolyPos
                                Case 1 '右上
                                    polygonPts.Add(New PointF(0, 0))
                                    polygonPts.Add(New PointF(0, BH2 * 2))
                                    polygonPts.Add(New PointF(Bw2, BH2))
                                    polygonPts.Add(New PointF(0, 0))
                                    _Rect.Y = BY(No1) + Bh * 0.5 + Bh * 10 / 36
                                    _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * 3 * Bw - (ReverseNo(No1, No2) - 1) + Bw * 0.25 - (Bw * 3 / 20)
                                Case 2 '左上
                                    polygonPts.Add(New PointF(0, 0))
                                    polygonPts.Add(New PointF(Bw2 * 2, 0))
                                    polygonPts.Add(New PointF(Bw2, BH2))
                                    polygonPts.Add(New PointF(0, 0))
                                    _Rect.Y = BY(No1) + Bh * 4 / 36
                                    _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * 3 * Bw - (ReverseNo(No1, No2) - 1) + Bw
                                Case 3 '左下
                                    polygonPts.Add(New PointF(Bw2, BH2))
                                    polygonPts.Add(New PointF(Bw2 * 2, 0))
                                    polygonPts.Add(New PointF(Bw2 * 2, BH2 * 2))
                                    polygonPts.Add(New PointF(Bw2, BH2))
                                    _Rect.Y = BY(No1) + 0.5 * Bh + Bh * 10 / 36
                                    _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * 3 * Bw - (ReverseNo(No1, No2) - 1) + Bw * 1.75 + (Bw * 3 / 20)
                                Case 4 '右下
                                    polygonPts.Add(New PointF(0, BH2 * 2))
                                    polygonPts.Add(New PointF(Bw2 * 2, BH2 * 2))
                                    polygonPts.Add(New PointF(Bw2, BH2))
                                    polygonPts.Add(New PointF(0, BH2 * 2))
                                    _Rect.Y = BY(No1) + Bh + Bh * 12 / 36
                                    _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * 3 * Bw - (ReverseNo(No1, No2) - 1) + Bw
                            End Select
                            For j As Integer = 0 To polygonPts.Count - 1
                                Dim newP As PointF = polygonPts(j)
                                newP.X += RibonPosX
                                newP.Y += RibonPosY
                                polygonPts(j) = newP
                            Next j
                            graphics.FillPolygon(_Color, polygonPts.ToArray())
                            graphics.DrawPolygon(myPen, polygonPts.ToArray())


                            ' The four-triangle layout always shows PJ.Pocket here, whatever Mode
                            ' is set.
                            tmpString = PJ.Pocket(i, No)
                            If (ZeroPrintFlg Or tmpString <> "0") And PJ.Kensashi(No) < 3 Then
                                s = graphics.MeasureString(tmpString, KaniFont)
                                If HikakuMode And (PJ.Syuketsu(i, No) = 1 Or PJ.Haino(i, No) = 1) Then
                                    graphics.DrawString(tmpString, KaniFont, RedColor, _Rect.X + (_Rect.Width / 2) - (s.Width / 2), _Rect.Y - Bh / 8)
                                Else
                                    graphics.DrawString(tmpString, KaniFont, _BlackColor, _Rect.X + (_Rect.Width / 2) - (s.Width / 2), _Rect.Y - Bh / 8)
                                End If
                            End If


                        Next
                    Else
                        For i As Integer = 1 To 6
                            Dim HP As Integer = GetHPosition(No1, i)
                            Dim VP As Integer = GetVPosition(No1, i)

                            If PJ.Kensashi(No) = 3 Then
                                _Color = KesonBrush
                            Else

                                If Mode = ModeEnum.Pocket Then
                                    If HikakuMode Then
                                        _Color = CheckColor(No, i)
                                        If _Color Is Nothing Then
                                            _Color = _BackColor(No)
                                        End If
                                    Else
                                        ' Same per-tooth rule as in the four-triangle branch:
                                        ' PocketBloodHa reads site 1's flags for all six cells.
                                        Dim _i As Integer = i
                                        If PJ.BMode = PocketBloodModeEnum.PocketBloodHa Then
                                            _i = 1
                                        End If
                                        If PJ.Syuketsu(_i, No) = 1 And PJ.Haino(_i, No) = 1 Then
                                            _Color = _SyuketsuHainoColor
                                        ElseIf PJ.Syuketsu(_i, No) = 1 Then
                                            _Color = _SyuketsuColor
                                        ElseIf PJ.Haino(_i, No) = 1 Then
                                            _Color = _HainoColor
                                        Else
                                            _Color = _BackColor(No)
                                        End If
                                    End If
                                Else
                                    _Color = _BackColor(No)
                                End If

                            End If
                            ' For modes other than Pocket and Furcation, tmpString keeps the empty
                            ' string that was set after the previous tooth, so no number is drawn.
                            If Mode = ModeEnum.Pocket Then
                                tmpString = PJ.Pocket(i, No)
                            ElseIf Mode = ModeEnum.Furcation Then
                                tmpString = PJ.Furcation(i, No)
                                ZeroPrintFlg = False
                            End If
                            _Rect.Width = Bw
                            _Rect.Height = Bh
                            _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * Bw * 3 + Bw * HP - (HP - 1) - (ReverseNo(No1, No2) - 1) * 3 + (ReverseNo(No1, No2) - 1)
                            _Rect.Y = BY(No1) + Bh * VP - VP
                            graphics.FillRectangle(_Color, _Rect)
                            graphics.DrawRectangle(myPen, _Rect)

                            If (ZeroPrintFlg Or tmpString <> "0") And PJ.Kensashi(No) < 3 Then
                                s = graphics.MeasureString(tmpString, KaniFont)
                                If HikakuMode And (PJ.Syuketsu(i, No) = 1 Or PJ.Haino(i, No) = 1) Then
                                    graphics.DrawString(tmpString, KaniFont, RedColor, _Rect.X + Bw / 2 - s.Width / 2, _Rect.Y + Bh / 2 - s.Height / 2 + KaniFontSize / 3)
                                Else
                                    graphics.DrawString(tmpString, KaniFont, _BlackColor, _Rect.X + Bw / 2 - s.Width / 2, _Rect.Y + Bh / 2 - s.Height / 2 + KaniFontSize / 3)
                                End If
                            End If
                        Next

                    End If
                    tmpString = ""
                    Select Case PJ.Kensashi(No)
                        Case 1
                            tmpString = ChangeWide(No2)
                        Case 2
                            tmpString = ChangeNyushi(No2)
                        Case 3
                            tmpString = ChangeWide(No2)
                    End Select

                    Dim s2 As SizeF = graphics.MeasureString(tmpString, WaribikiFont)
                    If PosMode = HouseiMode Or PosMode = BoreMode Then
                        _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * Bw * 3 - ReverseNo(No1, No2) - 1 + 1.5 * Bw - s2.Width / 2
                    Else
                        _Rect.X = BX(No1) + (ReverseNo(No1, No2) - 1) * Bw * 3 - (ReverseNo(No1, No2) - 1) * 2 + 1.5 * Bw - s2.Width / 2
                    End If
                    If No1 < 3 Then
                        _Rect.Y = BY(1) + Bh * 2.75 - s2.Height + WaribikiFontSize / 3
                    Else
                        _Rect.Y = BY(1) + Bh * 2.75
                    End If

                    If PJ.Kensashi(No) = 3 Then
                        graphics.DrawString(tmpString, WaribikiFont, _GrayColor, _Rect.X, _Rect.Y)
                    Else
                        graphics.DrawString(tmpString, WaribikiFont, _BlackColor, _Rect.X, _Rect.Y)
                    End If
                Next

            Next


        End Using
        Return True
    End Function
    ''' <summary>
    ''' Writes RI as a 24-bit JPEG to Savefilename, or to filename when that is empty. Because the
    ''' parameter is ByRef, an empty argument is replaced with filename in the caller's variable.
    ''' Returns False when no name is available, when no image has been drawn, or when the codec
    ''' throws, and the exception itself is discarded.
    ''' </summary>
    Public Function Save(Optional ByRef Savefilename As String = "") As Boolean

        If Savefilename = "" Then
            Savefilename = filename
        End If
        If Savefilename = "" Then
            Return False
        End If
        Try
            If RI IsNot Nothing Then
                codec.Save(RI, Savefilename, RasterImageFormat.Jpeg, 24)
                Return True
            End If
        Catch ex As Exception

        End Try

        Return False
    End Function


    ''' <summary>
    ''' Chooses which of the four triangles site No (1-4) is drawn in for Quadrant. Quadrant 1
    ''' is the identity. Quadrant 2 swaps 1 and 3, a left-right mirror. Quadrant 4 swaps 2 and 4, a
    ''' top-bottom mirror. Quadrant 3 applies both swaps. Any other input gives 1.
    ''' </summary>
    Private Function GetPosition(ByVal Quadrant As Integer, No As Integer) As Integer
        Select Case Quadrant
            Case 1
                Return No
            Case 2
                Select Case No
                    Case 1
                        Return 3
                    Case 2
                        Return 2
                    Case 3
                        Return 1
                    Case 4
                        Return 4
                End Select
            Case 3
                Select Case No
                    Case 1
                        Return 3
                    Case 2
                        Return 4
                    Case 3
                        Return 1
                    Case 4
                        Return 2
                End Select
            Case 4
                Select Case No
                    Case 1
                        Return 1
                    Case 2
                        Return 4
                    Case 3
                        Return 3
                    Case 4
                        Return 2
                End Select
        End Select
        Return 1
    End Function
    ''' <summary>
    ''' Maps position 1 to 8 to its left-to-right slot. Quadrants 1 and 4 form the left half and are
    ''' reversed, so position 1 sits in slot 8 next to the centre gap, while quadrants 2 and 3 keep
    ''' the order. Out-of-range positions in the left half give 0, which places the tooth one tooth
    ''' width left of the quadrant origin.
    ''' </summary>
    Private Function ReverseNo(ByVal Quadrant As Integer, No As Integer) As Integer
        If Quadrant = 1 Or Quadrant = 4 Then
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
                Case Else
                    Return 0
            End Select
        Else
            Return No
        End If
    End Function
    ''' <summary>
    ''' Column 0 to 2 of site No within a six-cell tooth. Sites 1 to 3 and 4 to 6 run left to right
    ''' in quadrants 1 and 4 and right to left in 2 and 3, so sites 1 and 4 are always farthest from
    ''' the vertical divider. Any unknown input gives 0.
    ''' </summary>
    Private Function GetHPosition(ByVal Quadrant As Integer, No As Integer) As Integer
        If Quadrant = 1 Or Quadrant = 4 Then
            Select Case No
                Case 1
                    Return 0
                Case 2
                    Return 1
                Case 3
                    Return 2
                Case 4
                    Return 0
                Case 5
                    Return 1
                Case 6
                    Return 2
            End Select
        ElseIf Quadrant = 2 Or Quadrant = 3 Then
            Select Case No
                Case 1
                    Return 2
                Case 2
                    Return 1
                Case 3
                    Return 0
                Case 4
                    Return 2
                Case 5
                    Return 1
                Case 6
                    Return 0
            End Select
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Row of site No. In quadrants 1 and 2 sites 1 to 3 form the top row, and quadrants 3 and 4
    ''' swap the rows, so sites 4 to 6 always face the horizontal centre line. Any unknown input
    ''' gives 0.
    ''' </summary>
    Private Function GetVPosition(ByVal Quadrant As Integer, No As Integer) As Integer
        If Quadrant = 1 Or Quadrant = 2 Then
            Select Case No
                Case 1
                    Return 0
                Case 2
                    Return 0
                Case 3
                    Return 0
                Case 4
                    Return 1
                Case 5
                    Return 1
                Case 6
                    Return 1
            End Select
        ElseIf Quadrant = 3 Or Quadrant = 4 Then
            Select Case No
                Case 1
                    Return 1
                Case 2
                    Return 1
                Case 3
                    Return 1
                Case 4
                    Return 0
                Case 5
                    Return 0
                Case 6
                    Return 0
            End Select
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Returns a full-width digit for 1 to 8 and an empty label for any other value.
    ''' </summary>
    Private Function ChangeWide(ByVal No As Object) As String
        Select Case No
            Case 1
                Return "１"
            Case 2
                Return "２"
            Case 3
                Return "３"
            Case 4
                Return "４"
            Case 5
                Return "５"
            Case 6
                Return "６"
            Case 7
                Return "７"
            Case 8
                Return "８"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Returns a full-width letter for 1 to 5. Positions 6 to 8 and any other value give an empty
    ''' label, so those teeth show no label when their Kensashi is 2.
    ''' </summary>
    Private Function ChangeNyushi(ByVal No As Object) As String
        Select Case No
            Case 1
                Return "Ａ"
            Case 2
                Return "Ｂ"
            Case 3
                Return "Ｃ"
            Case 4
                Return "Ｄ"
            Case 5
                Return "Ｅ"

        End Select
        Return ""
    End Function

    Private disposedValue As Boolean

    ''' <summary>
    ''' Releases RI and the codec on the first call with disposing True. Later calls do nothing, and
    ''' a call with disposing False releases nothing but still marks the object disposed.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If RI IsNot Nothing Then
                    Me.RI.Dispose()
                End If
                If codec IsNot Nothing Then
                    Me.codec.Dispose()
                End If
            End If
        End If
        ' Set outside the check, so a first call with disposing False also blocks any later
        ' release.
        disposedValue = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(disposing As Boolean) に記述します。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
