' Draws two PocketItem records side by side on canvases C1 and C2. Each record covers up to 32
' sites in four zones of eight columns, keyed as zone*10+column, and each site becomes one
' rectangle, four triangles or six rectangles, filled with values. Fills on C1 show where PJ1
' differs from PJ2. The constructor reads the comparison flags and threshold from BS, and Loaded
' highlights the matching buttons. Every resize, toggle, threshold choice or new comparison date
' redraws both canvases through SetCanvas, which uses CheckColor/ColorChange for difference fills
' and FColorChange for flagged text. Closing writes the flags and threshold to gr.regkey2.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes
Imports System.ComponentModel

Public Class WinHikaku

    ''' <summary>
    ''' Chooses which PocketItem values SetCanvas writes into the cells and, together with PJ.PMode
    ''' and PJ.BMode, which cell layout it draws; the current choice is held in InputMode.
    ''' </summary>
    Private Enum InputModeItem
        Pocket
        Syuketsu
        Haino
        Doyo
        Furcation
        Taisyuku
        Fuchaku
        GBI
        AL
    End Enum

    ''' <summary>
    ''' PJ1 is drawn on C1 and compared against PJ2; PJ2 is drawn on C2 without comparison and is
    ''' replaced when a new date is picked in CmdData_Click.
    ''' </summary>
    Public Property PJ1 As PocketItem
    Public Property PJ2 As PocketItem

    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public Property UI As UIHelper

    Public Property KI As KanjyaItem
    Public Property BikoM As List(Of BikoMasterItem)

    ''' <summary>
    ''' Background brush per site key f (11 to 48); the constructor gives odd keys BK2 and even keys
    ''' BK1, so f=11 gets BK2 and f=12 gets BK1, and neighbouring sites alternate shades.
    ''' </summary>
    Private BK(48) As SolidColorBrush
    Private BK1 As SolidColorBrush = Brushes.White
    Private BK2 As New SolidColorBrush(ColorConverter.ConvertFromString("#E7F6FD"))

    ''' <summary>
    ''' Minimum difference for CheckColor to colour a Pocket cell, set to 1 or 2 by the Cmd1/Cmd2
    ''' buttons and saved on close.
    ''' </summary>
    Public Property PocketKijyunchi As Integer = 1

    ''' <summary>
    ''' Text brush FColorChange applies to cells whose Syuketsu, Haino or GBI flag is 1.
    ''' </summary>
    Public Property SColor As SolidColorBrush = New SolidColorBrush(ColorConverter.ConvertFromString("#A60000"))

    ''' <summary>
    ''' BColor marks a lower PJ1 value or a flag cleared since PJ2; RColor marks a higher PJ1 value
    ''' or a newly set flag.
    ''' </summary>
    Public Property BColor As SolidColorBrush = New SolidColorBrush(ColorConverter.ConvertFromString("#87DEDE"))
    Public Property RColor As SolidColorBrush = New SolidColorBrush(ColorConverter.ConvertFromString("#FF6666"))

    ''' <summary>
    ''' These three brushes have no default here and must be assigned by the caller before the first
    ''' draw; KesonColor fills every cell of a site whose Kensashi is 3.
    ''' </summary>
    Public Property LineColor As SolidColorBrush
    Public Property TxtColor As SolidColorBrush
    Public Property KesonColor As SolidColorBrush

    ''' <summary>
    ''' Records searched by CmdData_Click for earlier dates and passed on to the print window.
    ''' </summary>
    Public Property PL As List(Of PocketItem)

    ''' <summary>
    ''' Switch the Pocket comparison and the Syuketsu/Haino flag comparison in CheckColor on or off;
    ''' both are toggled by CmdP/CmdS and written to the registry on close.
    ''' </summary>
    Public Property bPocket As Boolean = True
    Public Property bSyuketsu As Boolean = True

    ''' <summary>
    ''' Read throughout SetCanvas to pick the layout and the value set shown in each cell.
    ''' </summary>
    Private InputMode As InputModeItem = InputModeItem.Pocket

    ''' <summary>
    ''' Stores the registry wrapper and settings, fills the BK table and loads the comparison
    ''' options from BS.
    ''' </summary>
    Public Sub New(ByVal lgr As GlobalRegistry, ByVal lbs As BaseSettingInfo)

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        gr = lgr
        BS = lbs

        ' Only slots 1 to 48 are filled, which covers every site key z*10+c used by SetCanvas
        ' (largest is 48).
        For i As Integer = 1 To 48
            If i Mod 2 = 1 Then
                BK(i) = BK2
            Else
                BK(i) = BK1
            End If
        Next

        bPocket = BS.PocketHikakuModePFlg
        bSyuketsu = BS.PocketHikakuModeSFlg
        PocketKijyunchi = BS.PocketHikakuModeKbn

        ' With a threshold of 0, CheckColor would test PJ1 > PJ2 - 1 and colour equal values red
        ' (3 > 2), so 0 is replaced by 1, the smallest choice the buttons offer.
        If PocketKijyunchi = 0 Then
            PocketKijyunchi = 1
        End If
    End Sub

    ''' <summary>
    ''' Persists the current toggles as DWord 1/0 and the threshold as a DWord; gr.regkey2 must be
    ''' open for writing when the window closes.
    ''' </summary>
    Private Sub WinHikaku_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If bPocket Then
            gr.regkey2.SetValue("POCKET_HIKAKU_POCKET", 1, Microsoft.Win32.RegistryValueKind.DWord)
        Else
            gr.regkey2.SetValue("POCKET_HIKAKU_POCKET", 0, Microsoft.Win32.RegistryValueKind.DWord)
        End If

        If bSyuketsu Then
            gr.regkey2.SetValue("POCKET_HIKAKU_SYUKETSU", 1, Microsoft.Win32.RegistryValueKind.DWord)
        Else
            gr.regkey2.SetValue("POCKET_HIKAKU_SYUKETSU", 0, Microsoft.Win32.RegistryValueKind.DWord)
        End If

        gr.regkey2.SetValue("POCKET_HIKAKU_KIJYUNCHI", PocketKijyunchi, Microsoft.Win32.RegistryValueKind.DWord)
    End Sub
    ''' <summary>
    ''' Fills the date labels and marks the buttons whose options are on by painting the Border
    ''' named "B" inside each button's template; template parts can only be found once the template
    ''' is applied, so this is done on load rather than in the constructor.
    ''' </summary>
    Private Sub WinHikaku_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        tDate.Text = PJ2.Kensabi.ToString("yyyy/MM/dd")
        tK1.Text = "検査日：" & PJ1.Kensabi.ToString("yyyy/MM/dd")
        tK2.Text = "検査日：" & PJ2.Kensabi.ToString("yyyy/MM/dd")

        Dim sb2 = New SolidColorBrush(ColorConverter.ConvertFromString("#316497"))

        If Me.bPocket = True Then
            Dim b As Border = CmdP.Template.FindName("B", CmdP)
            b.Background = sb2
        End If
        If Me.bSyuketsu = True Then
            Dim b As Border = CmdS.Template.FindName("B", CmdS)
            b.Background = sb2
        End If

        ' Any threshold other than 1 highlights Cmd2, matching the Else branch of Cmd1_Click.
        If PocketKijyunchi = 1 Then
            Dim b As Border = Cmd1.Template.FindName("B", Cmd1)
            b.Background = sb2
        Else
            Dim b As Border = Cmd2.Template.FindName("B", Cmd2)
            b.Background = sb2
        End If

    End Sub
    ''' <summary>
    ''' Clears BC and rebuilds every shape for PJ. HikakuMode enables difference fills against PJ2,
    ''' and WithDoyoMode adds a row of Doyo cells above the upper zones and below the lower zones.
    ''' The local arrays are indexed (cell position, site key): position 1 to 6 for value cells and
    ''' 7 for the Doyo row.
    ''' </summary>
    Private Sub SetCanvas(ByVal BC As Canvas, _
                          ByVal PJ As PocketItem, _
                          ByVal PJ2 As PocketItem, _
                          ByVal HikakuMode As Boolean, _
                          Optional WithDoyoMode As Boolean = True)
        ' Origin of each zone: zones 1 and 4 start at the left margin, zones 2 and 3 start w*25 to
        ' the right, zones 1 and 2 share the upper row and zones 3 and 4 the lower.
        Dim Px(4) As Integer
        Dim Py(4) As Integer
        Dim Rec(7, 48) As Rectangle
        Dim PointA(6, 48) As Point
        Dim TB(7, 48) As TextBlock
        Dim TBK(48) As TextBlock
        Dim IsKeson(7, 48) As Boolean
        ' Triangle slots exist only for positions 1 to 4, which is why ColorChange checks the
        ' position before touching Pol.
        Dim Pol(4, 48) As Polygon

        ' Triangle vertices per (vertex, position, site); vertices 0 to 3 form the polygon and
        ' index 4 keeps the triangle's origin on the canvas.
        Dim PointB(5, 4, 48) As Point

        ' Fallback cell width and height used when no larger size fits; font sizes below are
        ' scaled relative to these base values of 20 and 36.
        Dim w As Integer = 20
        Dim h As Integer = 36
        Dim FoormatMode As Integer = 1

        BC.Children.Clear()

        ' Takes the largest even width from 60 down to 20 for which 49 cell widths, less 16
        ' (Mode6) or 7 (other modes) for overlapping borders, still fit. Example: ActualWidth
        ' 1200, not Mode6: i=26 needs 1267, i=24 needs 1169, so w=24.
        For i As Integer = 60 To 20 Step -2
            If PJ.PMode = PocketModeEnum.Mode6 Then
                If BC.ActualWidth > ((i * 49) - 16) Then
                    w = i
                    Exit For
                End If
            Else
                If BC.ActualWidth > ((i * 49) - 7) Then
                    w = i
                    Exit For
                End If
            End If
        Next

        ' Same search for height: the layout is 7.5 cell heights tall with Doyo rows and 5.5
        ' without. Example: ActualHeight 400 with Doyo: i=54 needs 405, i=52 needs 390, so h=52.
        ' If even the smallest step does not fit, h keeps 36.
        If WithDoyoMode Then
            For i As Integer = 100 To 24 Step -2
                If BC.ActualHeight > (i * 7.5) Then
                    h = i
                    Exit For
                End If
            Next
        Else
            For i As Integer = 100 To 36 Step -2
                If BC.ActualHeight > (i * 5.5) Then
                    h = i
                    Exit For
                End If
            Next
        End If

        ' Centres the drawing by splitting the spare width. Example: 1200 wide, w=24: (1200 -
        ' 1169) / 2 = 15.5, which CInt rounds to 16.
        Dim MergeL As Integer = 0
        If PJ.PMode = PocketModeEnum.Mode6 Then
            MergeL = CInt(((BC.ActualWidth - ((w * 49) - 16)) / 2))
        Else
            MergeL = CInt(((BC.ActualWidth - ((w * 49) - 7)) / 2))
        End If

        Px(1) = MergeL
        Px(2) = w * 25 + MergeL
        Px(3) = w * 25 + MergeL
        Px(4) = MergeL

        ' With Doyo rows, the upper zones start one cell height down to leave room for the top
        ' Doyo row. The lower zones start at 4.5h, and their Doyo row ends at 4.5h + 2h - 1 + h,
        ' close to the 7.5h used in the height search. Without Doyo rows, they start at 0 and
        ' 3.5h.
        If WithDoyoMode Then
            Py(1) = h
            Py(2) = h
            Py(3) = CInt(h * 4.5)
            Py(4) = CInt(h * 4.5)
        Else
            Py(1) = 0
            Py(2) = 0
            Py(3) = CInt(h * 3.5)
            Py(4) = CInt(h * 3.5)
        End If

        '線
        Dim lind As New Line
        lind.Stroke = Brushes.Black
        lind.X1 = Px(1)
        If PJ.PMode = PocketModeEnum.Mode1 Or PJ.PMode = PocketModeEnum.Mode4 Then
            lind.X2 = Px(2) + (w * 24) - 7
        Else
            lind.X2 = Px(2) + (w * 24) - 15
        End If
        lind.Y1 = Py(1) + (h * 2.75)
        lind.Y2 = Py(1) + (h * 2.75)
        BC.Children.Add(lind)

        ' Vertical separator between the left and right halves, half a cell left of Px(2). With
        ' Doyo rows it runs from the canvas top to the bottom of the lower Doyo row; without them
        ' it spans the two rows of zones.
        Dim lind2 As New Line
        lind2.Stroke = Brushes.Black

        If PJ.PMode = PocketModeEnum.Mode1 Or PJ.PMode = PocketModeEnum.Mode4 Then
            lind2.X1 = Px(2) - (w / 2) - 3
            lind2.X2 = Px(2) - (w / 2) - 3
        Else
            lind2.X1 = Px(2) - (w / 2) - 7
            lind2.X2 = Px(2) - (w / 2) - 7
        End If

        If WithDoyoMode Then
            lind2.Y1 = 0
            lind2.Y2 = Py(3) + (h * 3)
        Else
            lind2.Y1 = Py(1)
            lind2.Y2 = Py(3) + (h * 2)
        End If
        BC.Children.Add(lind2)

        ' Starts every slot as absent and not missing; ColorChange and FColorChange test for
        ' Nothing, so positions that the chosen layout never creates are skipped safely.
        For z As Integer = 1 To 4
            For c As Integer = 1 To 8
                Dim f As Integer = (z * 10) + c

                '枠はすべてない状態にする
                For i As Integer = 1 To 7
                    Rec(i, f) = Nothing
                    TB(i, f) = Nothing
                    IsKeson(i, f) = False
                Next
            Next
        Next


        ' Layout 1 draws one rectangle per site, layout 4 draws four triangles and layout 6 draws
        ' six rectangles. Taisyuku, Doyo and Fuchaku always use layout 1, and so does the blood
        ' input with PocketBloodHa. Pocket, AL and the blood input with PocketBloodBui follow
        ' PMode (Mode1 gives 1, Mode4 gives 4). Every other combination, such as Furcation or
        ' Pocket with Mode6, falls to layout 6.
        If ((InputMode = InputModeItem.Pocket Or InputMode = InputModeItem.AL) And PJ.PMode = PocketModeEnum.Mode1) Or _
           ((InputMode = InputModeItem.Syuketsu Or InputMode = InputModeItem.Haino Or InputMode = InputModeItem.GBI) And PJ.BMode = PocketBloodModeEnum.PocketBloodBui And PJ.PMode = PocketModeEnum.Mode1) Or _
           ((InputMode = InputModeItem.Syuketsu Or InputMode = InputModeItem.Haino Or InputMode = InputModeItem.GBI) And PJ.BMode = PocketBloodModeEnum.PocketBloodHa) Or _
           InputMode = InputModeItem.Taisyuku Or InputMode = InputModeItem.Doyo Or InputMode = InputModeItem.Fuchaku Then
            FoormatMode = 1
        ElseIf ((InputMode = InputModeItem.Pocket Or InputMode = InputModeItem.AL) And PJ.PMode = PocketModeEnum.Mode4) Or _
               ((InputMode = InputModeItem.Syuketsu Or InputMode = InputModeItem.Haino Or InputMode = InputModeItem.GBI) And PJ.BMode = PocketBloodModeEnum.PocketBloodBui And PJ.PMode = PocketModeEnum.Mode4) Then
            FoormatMode = 4
        Else
            FoormatMode = 6
        End If

        ' Site key f combines zone and column, e.g. zone 3, column 5 gives 35; the same key
        ' indexes BK, the PocketItem arrays and the local shape arrays.
        For z As Integer = 1 To 4
            For c As Integer = 1 To 8
                Dim f As Integer = (z * 10) + c

                ' Doyo cell, one cell height tall: upper zones place it at the canvas top, lower
                ' zones just below their two value rows (overlapping by 1 pixel).
                If WithDoyoMode Then
                    '動揺
                    Rec(7, f) = New Rectangle
                    TB(7, f) = New TextBlock
                    Rec(7, f).Height = h
                    If z > 2 Then
                        Canvas.SetTop(Rec(7, f), Py(z) + (h * 2) - 1)
                    Else
                        Canvas.SetTop(Rec(7, f), 1)
                    End If

                    Dim fs As Integer

                    ' Each site is 3w wide and each further site moves 1 pixel left so borders
                    ' overlap. Example: w=20, zone 1, column 1: ReverseNo gives 8, so the offset
                    ' is 7*60 - 7 = 413 from Px(1).
                    If FoormatMode = 1 Then
                        Canvas.SetLeft(Rec(7, f), Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) - ((ReverseNo(z, c) - 1)))
                        Canvas.SetLeft(TB(7, f), Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) - ((ReverseNo(z, c) - 1)))
                        Rec(7, f).Width = w * 3
                        TB(7, f).Width = w * 3

                        ' Font scales from 20 at h=36 and is capped by the width scale. Example:
                        ' h=52, w=24: CInt(28.9)=29 exceeds the cap of 24, so fs becomes 24.
                        fs = CInt((h / 36) * 20)
                        If fs > ((w / 20) * 20) Then fs = ((w / 20) * 20)
                    ElseIf FoormatMode = 4 Then
                        Canvas.SetLeft(Rec(7, f), Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) - ((ReverseNo(z, c) - 1)))
                        Canvas.SetLeft(TB(7, f), Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) - ((ReverseNo(z, c) - 1)))
                        Rec(7, f).Width = w * 3
                        TB(7, f).Width = w * 3

                        fs = CInt((h / 36) * 14)
                        If fs > ((w / 20) * 14) Then fs = ((w / 20) * 14)
                    Else
                        ' For layout 6, this works out to Px + n*(3w - 2) + 1 with n = ReverseNo -
                        ' 1, and the width 3w - 2 equals three w-wide cells with 1-pixel overlaps,
                        ' so the Doyo cell lines up with the six cells below.
                        Canvas.SetLeft(Rec(7, f), Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) + 1 - ((ReverseNo(z, c) - 1) * 3) + ((ReverseNo(z, c) - 1)))
                        Canvas.SetLeft(TB(7, f), Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) + 1 - ((ReverseNo(z, c) - 1) * 3) + ((ReverseNo(z, c) - 1)))

                        fs = CInt((h / 36) * 14)
                        Rec(7, f).Width = (w * 3) - 2
                        TB(7, f).Width = (w * 3) - 2
                        If fs > ((w / 20) * 14) Then fs = ((w / 20) * 14)
                    End If

                    Rec(7, f).Stroke = LineColor
                    Rec(7, f).StrokeThickness = 1
                    Rec(7, f).Fill = BK(f)
                    ' Each shape is tagged with its site key and position; position 7 marks the
                    ' Doyo cell.
                    Rec(7, f).Tag = New PosItem(f, 7)

                    BC.Children.Add(Rec(7, f))

                    TB(7, f).FontSize = fs
                    TB(7, f).FontFamily = FindResource("GlobalFont")

                    If z > 2 Then
                        Canvas.SetTop(TB(7, f), Py(z) + (h * 2.5) - (TB(7, f).FontSize / 2))
                    Else
                        Canvas.SetTop(TB(7, f), (h * 0.5) - (TB(7, f).FontSize / 2))
                    End If

                    TB(7, f).Height = h
                    TB(7, f).TextAlignment = TextAlignment.Center
                    TB(7, f).Foreground = TxtColor

                    ' A site with Kensashi 3 is blanked and filled with KesonColor. Otherwise,
                    ' when a comparison record is given and its site is not 3, the cell is RColor
                    ' where PJ1's Doyo is higher and BColor where it is lower, and equal values
                    ' keep the alternating background. C2 is drawn with PJ2 = Nothing, so it never
                    ' gets these fills.
                    If PJ.Kensashi(f) = 3 Then
                        TB(7, f).Text = ""
                        Rec(7, f).Fill = KesonColor
                    Else

                        If PJ2 IsNot Nothing Then
                            If PJ2.Kensashi(f) < 3 Then
                                If PJ1.Doyo(f) > PJ2.Doyo(f) Then
                                    Rec(7, f).Fill = RColor
                                ElseIf PJ1.Doyo(f) < PJ2.Doyo(f) Then
                                    Rec(7, f).Fill = BColor
                                End If
                            End If
                        End If

                        TB(7, f).Text = PJ.Doyo(f)
                    End If

                    BC.Children.Add(TB(7, f))
                End If

                ' Layout 1: a single 3w by 2h rectangle at position 1, with text centred
                ' vertically on it and a larger base font (30).
                If FoormatMode = 1 Then
                    Rec(1, f) = New Rectangle
                    Rec(1, f).Width = w * 3
                    Rec(1, f).Height = h * 2

                    Canvas.SetTop(Rec(1, f), Py(z))
                    Canvas.SetLeft(Rec(1, f), Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) - ((ReverseNo(z, c) - 1)))

                    Rec(1, f).Stroke = LineColor
                    Rec(1, f).StrokeThickness = 1
                    Rec(1, f).Fill = BK(f)
                    Rec(1, f).Tag = New PosItem(f, 1)

                    BC.Children.Add(Rec(1, f))

                    TB(1, f) = New TextBlock

                    Dim fs As Integer = CInt((h / 36) * 30)
                    If fs > ((w / 20) * 30) Then fs = ((w / 20) * 30)
                    TB(1, f).FontSize = fs
                    TB(1, f).FontFamily = FindResource("GlobalFont")

                    Canvas.SetTop(TB(1, f), Py(z) + h - (TB(1, f).FontSize / 2))
                    Canvas.SetLeft(TB(1, f), Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) - ((ReverseNo(z, c) - 1)))
                    TB(1, f).Width = w * 3
                    TB(1, f).Height = h * 2
                    TB(1, f).TextAlignment = TextAlignment.Center
                    TB(1, f).Foreground = TxtColor
                    TB(1, f).Tag = Rec(1, f).Tag

                    BC.Children.Add(TB(1, f))
                    ' The difference fill is applied first; the Kensashi 3 branch below then
                    ' overrides it with KesonColor.
                    If PJ.Kensashi(f) < 3 And HikakuMode = True Then CheckColor(New PosItem(f, 1), PJ, PJ2, Rec, Pol)

                    ' All seven positions are marked as missing so no later step treats any slot
                    ' of this site as present.
                    If PJ.Kensashi(f) = 3 Then
                        TB(1, f).Text = ""
                        Rec(1, f).Fill = KesonColor
                        IsKeson(1, f) = True
                        IsKeson(2, f) = True
                        IsKeson(3, f) = True
                        IsKeson(4, f) = True
                        IsKeson(5, f) = True
                        IsKeson(6, f) = True
                        IsKeson(7, f) = True
                    Else
                        ' Pocket values always show in Pocket mode, but in Haino, Syuketsu and GBI
                        ' modes only when BS.PocketSHHyojiValue is set. Taisyuku, Fuchaku and Doyo
                        ' have one value per site, and AL uses position 1.
                        If InputMode = InputModeItem.Pocket Or InputMode = InputModeItem.Haino Or InputMode = InputModeItem.Syuketsu Or InputMode = InputModeItem.GBI Then
                            If InputMode = InputModeItem.Pocket Or BS.PocketSHHyojiValue Then
                                TB(1, f).Text = PJ.Pocket(1, f)
                            End If
                        ElseIf InputMode = InputModeItem.Taisyuku Then
                            TB(1, f).Text = PJ.Taisyuku(f)
                        ElseIf InputMode = InputModeItem.Fuchaku Then
                            TB(1, f).Text = PJ.Fuchaku(f)
                        ElseIf InputMode = InputModeItem.AL Then
                            TB(1, f).Text = PJ.AL(1, f)
                        ElseIf InputMode = InputModeItem.Doyo Then
                            TB(1, f).Text = PJ.Doyo(f)
                        End If

                        ' In GBI mode a set GBI flag colours the text; otherwise a set Syuketsu or
                        ' Haino flag does. With PocketBloodHa, FColorChange recolours slots 1 to 6
                        ' of the site, of which only slot 1 exists in this layout.
                        If InputMode = InputModeItem.Pocket Or InputMode = InputModeItem.Haino Or InputMode = InputModeItem.Syuketsu Or InputMode = InputModeItem.GBI Then
                            If InputMode = InputModeItem.GBI And PJ.GBI(1, f) = 1 Then
                                FColorChange(SColor, New PosItem(f, 1), PJ, TB)
                            Else
                                If PJ.Syuketsu(1, f) = 1 Or PJ.Haino(1, f) = 1 Then FColorChange(SColor, New PosItem(f, 1), PJ, TB)
                            End If
                        End If

                    End If

                    PointA(1, f) = New Point(Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) - ((ReverseNo(z, c) - 1)), Py(z))

                ElseIf FoormatMode = 4 Then
                    ' Layout 4: four triangles share the centre (w2, h2) of a 3w by 2h box.
                    ' Example: w=20, h=36 gives a 60 by 72 box centred at (30, 36). Points are
                    ' relative to the polygon, which is placed at the site origin, and each
                    ' polygon repeats its first point to close.
                    For L As Integer = 1 To 4
                        Dim w2 As Integer = CInt(w * 1.5)
                        Dim h2 As Integer = h
                        ' The side a triangle occupies (1 left, 2 top, 3 right, 4 bottom) depends
                        ' on the zone, so the same position number appears on mirrored sides in
                        ' different zones.
                        Dim Position As Integer = GetPosition(z, L)

                        Pol(L, f) = New Polygon
                        BC.Children.Add(Pol(L, f))

                        PointB(4, L, f) = New Point(Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) - ((ReverseNo(z, c) - 1)), Py(z))
                        Canvas.SetTop(Pol(L, f), Py(z))
                        Canvas.SetLeft(Pol(L, f), Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) - ((ReverseNo(z, c) - 1)))

                        Pol(L, f).Stroke = LineColor
                        Pol(L, f).Fill = BK(f)

                        TB(L, f) = New TextBlock
                        With TB(L, f)
                            Dim fs As Integer = CInt((h / 36) * 14)
                            If fs > ((w / 20) * 14) Then fs = ((w / 20) * 14)
                            .FontSize = fs
                            .FontFamily = FindResource("GlobalFont")
                            .Width = w
                            .Height = h / 2
                            .TextAlignment = TextAlignment.Center
                            .Foreground = TxtColor

                            Select Case Position
                                Case 1
                                    PointB(0, L, f) = New Point(0, 0)
                                    PointB(1, L, f) = New Point(0, h2 * 2)
                                    PointB(2, L, f) = New Point(w2, h2)
                                    PointB(3, L, f) = New Point(0, 0)
                                    Canvas.SetTop(TB(L, f), Py(z) + ((h / 2) + ((h * 10) / 36)))
                                    Canvas.SetLeft(TB(L, f), Px(z) + (((ReverseNo(z, c) - 1) * 3) * w) - ((ReverseNo(z, c) - 1)) + (w * 0.25) - ((w * 3) / 20))
                                Case 2
                                    PointB(0, L, f) = New Point(0, 0)
                                    PointB(1, L, f) = New Point(w2 * 2, 0)
                                    PointB(2, L, f) = New Point(w2, h2)
                                    PointB(3, L, f) = New Point(0, 0)
                                    Canvas.SetTop(TB(L, f), Py(z) + ((h * 4) / 36))
                                    Canvas.SetLeft(TB(L, f), Px(z) + (((ReverseNo(z, c) - 1) * 3) * w) - ((ReverseNo(z, c) - 1)) + w)
                                Case 3
                                    PointB(0, L, f) = New Point(w2, h2)
                                    PointB(1, L, f) = New Point(w2 * 2, 0)
                                    PointB(2, L, f) = New Point(w2 * 2, h2 * 2)
                                    PointB(3, L, f) = New Point(w2, h2)
                                    Canvas.SetTop(TB(L, f), Py(z) + ((0.5) * h) + ((h * 10) / 36))
                                    Canvas.SetLeft(TB(L, f), Px(z) + (((ReverseNo(z, c) - 1) * 3) * w) - ((ReverseNo(z, c) - 1)) + (1.75 * w) + ((w * 3) / 20))
                                Case 4
                                    PointB(0, L, f) = New Point(0, h2 * 2)
                                    PointB(1, L, f) = New Point(w2 * 2, h2 * 2)
                                    PointB(2, L, f) = New Point(w2, h2)
                                    PointB(3, L, f) = New Point(0, h2 * 2)
                                    Canvas.SetTop(TB(L, f), Py(z) + h + ((h * 12) / 36))
                                    Canvas.SetLeft(TB(L, f), Px(z) + (((ReverseNo(z, c) - 1) * 3) * w) - ((ReverseNo(z, c) - 1)) + w)
                            End Select

                            Pol(L, f).Points.Add(PointB(0, L, f))
                            Pol(L, f).Points.Add(PointB(1, L, f))
                            Pol(L, f).Points.Add(PointB(2, L, f))
                            Pol(L, f).Points.Add(PointB(3, L, f))
                            Pol(L, f).Tag = New PosItem(f, L)

                            ' Rec has no slot in this layout, so ColorChange paints the triangle.
                            If PJ.Kensashi(f) < 3 And HikakuMode = True Then CheckColor(New PosItem(f, L), PJ, PJ2, Rec, Pol)

                            ' Only this triangle is blanked here; each of the four passes repeats
                            ' the same check for its own position.
                            If PJ.Kensashi(f) = 3 Then
                                .Text = ""
                                Pol(L, f).Fill = KesonColor
                                IsKeson(L, f) = True
                            Else
                                If InputMode = InputModeItem.Pocket Or InputMode = InputModeItem.Haino Or InputMode = InputModeItem.Syuketsu Or InputMode = InputModeItem.GBI Then
                                    If InputMode = InputModeItem.Pocket Or BS.PocketSHHyojiValue Then
                                        .Text = PJ.Pocket(L, f)
                                    End If
                                ElseIf InputMode = InputModeItem.Taisyuku Then
                                    .Text = PJ.Taisyuku(f)
                                ElseIf InputMode = InputModeItem.AL Then
                                    .Text = PJ.AL(L, f)
                                ElseIf InputMode = InputModeItem.Fuchaku Then
                                    .Text = PJ.Fuchaku(f)
                                End If

                                ' Unlike layouts 1 and 6, this flag check runs whatever the input
                                ' mode is.
                                If InputMode = InputModeItem.GBI And PJ.GBI(L, f) = 1 Then
                                    FColorChange(SColor, New PosItem(f, L), PJ, TB)
                                Else
                                    If PJ.Syuketsu(L, f) = 1 Or PJ.Haino(L, f) = 1 Then FColorChange(SColor, New PosItem(f, L), PJ, TB)
                                End If
                            End If

                            .Tag = New PosItem(f, L)
                            BC.Children.Add(TB(L, f))
                        End With
                    Next
                Else
                    ' Layout 6: six w by h rectangles in a 3 by 2 grid. GetHPosition gives the
                    ' column (0 to 2) and GetVPosition the row (0 or 1) for each position in the
                    ' zone. Subtracting HPosition - 1 and VPosition overlaps adjacent borders by 1
                    ' pixel. Example: zone 1, position 5 sits in column 1, row 1.
                    For L As Integer = 1 To 6
                        Dim HPosition As Integer = GetHPosition(z, L)
                        Dim VPosition As Integer = GetVPosition(z, L)

                        Rec(L, f) = New Rectangle
                        With Rec(L, f)
                            .Width = w
                            .Height = h

                            Canvas.SetTop(Rec(L, f), Py(z) + (h * VPosition) - VPosition)
                            Canvas.SetLeft(Rec(L, f), Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) + (w * HPosition) - ((HPosition - 1)) - ((ReverseNo(z, c) - 1) * 3) + ((ReverseNo(z, c) - 1)))

                            .Stroke = LineColor
                            .StrokeThickness = 1
                            .Fill = BK(f)

                            .Tag = New PosItem(f, L)

                            BC.Children.Add(Rec(L, f))

                            TB(L, f) = New TextBlock

                            With TB(L, f)
                                Dim fs As Integer = CInt((h / 36) * 14)
                                If fs > ((w / 20) * 14) Then fs = ((w / 20) * 14)
                                .FontSize = fs

                                .FontFamily = FindResource("GlobalFont")

                                .Foreground = TxtColor
                                Canvas.SetLeft(TB(L, f), Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) + (w * HPosition) - ((HPosition - 1)) - ((ReverseNo(z, c) - 1) * 3) + ((ReverseNo(z, c) - 1)))
                                .Width = w
                                .TextAlignment = TextAlignment.Center
                                .Tag = Rec(L, f).Tag
                                .Height = h / 2
                                ' Centres the text vertically within its row by subtracting half
                                ' the font size from the row's midpoint.
                                Canvas.SetTop(TB(L, f), Py(z) + (h * (VPosition + 0.5)) - (TB(L, f).FontSize / 2))
                                PointA(L, f) = New Point(Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) + (w * HPosition) - ((HPosition - 1)) - ((ReverseNo(z, c) - 1) * 3) + ((ReverseNo(z, c) - 1)), Py(z) + (h * VPosition) - VPosition)
                                BC.Children.Add(TB(L, f))

                                ' Rec is filled here and Pol stays empty, so ColorChange paints
                                ' the rectangle.
                                If PJ.Kensashi(f) < 3 And HikakuMode = True Then CheckColor(New PosItem(f, L), PJ, PJ2, Rec, Pol)

                                If PJ.Kensashi(f) = 3 Then
                                    .Text = ""
                                    Rec(L, f).Fill = KesonColor
                                    IsKeson(L, f) = True
                                Else
                                    ' In Furcation mode with the Normal setting, only the (site,
                                    ' position) pairs listed below show values; every other cell
                                    ' is blanked and filled like a missing site. Example: site 14
                                    ' shows only positions 4 and 6, site 11 shows none. In any
                                    ' other Furcation setting every cell shows its value.
                                    If InputMode = InputModeItem.Furcation Then
                                        If BS.PocketFurcationMode = PocketFurcationEnum.Normal Then
                                            If Not (f = 14 And L = 4 Or _
                                            f = 14 And L = 6 Or _
                                            f = 16 And L = 2 Or _
                                            f = 16 And L = 4 Or _
                                            f = 16 And L = 6 Or _
                                            f = 17 And L = 2 Or _
                                            f = 17 And L = 4 Or _
                                            f = 17 And L = 6 Or _
                                            f = 18 And L = 2 Or _
                                            f = 18 And L = 4 Or _
                                            f = 18 And L = 6 Or _
                                            f = 24 And L = 4 Or _
                                            f = 24 And L = 6 Or _
                                            f = 26 And L = 2 Or _
                                            f = 26 And L = 4 Or _
                                            f = 26 And L = 6 Or _
                                            f = 27 And L = 2 Or _
                                            f = 27 And L = 4 Or _
                                            f = 27 And L = 6 Or _
                                            f = 28 And L = 2 Or _
                                            f = 28 And L = 4 Or _
                                            f = 28 And L = 6 Or _
                                            f = 36 And L = 2 Or _
                                            f = 36 And L = 5 Or _
                                            f = 37 And L = 2 Or _
                                            f = 37 And L = 5 Or _
                                            f = 38 And L = 2 Or _
                                            f = 38 And L = 5 Or _
                                            f = 46 And L = 2 Or _
                                            f = 46 And L = 5 Or _
                                            f = 47 And L = 2 Or _
                                            f = 47 And L = 5 Or _
                                            f = 48 And L = 2 Or _
                                            f = 48 And L = 5) Then
                                                .Text = ""
                                                Rec(L, f).Fill = KesonColor
                                                IsKeson(L, f) = True
                                            End If
                                        End If

                                        ' IsKeson gates the text so cells blanked by the list
                                        ' above stay empty.
                                        If IsKeson(L, f) = False Then .Text = PJ.Furcation(L, f)
                                    Else
                                        If InputMode = InputModeItem.Pocket Or InputMode = InputModeItem.Haino Or InputMode = InputModeItem.Syuketsu Or InputMode = InputModeItem.GBI Then
                                            If InputMode = InputModeItem.Pocket Or BS.PocketSHHyojiValue Then
                                                .Text = PJ.Pocket(L, f)
                                            End If
                                        ElseIf InputMode = InputModeItem.Taisyuku Then
                                            .Text = PJ.Taisyuku(f)
                                        ElseIf InputMode = InputModeItem.AL Then
                                            .Text = PJ.AL(L, f)
                                        ElseIf InputMode = InputModeItem.Fuchaku Then
                                            .Text = PJ.Fuchaku(f)
                                        End If

                                        If InputMode = InputModeItem.Pocket Or InputMode = InputModeItem.Haino Or InputMode = InputModeItem.Syuketsu Or InputMode = InputModeItem.GBI Then
                                            If InputMode = InputModeItem.GBI And PJ.GBI(L, f) = 1 Then
                                                FColorChange(SColor, New PosItem(f, L), PJ, TB)
                                            Else
                                                If PJ.Syuketsu(L, f) = 1 Or PJ.Haino(L, f) = 1 Then FColorChange(SColor, New PosItem(f, L), PJ, TB)
                                            End If
                                        End If

                                    End If
                                End If

                            End With
                        End With
                    Next
                End If

                ' Label for each site: Kensashi 1 shows the full-width column digit, 2 shows the
                ' full-width letter for the column (empty for columns 6 to 8), and 3 shows the
                ' digit with a separate lighter brush. Any other value leaves the label empty.
                TBK(f) = New TextBlock

                Select Case PJ.Kensashi(f)
                    Case 1
                        TBK(f).Text = ChangeWide(c)
                        TBK(f).Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333"))
                    Case 2
                        TBK(f).Text = ChangeNyushi(c)
                        TBK(f).Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333"))
                    Case 3
                        TBK(f).Text = ChangeWide(c)
                        TBK(f).Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#AAA"))
                End Select

                Dim fs2 As Integer = CInt((h / 36) * 14)
                If fs2 > ((w / 20) * 14) Then fs2 = ((w / 20) * 14)
                TBK(f).FontSize = fs2
                TBK(f).FontFamily = FindResource("GlobalFont")

                TBK(f).TextAlignment = TextAlignment.Center
                TBK(f).Width = w * 3

                BC.Children.Add(TBK(f))

                ' Labels sit along the horizontal separator: lower zones just below it, upper
                ' zones raised by the font size plus 5 pixels.
                If z > 2 Then
                    Canvas.SetTop(TBK(f), Py(1) + (h * 2.75))
                Else
                    Canvas.SetTop(TBK(f), Py(1) + (h * 2.75) - TBK(f).FontSize - 5)
                End If

                If PJ.PMode = PocketModeEnum.Mode1 Or PJ.PMode = PocketModeEnum.Mode4 Then
                    Canvas.SetLeft(TBK(f), Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) - ReverseNo(z, c) - 1)
                Else
                    Canvas.SetLeft(TBK(f), Px(z) + (((ReverseNo(z, c) - 1) * w) * 3) - ((ReverseNo(z, c) - 1) * 3))
                End If

            Next
        Next

    End Sub

    ''' <summary>
    ''' With PocketBloodBui, the flag belongs to one position, so only that text is recoloured.
    ''' Otherwise it belongs to the whole site, so text slots 1 to 6 are recoloured where they
    ''' exist.
    ''' </summary>
    Private Sub FColorChange(ByVal Color As Brush, ByVal P As PosItem, ByVal PJ As PocketItem, ByVal TB(,) As TextBlock)
        If PJ.BMode = PocketBloodModeEnum.PocketBloodBui Then
            If TB(P.Pos, P.sNo) IsNot Nothing Then TB(P.Pos, P.sNo).Foreground = Color
        Else
            For i As Integer = 1 To 6
                If TB(i, P.sNo) IsNot Nothing Then TB(i, P.sNo).Foreground = Color
            Next
        End If
    End Sub
    ''' <summary>
    ''' Works out two candidate fills for one cell: trP from the Pocket difference and trS from a
    ''' change in the combined Syuketsu/Haino flag. BS.PocketHikakuModePyFlg decides which wins,
    ''' then the fill is applied through ColorChange.
    ''' </summary>
    Private Sub CheckColor(ByVal P As PosItem, ByVal PJ1 As PocketItem, ByVal PJ2 As PocketItem, ByVal Rec(,) As Rectangle, ByVal Pol(,) As Polygon)
        Dim trB As Brush = Nothing
        Dim trP As Brush = Nothing
        Dim trS As Brush = Nothing

        ' Skipped when the comparison site has Kensashi 3 or PJ2.OnlyB is set.
        If bPocket = True And PJ2.OnlyB = False And PJ2.Kensashi(P.sNo) < 3 Then
            ' Threshold example with value 2: PJ1=5, PJ2=3 gives 5 > 4, red; PJ1=4, PJ2=3 gives no
            ' fill; PJ1=3, PJ2=5 gives 2 > 1, blue. With threshold 1, any difference is coloured.
            If PJ1.Pocket(P.Pos, P.sNo) > (PJ2.Pocket(P.Pos, P.sNo) + PocketKijyunchi - 1) Then
                trP = RColor
            ElseIf PJ2.Pocket(P.Pos, P.sNo) - PJ1.Pocket(P.Pos, P.sNo) > (PocketKijyunchi - 1) Then
                trP = BColor
            End If
        End If

        If bSyuketsu = True And PJ2.Kensashi(P.sNo) < 3 Then
            Dim Syuketsu1 As Integer = 0
            Dim Syuketsu2 As Integer = 0

            ' A cell counts as flagged when Syuketsu or Haino is 1. Each record's own BMode
            ' decides whether the flag is read per position or from position 1 of the site, so the
            ' two records may be read differently.
            If PJ1.BMode = PocketBloodModeEnum.PocketBloodBui Then
                If PJ1.Syuketsu(P.Pos, P.sNo) = 1 Then Syuketsu1 = 1
                If PJ1.Haino(P.Pos, P.sNo) = 1 Then Syuketsu1 = 1
            Else
                If PJ1.Syuketsu(1, P.sNo) = 1 Then Syuketsu1 = 1
                If PJ1.Haino(1, P.sNo) = 1 Then Syuketsu1 = 1
            End If

            If PJ2.BMode = PocketBloodModeEnum.PocketBloodBui Then
                If PJ2.Syuketsu(P.Pos, P.sNo) = 1 Then Syuketsu2 = 1
                If PJ2.Haino(P.Pos, P.sNo) = 1 Then Syuketsu2 = 1
            Else
                If PJ2.Syuketsu(1, P.sNo) = 1 Then Syuketsu2 = 1
                If PJ2.Haino(1, P.sNo) = 1 Then Syuketsu2 = 1
            End If


            ' A flag set only in PJ1 gives RColor, and a flag set only in PJ2 gives BColor;
            ' matching flags give no fill.
            If Syuketsu1 <> Syuketsu2 Then
                If Syuketsu1 = 0 Then
                    trS = BColor
                Else
                    trS = RColor
                End If
            End If
        End If

        ' When both candidates exist, the Pocket colour wins if PocketHikakuModePyFlg is True and
        ' the flag colour wins otherwise; a single candidate is used either way.
        If BS.PocketHikakuModePyFlg = True Then
            If trP Is Nothing Then
                If trS IsNot Nothing Then
                    trB = trS
                End If
            Else
                trB = trP
            End If
        Else
            If trS Is Nothing Then
                If trP IsNot Nothing Then
                    trB = trP
                End If
            Else
                trB = trS
            End If
        End If

        If trB IsNot Nothing Then ColorChange(trB, P, Rec, Pol)
    End Sub

    ''' <summary>
    ''' Paints whichever shape exists at the position; Pol is only indexed below 5 because its first
    ''' dimension stops at 4.
    ''' </summary>
    Private Sub ColorChange(ByVal Color As Brush, ByVal P As PosItem, ByVal Rec(,) As Rectangle, ByVal Pol(,) As Polygon)
        If Rec(P.Pos, P.sNo) IsNot Nothing Then Rec(P.Pos, P.sNo).Fill = Color
        If P.Pos < 5 Then
            If Pol(P.Pos, P.sNo) IsNot Nothing Then Pol(P.Pos, P.sNo).Fill = Color
        End If
    End Sub

    ''' <summary>
    ''' Mirrors columns in zones 1 and 4 (8 down to 1), so column 1 of the left half sits next to
    ''' the vertical separator; zones 2 and 3 keep their order. A column outside 1 to 8 gives 0.
    ''' </summary>
    Private Function ReverseNo(ByVal Mode As Integer, ByVal No As Integer) As Integer
        If Mode = 1 Or Mode = 4 Then
            Select Case No
                Case 1 : Return 8
                Case 2 : Return 7
                Case 3 : Return 6
                Case 4 : Return 5
                Case 5 : Return 4
                Case 6 : Return 3
                Case 7 : Return 2
                Case 8 : Return 1
                Case Else : Return 0
            End Select
        Else
            Return No
        End If
    End Function
    ''' <summary>
    ''' Column within a layout-6 site: left-half zones place positions 1-3 and 4-6 left to right (0,
    ''' 1, 2), right-half zones right to left. Any other input gives 0.
    ''' </summary>
    Private Function GetHPosition(ByVal Mode As Integer, ByVal No As Integer) As Integer
        If Mode = 1 Or Mode = 4 Then
            Select Case No
                Case 1 : Return 0
                Case 2 : Return 1
                Case 3 : Return 2
                Case 4 : Return 0
                Case 5 : Return 1
                Case 6 : Return 2
            End Select
        ElseIf Mode = 2 Or Mode = 3 Then
            Select Case No
                Case 1 : Return 2
                Case 2 : Return 1
                Case 3 : Return 0
                Case 4 : Return 2
                Case 5 : Return 1
                Case 6 : Return 0
            End Select
        End If

        Return 0
    End Function
    ''' <summary>
    ''' Triangle side for each position in layout 4, mirrored per zone; zone 1 uses the position
    ''' number as is, and unmatched input falls back to side 1.
    ''' </summary>
    Private Function GetPosition(ByVal Mode As Integer, ByVal No As Integer) As Integer
        Select Case Mode
            Case 1 : Return No
            Case 2
                Select Case No
                    Case 1 : Return 3
                    Case 2 : Return 2
                    Case 3 : Return 1
                    Case 4 : Return 4
                End Select
            Case 3
                Select Case No
                    Case 1 : Return 3
                    Case 2 : Return 4
                    Case 3 : Return 1
                    Case 4 : Return 2
                End Select
            Case 4
                Select Case No
                    Case 1 : Return 1
                    Case 2 : Return 4
                    Case 3 : Return 3
                    Case 4 : Return 2
                End Select
        End Select

        Return 1
    End Function
    ''' <summary>
    ''' Row within a layout-6 site: upper zones put positions 1 to 3 on row 0 and lower zones on row
    ''' 1, so positions 1 to 3 are always on the row farther from the horizontal separator.
    ''' </summary>
    Private Function GetVPosition(ByVal Mode As Integer, ByVal No As Integer) As Integer
        If Mode = 1 Or Mode = 2 Then
            Select Case No
                Case 1 : Return 0
                Case 2 : Return 0
                Case 3 : Return 0
                Case 4 : Return 1
                Case 5 : Return 1
                Case 6 : Return 1
            End Select
        ElseIf Mode = 3 Or Mode = 4 Then
            Select Case No
                Case 1 : Return 1
                Case 2 : Return 1
                Case 3 : Return 1
                Case 4 : Return 0
                Case 5 : Return 0
                Case 6 : Return 0
            End Select
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Converts 1 to 8 into full-width digits for the site labels; any other value gives an empty
    ''' string.
    ''' </summary>
    Private Function ChangeWide(ByVal No As Object) As String
        Select Case No
            Case 1 : Return "１"
            Case 2 : Return "２"
            Case 3 : Return "３"
            Case 4 : Return "４"
            Case 5 : Return "５"
            Case 6 : Return "６"
            Case 7 : Return "７"
            Case 8 : Return "８"
        End Select
        Return ""
    End Function
    ''' <summary>
    ''' Converts 1 to 5 into full-width letters for Kensashi 2 labels; any other value, such as
    ''' columns 6 to 8, gives an empty string.
    ''' </summary>
    Private Function ChangeNyushi(ByVal No As Object) As String
        Select Case No
            Case 1 : Return "Ａ"
            Case 2 : Return "Ｂ"
            Case 3 : Return "Ｃ"
            Case 4 : Return "Ｄ"
            Case 5 : Return "Ｅ"
        End Select
        Return ""
    End Function
    ''' <summary>
    ''' Offers every PL date earlier than PJ1 with the same PMode, newest first. After a confirmed
    ''' choice, PJ2 becomes the first PL item with that date (the lookup does not filter by PMode),
    ''' is loaded through OpenPocketData, and both canvases are redrawn.
    ''' </summary>
    Private Sub CmdData_Click(sender As Object, e As RoutedEventArgs) Handles CmdData.Click
        Dim CD As New WinDateSelect
        CD.Owner = Me

        For Each c As PocketItem In (From p As PocketItem In PL Where p.PMode = PJ1.PMode And p.Kensabi < PJ1.Kensabi Order By p.Kensabi Descending)
            CD.Add(c.Kensabi)
        Next

        If CD.ShowDialog() = True Then
            PJ2 = (From c As PocketItem In PL Where c.Kensabi = CDate(CD.SelectedDate)).FirstOrDefault
            tDate.Text = PJ2.Kensabi.ToString("yyyy/MM/dd")
            PJ2 = OpenPocketData(PJ2, KI)
            tK2.Text = "検査日：" & PJ2.Kensabi.ToString("yyyy/MM/dd")

            SetCanvas(C1, PJ1, PJ2, True)
            SetCanvas(C2, PJ2, Nothing, False)
        End If
    End Sub


    ''' <summary>
    ''' Cell sizes come from the canvases' actual size, so any resize redraws both sides.
    ''' </summary>
    Private Sub WinHikaku_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        SetCanvas(C1, PJ1, PJ2, True)
        SetCanvas(C2, PJ2, Nothing, False)
    End Sub

    ''' <summary>
    ''' Shared by CmdP and CmdS and told apart by button name: flips the matching comparison switch,
    ''' restores the shared ControlGradientBrush resource when it is off, and redraws.
    ''' </summary>
    Private Sub CmdP_Click(sender As Object, e As RoutedEventArgs) Handles CmdP.Click, CmdS.Click
        Dim lC As Button = CType(sender, Button)
        Dim sb2 = New SolidColorBrush(ColorConverter.ConvertFromString("#316497"))

        Select Case lC.Name
            Case "CmdP"
                bPocket = Not bPocket
                If Me.bPocket = True Then
                    Dim b As Border = CmdP.Template.FindName("B", CmdP)
                    b.Background = sb2
                Else
                    Dim b As Border = CmdP.Template.FindName("B", CmdP)
                    b.Background = FindResource("ControlGradientBrush")
                End If
            Case "CmdS"
                bSyuketsu = Not bSyuketsu
                If Me.bSyuketsu = True Then
                    Dim b As Border = CmdS.Template.FindName("B", CmdS)
                    b.Background = sb2
                Else
                    Dim b As Border = CmdS.Template.FindName("B", CmdS)
                    b.Background = FindResource("ControlGradientBrush")
                End If
        End Select

        SetCanvas(C1, PJ1, PJ2, True)
        SetCanvas(C2, PJ2, Nothing, False)
    End Sub

    ''' <summary>
    ''' Sets the threshold from the clicked button and highlights exactly one of Cmd1/Cmd2 before
    ''' redrawing.
    ''' </summary>
    Private Sub Cmd1_Click(sender As Object, e As RoutedEventArgs) Handles Cmd1.Click, Cmd2.Click
        Dim lC As Button = CType(sender, Button)
        Dim sb2 = New SolidColorBrush(ColorConverter.ConvertFromString("#316497"))

        Select Case lC.Name
            Case "Cmd1"
                PocketKijyunchi = 1
            Case "Cmd2"
                PocketKijyunchi = 2

        End Select

        If PocketKijyunchi = 1 Then
            Dim b As Border = Cmd1.Template.FindName("B", Cmd1)
            b.Background = sb2
            b = Cmd2.Template.FindName("B", Cmd2)
            b.Background = FindResource("ControlGradientBrush")
        Else
            Dim b As Border = Cmd1.Template.FindName("B", Cmd1)
            b.Background = FindResource("ControlGradientBrush")
            b = Cmd2.Template.FindName("B", Cmd2)
            b.Background = sb2
        End If

        SetCanvas(C1, PJ1, PJ2, True)
        SetCanvas(C2, PJ2, Nothing, False)
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Hands the current records, lists and settings to the print window. The cast of Owner
    ''' requires this window to be owned by a MainWindow or to have no owner.
    ''' </summary>
    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click

        Dim chkData As New WinPrint2
        With chkData
            .Owner = Me
            .KI = Me.KI
            .MWindow = CType(Me.Owner, MainWindow)
            .HWindow = Me
            .BikoM = Me.BikoM
            .Lst = Me.PL
            .gr = Me.gr
            .BS = Me.BS
            .UI = Me.UI
            .PL.Initialize(gr, BS, GetType(PPPrint), "Pocket2", "")
            .pj1 = Me.PJ1
            .pj2 = Me.PJ2
            .ShowDialog()

        End With
    End Sub

    ''' <summary>
    ''' Identifies a cell by site key (sNo) and position (Pos); shapes carry one as their Tag, and
    ''' CheckColor, ColorChange and FColorChange use it to index the shape arrays.
    ''' </summary>
    Private Class PosItem
        Public Property sNo As Integer
        Public Property Pos As Integer

        Public Sub New(ByVal sNo As Integer, ByVal Pos As Integer)
            Me.sNo = sNo
            Me.Pos = Pos
        End Sub

        ''' <summary>
        ''' Two-digit site key followed by the position, e.g. (11, 3) gives "113" and (5, 2) gives
        ''' "052".
        ''' </summary>
        Public Function ToStr() As String
            Return String.Format("{0:D2}", sNo) & Pos
        End Function
    End Class
End Class
