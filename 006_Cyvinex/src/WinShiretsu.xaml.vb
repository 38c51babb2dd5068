' Lets the user mark positions on a chart of toggle buttons laid out as four groups of eight. It
' then draws the marked labels into a PNG divided into quadrants by lines, saves the PNG in a
' folder derived from KI.KaruteNo, and returns the file path plus a string of per-position states.
' Each button keeps a cycle state (0–3) in its DataContext and its visible label in Tag. SetB is
' the one place that advances or resets that state, and every click handler, bulk select and clear
' goes through it. On OK, groups outside the chosen layout (PosMode) are cleared and the states
' are copied into SA/SB. GetShibanString then builds one text per group in the chosen style
' (StringMode), and that text is measured, drawn and saved; gr must be set before the window loads
' and KI before OK is pressed.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports BaseSetting
Public Class WinShiretsu
    ''' <summary>
    ''' Font size in points, used both to measure and to draw the labels; CmdFont can replace it
    ''' through WinFont.
    ''' </summary>
    Public Property ShishikiFontSize As Integer = 14
    ''' <summary>
    ''' Full path of the PNG written by CmdOK_Click, assigned just before the image is saved.
    ''' </summary>
    Public Property FileName As String
    ''' <summary>
    ''' Receives the concatenated button states after OK; CmdOK_Click appends to whatever this
    ''' already holds rather than replacing it.
    ''' </summary>
    Public Property Shishiki As String
    ''' <summary>
    ''' KI.KaruteNo selects the folder the image is saved in, so this must be assigned before OK is
    ''' pressed.
    ''' </summary>
    Public Property KI As KanjyaItem = Nothing
    ''' <summary>
    ''' Used for the folder lookup and for reading and writing the saved text style through regkey2;
    ''' must be assigned before the window loads, because Loaded reads from it.
    ''' </summary>
    Public Property gr As GlobalRegistry = Nothing
    Public Property BS As BaseSettingInfo = Nothing
    ''' <summary>
    ''' Label per position, indexed group*10+position (11–18, 21–28, 31–38, 41–48); an empty string
    ''' means the button is in state 0. The other indices are never read.
    ''' </summary>
    Private SA(50) As String
    ''' <summary>
    ''' Cycle state per position with the same indexing as SA; unused indices stay 0 and still
    ''' appear as 0 in the Shishiki string.
    ''' </summary>
    Private SB(50) As Integer
    ''' <summary>
    ''' Text style set by C1–C3: 1 lists every position and fills gaps with full-width blanks, 2
    ''' lists only marked positions, and any other value (3, or 0 when the stored setting was not
    ''' 1–3) writes only the first and last marked label joined by ～.
    ''' </summary>
    Private StringMode As Integer = 0
    ''' <summary>
    ''' Layout set by T1–T7: 1 shows all four groups in a 2×2 grid, 2 shows groups 1 and 2 side by
    ''' side, 3 shows groups 4 and 3 side by side, and 4–7 each show a single group (1, 2, 3, 4
    ''' respectively).
    ''' </summary>
    Private PosMode As Integer = 0
    ''' <summary>
    ''' Per-group text built by GetShibanString, indices 1–4; index 0 is unused.
    ''' </summary>
    Private ShiString(4) As String
    ''' <summary>
    ''' While a button's DataContext is still Nothing, SetB with clear False initializes it to state
    ''' 0 with its full-width digit as Tag; the last digit of each button name is the position value
    ''' passed.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        SetB(B11, 1, False)
        SetB(B12, 2, False)
        SetB(B13, 3, False)
        SetB(B14, 4, False)
        SetB(B15, 5, False)
        SetB(B16, 6, False)
        SetB(B17, 7, False)
        SetB(B18, 8, False)
        SetB(B21, 1, False)
        SetB(B22, 2, False)
        SetB(B23, 3, False)
        SetB(B24, 4, False)
        SetB(B25, 5, False)
        SetB(B26, 6, False)
        SetB(B27, 7, False)
        SetB(B28, 8, False)
        SetB(B31, 1, False)
        SetB(B32, 2, False)
        SetB(B33, 3, False)
        SetB(B34, 4, False)
        SetB(B35, 5, False)
        SetB(B36, 6, False)
        SetB(B37, 7, False)
        SetB(B38, 8, False)
        SetB(B41, 1, False)
        SetB(B42, 2, False)
        SetB(B43, 3, False)
        SetB(B44, 4, False)
        SetB(B45, 5, False)
        SetB(B46, 6, False)
        SetB(B47, 7, False)
        SetB(B48, 8, False)
    End Sub
    ''' <summary>
    ''' All 32 chart buttons share this handler; the last digit of the button name gives the
    ''' position 1–8, and SetB advances that button one step. SetB also overwrites IsChecked, so the
    ''' toggle's own checked change is replaced by the value the state dictates.
    ''' </summary>
    Private Sub B_Click(sender As Object, e As RoutedEventArgs) Handles B18.Click, B17.Click, B16.Click, B15.Click, B14.Click, B13.Click, B12.Click, B11.Click, _
        B21.Click, B22.Click, B23.Click, B24.Click, B25.Click, B26.Click, B27.Click, B28.Click, _
        B31.Click, B32.Click, B33.Click, B34.Click, B35.Click, B36.Click, B37.Click, B38.Click, _
        B48.Click, B47.Click, B46.Click, B45.Click, B44.Click, B43.Click, B42.Click, B41.Click
        Dim button As ToggleButton = sender
        If button Is B11 Or button Is B21 Or button Is B31 Or button Is B41 Then
            SetB(button, 1, False)
        ElseIf button Is B12 Or button Is B22 Or button Is B32 Or button Is B42 Then
            SetB(button, 2, False)
        ElseIf button Is B13 Or button Is B23 Or button Is B33 Or button Is B43 Then
            SetB(button, 3, False)
        ElseIf button Is B14 Or button Is B24 Or button Is B34 Or button Is B44 Then
            SetB(button, 4, False)
        ElseIf button Is B15 Or button Is B25 Or button Is B35 Or button Is B45 Then
            SetB(button, 5, False)
        ElseIf button Is B16 Or button Is B26 Or button Is B36 Or button Is B46 Then
            SetB(button, 6, False)
        ElseIf button Is B17 Or button Is B27 Or button Is B37 Or button Is B47 Then
            SetB(button, 7, False)
        ElseIf button Is B18 Or button Is B28 Or button Is B38 Or button Is B48 Then
            SetB(button, 8, False)
        End If
    End Sub
    ''' <summary>
    ''' Advances a button through its cycle, keeping the state in DataContext and the label in Tag:
    ''' 0 (unchecked, full-width digit) → 1 (checked, full-width digit) → 2 (checked, circled digit)
    ''' → 3 (checked, full-width letter) → 0. Positions 6–8 have no letter, so from state 2 they
    ''' wrap straight to 0, and clear forces state 0 from any state. Example: position 4 clicked
    ''' four times from state 0 shows ４, ④, Ｄ, then unchecked ４.
    ''' </summary>
    Private Sub SetB(b As ToggleButton, value As Integer, Optional clear As Boolean = False)
        If clear Then
            b.DataContext = 0
            b.IsChecked = False
            ' StrConv with Wide turns the number into its full-width form, e.g. 3 becomes ３.
            b.Tag = StrConv(value, VbStrConv.Wide)
        ElseIf b.DataContext Is Nothing Then
            b.DataContext = 0
            b.IsChecked = False
            b.Tag = StrConv(value, VbStrConv.Wide)
        ElseIf b.DataContext = 0 Then
            b.DataContext = 1
            b.IsChecked = True
            b.Tag = StrConv(value, VbStrConv.Wide)
        ElseIf b.DataContext = 1 Then
            b.DataContext = 2
            b.IsChecked = True
            b.Tag = EllipseString(value)
        ElseIf b.DataContext = 2 Then
            If value < 6 Then
                b.DataContext = 3
                b.IsChecked = True
                b.Tag = NyushiString(value)
            Else
                b.DataContext = 0
                b.IsChecked = False
                b.Tag = StrConv(value, VbStrConv.Wide)
            End If
        Else
            b.DataContext = 0
            b.IsChecked = False
            b.Tag = StrConv(value, VbStrConv.Wide)
        End If
    End Sub
    ''' <summary>
    ''' Circled-digit label for state 2; values outside 1–8 give an empty string, which GetHaString
    ''' would then report the same way as an unmarked position.
    ''' </summary>
    Private Function EllipseString(V As Integer) As String
        Select Case V
            Case 1
                EllipseString = "①"
            Case 2
                EllipseString = "②"
            Case 3
                EllipseString = "③"
            Case 4
                EllipseString = "④"
            Case 5
                EllipseString = "⑤"
            Case 6
                EllipseString = "⑥"
            Case 7
                EllipseString = "⑦"
            Case 8
                EllipseString = "⑧"
            Case Else
                EllipseString = ""
        End Select
    End Function
    ''' <summary>
    ''' Letter label for state 3, defined for 1–5 only; SetB never reaches state 3 for larger
    ''' values.
    ''' </summary>
    Private Function NyushiString(V As Integer) As String
        Select Case V
            Case 1
                NyushiString = "Ａ"
            Case 2
                NyushiString = "Ｂ"
            Case 3
                NyushiString = "Ｃ"
            Case 4
                NyushiString = "Ｄ"
            Case 5
                NyushiString = "Ｅ"
            Case Else
                NyushiString = ""
        End Select
    End Function
    ''' <summary>
    ''' Bulk-selects one group (B91 for group 1 through B94 for group 4). All eight buttons are
    ''' first forced to state 0, then positions 1–7 are advanced once. The group always ends with
    ''' 1–7 marked as plain digits and 8 unmarked, whatever the earlier states were.
    ''' </summary>
    Private Sub B9_Click(sender As Object, e As RoutedEventArgs) Handles B91.Click, B92.Click, B93.Click, B94.Click
        If sender Is B91 Then
            SetB(B11, 1, True)
            SetB(B12, 2, True)
            SetB(B13, 3, True)
            SetB(B14, 4, True)
            SetB(B15, 5, True)
            SetB(B16, 6, True)
            SetB(B17, 7, True)
            SetB(B18, 8, True)
            SetB(B11, 1, False)
            SetB(B12, 2, False)
            SetB(B13, 3, False)
            SetB(B14, 4, False)
            SetB(B15, 5, False)
            SetB(B16, 6, False)
            SetB(B17, 7, False)
        ElseIf sender Is B92 Then
            SetB(B21, 1, True)
            SetB(B22, 2, True)
            SetB(B23, 3, True)
            SetB(B24, 4, True)
            SetB(B25, 5, True)
            SetB(B26, 6, True)
            SetB(B27, 7, True)
            SetB(B28, 8, True)
            SetB(B21, 1, False)
            SetB(B22, 2, False)
            SetB(B23, 3, False)
            SetB(B24, 4, False)
            SetB(B25, 5, False)
            SetB(B26, 6, False)
            SetB(B27, 7, False)
        ElseIf sender Is B93 Then
            SetB(B31, 1, True)
            SetB(B32, 2, True)
            SetB(B33, 3, True)
            SetB(B34, 4, True)
            SetB(B35, 5, True)
            SetB(B36, 6, True)
            SetB(B37, 7, True)
            SetB(B38, 8, True)
            SetB(B31, 1, False)
            SetB(B32, 2, False)
            SetB(B33, 3, False)
            SetB(B34, 4, False)
            SetB(B35, 5, False)
            SetB(B36, 6, False)
            SetB(B37, 7, False)
        ElseIf sender Is B94 Then
            SetB(B41, 1, True)
            SetB(B42, 2, True)
            SetB(B43, 3, True)
            SetB(B44, 4, True)
            SetB(B45, 5, True)
            SetB(B46, 6, True)
            SetB(B47, 7, True)
            SetB(B48, 8, True)
            SetB(B41, 1, False)
            SetB(B42, 2, False)
            SetB(B43, 3, False)
            SetB(B44, 4, False)
            SetB(B45, 5, False)
            SetB(B46, 6, False)
            SetB(B47, 7, False)
        End If
    End Sub
    ''' <summary>
    ''' Resets all 32 buttons to state 0; PosMode and StringMode are left unchanged.
    ''' </summary>
    Private Sub CmdClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdClear.Click
        SetB(B11, 1, True)
        SetB(B12, 2, True)
        SetB(B13, 3, True)
        SetB(B14, 4, True)
        SetB(B15, 5, True)
        SetB(B16, 6, True)
        SetB(B17, 7, True)
        SetB(B18, 8, True)
        SetB(B21, 1, True)
        SetB(B22, 2, True)
        SetB(B23, 3, True)
        SetB(B24, 4, True)
        SetB(B25, 5, True)
        SetB(B26, 6, True)
        SetB(B27, 7, True)
        SetB(B28, 8, True)
        SetB(B31, 1, True)
        SetB(B32, 2, True)
        SetB(B33, 3, True)
        SetB(B34, 4, True)
        SetB(B35, 5, True)
        SetB(B36, 6, True)
        SetB(B37, 7, True)
        SetB(B38, 8, True)
        SetB(B41, 1, True)
        SetB(B42, 2, True)
        SetB(B43, 3, True)
        SetB(B44, 4, True)
        SetB(B45, 5, True)
        SetB(B46, 6, True)
        SetB(B47, 7, True)
        SetB(B48, 8, True)
    End Sub
    ''' <summary>
    ''' Order matters here. Groups outside the layout are cleared first, so SA/SB, the empty-group
    ''' check and the returned state string only contain positions the layout shows.
    ''' GetShibanStringArray must also run before GetShibanString, which reads SA. Every early Exit
    ''' Sub leaves DialogResult unset, so the window stays open.
    ''' </summary>
    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles CmdOK.Click
        '自動で書き込む場合、他の領域をクリアする
        If PosMode = 2 Then
            SetB(B31, 1, True)
            SetB(B32, 2, True)
            SetB(B33, 3, True)
            SetB(B34, 4, True)
            SetB(B35, 5, True)
            SetB(B36, 6, True)
            SetB(B37, 7, True)
            SetB(B38, 8, True)
            SetB(B41, 1, True)
            SetB(B42, 2, True)
            SetB(B43, 3, True)
            SetB(B44, 4, True)
            SetB(B45, 5, True)
            SetB(B46, 6, True)
            SetB(B47, 7, True)
            SetB(B48, 8, True)
        ElseIf PosMode = 3 Then
            SetB(B11, 1, True)
            SetB(B12, 2, True)
            SetB(B13, 3, True)
            SetB(B14, 4, True)
            SetB(B15, 5, True)
            SetB(B16, 6, True)
            SetB(B17, 7, True)
            SetB(B18, 8, True)
            SetB(B21, 1, True)
            SetB(B22, 2, True)
            SetB(B23, 3, True)
            SetB(B24, 4, True)
            SetB(B25, 5, True)
            SetB(B26, 6, True)
            SetB(B27, 7, True)
            SetB(B28, 8, True)
        ElseIf PosMode = 4 Then
            SetB(B21, 1, True)
            SetB(B22, 2, True)
            SetB(B23, 3, True)
            SetB(B24, 4, True)
            SetB(B25, 5, True)
            SetB(B26, 6, True)
            SetB(B27, 7, True)
            SetB(B28, 8, True)
            SetB(B31, 1, True)
            SetB(B32, 2, True)
            SetB(B33, 3, True)
            SetB(B34, 4, True)
            SetB(B35, 5, True)
            SetB(B36, 6, True)
            SetB(B37, 7, True)
            SetB(B38, 8, True)
            SetB(B41, 1, True)
            SetB(B42, 2, True)
            SetB(B43, 3, True)
            SetB(B44, 4, True)
            SetB(B45, 5, True)
            SetB(B46, 6, True)
            SetB(B47, 7, True)
            SetB(B48, 8, True)
        ElseIf PosMode = 5 Then
            SetB(B11, 1, True)
            SetB(B12, 2, True)
            SetB(B13, 3, True)
            SetB(B14, 4, True)
            SetB(B15, 5, True)
            SetB(B16, 6, True)
            SetB(B17, 7, True)
            SetB(B18, 8, True)
            SetB(B31, 1, True)
            SetB(B32, 2, True)
            SetB(B33, 3, True)
            SetB(B34, 4, True)
            SetB(B35, 5, True)
            SetB(B36, 6, True)
            SetB(B37, 7, True)
            SetB(B38, 8, True)
            SetB(B41, 1, True)
            SetB(B42, 2, True)
            SetB(B43, 3, True)
            SetB(B44, 4, True)
            SetB(B45, 5, True)
            SetB(B46, 6, True)
            SetB(B47, 7, True)
            SetB(B48, 8, True)
        ElseIf PosMode = 6 Then
            SetB(B11, 1, True)
            SetB(B12, 2, True)
            SetB(B13, 3, True)
            SetB(B14, 4, True)
            SetB(B15, 5, True)
            SetB(B16, 6, True)
            SetB(B17, 7, True)
            SetB(B18, 8, True)
            SetB(B21, 1, True)
            SetB(B22, 2, True)
            SetB(B23, 3, True)
            SetB(B24, 4, True)
            SetB(B25, 5, True)
            SetB(B26, 6, True)
            SetB(B27, 7, True)
            SetB(B28, 8, True)
            SetB(B41, 1, True)
            SetB(B42, 2, True)
            SetB(B43, 3, True)
            SetB(B44, 4, True)
            SetB(B45, 5, True)
            SetB(B46, 6, True)
            SetB(B47, 7, True)
            SetB(B48, 8, True)
        ElseIf PosMode = 7 Then
            SetB(B11, 1, True)
            SetB(B12, 2, True)
            SetB(B13, 3, True)
            SetB(B14, 4, True)
            SetB(B15, 5, True)
            SetB(B16, 6, True)
            SetB(B17, 7, True)
            SetB(B18, 8, True)
            SetB(B21, 1, True)
            SetB(B22, 2, True)
            SetB(B23, 3, True)
            SetB(B24, 4, True)
            SetB(B25, 5, True)
            SetB(B26, 6, True)
            SetB(B27, 7, True)
            SetB(B28, 8, True)
            SetB(B31, 1, True)
            SetB(B32, 2, True)
            SetB(B33, 3, True)
            SetB(B34, 4, True)
            SetB(B35, 5, True)
            SetB(B36, 6, True)
            SetB(B37, 7, True)
            SetB(B38, 8, True)
        End If
        GetShibanStringArray()
        GetShibanIntArray()
        '作成データがなければ返る
        Dim haFg(4) As Boolean
        ' haFg(i) becomes True as soon as group i has one marked position; index 0 is unused.
        For i = 1 To 4
            For n = 1 To 8
                If SA(i * 10 + n) <> "" Then
                    haFg(i) = True
                    Exit For
                End If
            Next
        Next
        Dim er As Boolean = False
        ' A layout fails when none of the groups it shows is marked: PosMode 1 needs any group, 2
        ' needs group 1 or 2, 3 needs group 3 or 4, and 4–7 need their single group.
        If PosMode = 1 Then
            If haFg(1) = False And haFg(2) = False And haFg(3) = False And haFg(4) = False Then
                er = True
            End If
        ElseIf PosMode = 2 Then
            If haFg(1) = False And haFg(2) = False Then
                er = True
            End If
        ElseIf PosMode = 3 Then
            If haFg(3) = False And haFg(4) = False Then
                er = True
            End If
        ElseIf PosMode = 4 Then
            If haFg(1) = False Then
                er = True
            End If
        ElseIf PosMode = 5 Then
            If haFg(2) = False Then
                er = True
            End If
        ElseIf PosMode = 6 Then
            If haFg(3) = False Then
                er = True
            End If
        ElseIf PosMode = 7 Then
            If haFg(4) = False Then
                er = True
            End If
        End If
        ' The message asks the user to pick a region, or says the chosen layout has no marked
        ' part.
        If er Then
            MessageBox.Show("部位を選択してください。または作成対象に部位が含まれていません", "確認")
            Exit Sub
        End If
        GetShibanString()
        ' The 1×1 bitmap only supplies a Graphics object for measuring text; the real canvas is
        ' created once the size is known.
        Dim Bit = New System.Drawing.Bitmap(1, 1)
        Dim Grp = System.Drawing.Graphics.FromImage(Bit)
        Dim X As Integer = 0
        Dim X1 As Integer = 0
        Dim X2 As Integer
        Dim Y As Integer = 0
        Dim Y1 As Integer = 0
        Dim FT = New System.Drawing.Font("Meiryo", ShishikiFontSize)
        ' In style 1 every group string has eight full-width characters, because blanks pad the
        ' gaps, so a fixed sample of eight full-width digits sets the column width. Example for
        ' PosMode 1 with a measured size of 100×20: X1 = X2 = 100, the canvas is 204×40, the
        ' dividing lines fall at y = 20 and x = 101, and the right column starts at x = 104.
        If StringMode = 1 Then
            Dim SF = Grp.MeasureString("１２３４５６７８", FT)
            If PosMode = 1 Then
                X1 = SF.Width
                X2 = SF.Width
                Y = SF.Height * 2
                Y1 = SF.Height
                X = X1 + X2 + 4
            ElseIf PosMode = 2 Or PosMode = 3 Then
                X1 = SF.Width
                X2 = SF.Width
                Y = SF.Height + 1
                Y1 = SF.Height
                X = X1 + X2 + 4
            Else
                X1 = SF.Width
                Y = SF.Height + 1
                Y1 = SF.Height
                X = X1 + 2
            End If
        Else
            ' The other styles measure the actual strings. The left column width X1 is the wider
            ' of groups 1 and 4, and X2 the wider of groups 2 and 3. The row height comes from the
            ' first string whose measured height is not 0: each Y1 = 0 check falls through to the
            ' next string, so an empty group 1 does not leave the canvas with no height.
            If PosMode = 1 Then
                Dim SF = Grp.MeasureString(ShiString(1), FT)
                X1 = SF.Width
                Y = SF.Height * 2
                Y1 = SF.Height
                SF = Grp.MeasureString(ShiString(4), FT)
                If X1 < SF.Width Then
                    X1 = SF.Width
                End If
                If Y1 = 0 Then
                    Y = SF.Height * 2
                    Y1 = SF.Height
                End If
                SF = Grp.MeasureString(ShiString(2), FT)
                X2 = SF.Width
                If Y1 = 0 Then
                    Y = SF.Height * 2
                    Y1 = SF.Height
                End If
                SF = Grp.MeasureString(ShiString(3), FT)
                If X2 < SF.Width Then
                    X2 = SF.Width
                End If
                If Y1 = 0 Then
                    Y = SF.Height * 2
                    Y1 = SF.Height
                End If
                X = X1 + X2 + 4
            ElseIf PosMode = 2 Then
                Dim SF = Grp.MeasureString(ShiString(1), FT)
                X1 = SF.Width
                Y = SF.Height + 1
                Y1 = SF.Height
                SF = Grp.MeasureString(ShiString(2), FT)
                X2 = SF.Width
                X = X1 + X2 + 4
                If Y1 = 0 Then
                    Y = SF.Height + 1
                    Y1 = SF.Height
                End If
            ElseIf PosMode = 3 Then
                Dim SF = Grp.MeasureString(ShiString(4), FT)
                X1 = SF.Width
                Y = SF.Height + 1
                Y1 = SF.Height
                SF = Grp.MeasureString(ShiString(3), FT)
                X2 = SF.Width
                X = X1 + X2 + 4
                If Y1 = 0 Then
                    Y = SF.Height + 1
                    Y1 = SF.Height
                End If
            ElseIf PosMode = 4 Then
                Dim SF = Grp.MeasureString(ShiString(1), FT)
                X = SF.Width + 2
                X1 = SF.Width
                Y = SF.Height + 1
                Y1 = SF.Height
            ElseIf PosMode = 5 Then
                Dim SF = Grp.MeasureString(ShiString(2), FT)
                X = SF.Width + 2
                X1 = SF.Width
                Y = SF.Height + 1
                Y1 = SF.Height
            ElseIf PosMode = 6 Then
                Dim SF = Grp.MeasureString(ShiString(3), FT)
                X = SF.Width + 2
                X1 = SF.Width
                Y = SF.Height + 1
                Y1 = SF.Height
            ElseIf PosMode = 7 Then
                Dim SF = Grp.MeasureString(ShiString(4), FT)
                X = SF.Width + 2
                X1 = SF.Width
                Y = SF.Height + 1
                Y1 = SF.Height
            End If
        End If
        ' If Y1 is still 0, every measured string had zero height and there is nothing to draw, so
        ' the measuring objects are released and the dialog stays open.
        If Y1 = 0 Then
            MessageBox.Show("作成領域に有効な歯番がありません")
            Grp.Dispose()
            Bit.Dispose()
            FT.Dispose()
            Exit Sub
        End If
        Grp.Dispose()
        Bit.Dispose()
        ' The canvas is recreated at the computed size and filled white so that the PNG has a
        ' solid background.
        Bit = New System.Drawing.Bitmap(X, Y)
        Grp = System.Drawing.Graphics.FromImage(Bit)
        Grp.FillRectangle(System.Drawing.Brushes.White, 0, 0, X, Y)
        Dim Pn = New System.Drawing.Pen(System.Drawing.Brushes.Black, 1)
        ' Drawing follows the measured layout. In PosMode 1 groups 1 and 2 sit on the top row and
        ' groups 4 and 3 on the bottom row, split by a horizontal line at Y1 and a vertical line
        ' at X1 + 1. Layouts for the lower groups (3, 6, 7) draw the horizontal line at y = 0 with
        ' the text one pixel lower, while those for the upper groups (2, 4, 5) draw it at Y1 under
        ' the text.
        If PosMode = 1 Then
            Grp.DrawString(ShiString(1), FT, System.Drawing.Brushes.Black, 0, 0)
            Grp.DrawString(ShiString(2), FT, System.Drawing.Brushes.Black, X1 + 4, 0)
            Grp.DrawString(ShiString(3), FT, System.Drawing.Brushes.Black, X1 + 4, Y1)
            Grp.DrawString(ShiString(4), FT, System.Drawing.Brushes.Black, 0, Y1)
            Grp.DrawLine(Pn, 0, Y1, X, Y1)
            Grp.DrawLine(Pn, X1 + 1, 0, X1 + 1, Y)
        ElseIf PosMode = 2 Then
            Grp.DrawString(ShiString(1), FT, System.Drawing.Brushes.Black, 0, 0)
            Grp.DrawString(ShiString(2), FT, System.Drawing.Brushes.Black, X1 + 4, 0)
            Grp.DrawLine(Pn, 0, Y1, X, Y1)
            Grp.DrawLine(Pn, X1 + 1, 0, X1 + 1, Y)
        ElseIf PosMode = 3 Then
            Grp.DrawString(ShiString(4), FT, System.Drawing.Brushes.Black, 0, 1)
            Grp.DrawString(ShiString(3), FT, System.Drawing.Brushes.Black, X1 + 4, 1)
            Grp.DrawLine(Pn, 0, 0, X, 0)
            Grp.DrawLine(Pn, X1 + 1, 0, X1 + 1, Y)
        ElseIf PosMode = 4 Then
            Grp.DrawString(ShiString(1), FT, System.Drawing.Brushes.Black, 0, 0)
            Grp.DrawLine(Pn, 0, Y1, X, Y1)
            Grp.DrawLine(Pn, X1 + 1, 0, X1 + 1, Y)
        ElseIf PosMode = 5 Then
            ' Group 2 or 3 drawn alone sits right of the vertical line, so that line is at x = 0
            ' and the text starts at x = 3; groups 1 and 4 alone keep the line on their right at
            ' X1 + 1.
            Grp.DrawString(ShiString(2), FT, System.Drawing.Brushes.Black, 3, 0)
            Grp.DrawLine(Pn, 0, Y1, X, Y1)
            Grp.DrawLine(Pn, 0, 0, 0, Y)
        ElseIf PosMode = 6 Then
            Grp.DrawString(ShiString(3), FT, System.Drawing.Brushes.Black, 3, 1)
            Grp.DrawLine(Pn, 0, 0, X, 0)
            Grp.DrawLine(Pn, 0, 0, 0, Y)
        ElseIf PosMode = 7 Then
            Grp.DrawString(ShiString(4), FT, System.Drawing.Brushes.Black, 0, 1)
            Grp.DrawLine(Pn, 0, 0, X, 0)
            Grp.DrawLine(Pn, X1 + 1, 0, X1 + 1, Y)
        End If
        ' The Finally block releases the drawing objects on every way out of this block, including
        ' the Exit Sub after a failed CreateDirectory.
        Try
            ' Images go into a shishiki subfolder of the folder that gr.GetPatientFolder returns
            ' for KI.KaruteNo, and that subfolder is created on first use.
            Dim DirName = System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "shishiki")
            If System.IO.Directory.Exists(DirName) = False Then
                Try
                    System.IO.Directory.CreateDirectory(DirName)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "確認")
                    Exit Sub
                End Try
            End If
            ' The file name is a 14-digit timestamp running from year to second, followed by .png.
            Dim F = Now.ToString("yyyyMMddHHmmss")
            FileName = System.IO.Path.Combine(DirName, F & ".png")
            Bit.Save(FileName, System.Drawing.Imaging.ImageFormat.Png)
        Finally
            Grp.Dispose()
            Bit.Dispose()
            Pn.Dispose()
            FT.Dispose()
        End Try
        '文字列化する
        For i = 1 To 50
            ' Appends SB(1) through SB(50), one digit (0–3) each, giving 50 characters where
            ' character k is the state of index k (SB(0) is skipped). Indices that belong to no
            ' button, such as 9, 10 or 19, always read 0, and so do groups cleared earlier for the
            ' layout.
            Me.Shishiki += SB(i).ToString
        Next
        ' The text style is stored as a DWORD so that Loaded can restore it next time; setting
        ' DialogResult to True closes a window shown with ShowDialog.
        gr.regkey2.SetValue("KarteNoteShishikiMode", StringMode, Microsoft.Win32.RegistryValueKind.DWord)
        DialogResult = True
    End Sub
    ''' <summary>
    ''' Copies each button's label into SA at index group*10+position, or an empty string for state
    ''' 0, through GetHaString.
    ''' </summary>
    Sub GetShibanStringArray()
        SA(11) = GetHaString(B11, 11)
        SA(12) = GetHaString(B12, 12)
        SA(13) = GetHaString(B13, 13)
        SA(14) = GetHaString(B14, 14)
        SA(15) = GetHaString(B15, 15)
        SA(16) = GetHaString(B16, 16)
        SA(17) = GetHaString(B17, 17)
        SA(18) = GetHaString(B18, 18)
        SA(21) = GetHaString(B21, 21)
        SA(22) = GetHaString(B22, 22)
        SA(23) = GetHaString(B23, 23)
        SA(24) = GetHaString(B24, 24)
        SA(25) = GetHaString(B25, 25)
        SA(26) = GetHaString(B26, 26)
        SA(27) = GetHaString(B27, 27)
        SA(28) = GetHaString(B28, 28)
        SA(31) = GetHaString(B31, 31)
        SA(32) = GetHaString(B32, 32)
        SA(33) = GetHaString(B33, 33)
        SA(34) = GetHaString(B34, 34)
        SA(35) = GetHaString(B35, 35)
        SA(36) = GetHaString(B36, 36)
        SA(37) = GetHaString(B37, 37)
        SA(38) = GetHaString(B38, 38)
        SA(41) = GetHaString(B41, 41)
        SA(42) = GetHaString(B42, 42)
        SA(43) = GetHaString(B43, 43)
        SA(44) = GetHaString(B44, 44)
        SA(45) = GetHaString(B45, 45)
        SA(46) = GetHaString(B46, 46)
        SA(47) = GetHaString(B47, 47)
        SA(48) = GetHaString(B48, 48)
    End Sub
    ''' <summary>
    ''' Copies each button's cycle state into SB with the same indexing; the Object in DataContext
    ''' is converted to Integer implicitly.
    ''' </summary>
    Sub GetShibanIntArray()
        SB(11) = B11.DataContext
        SB(12) = B12.DataContext
        SB(13) = B13.DataContext
        SB(14) = B14.DataContext
        SB(15) = B15.DataContext
        SB(16) = B16.DataContext
        SB(17) = B17.DataContext
        SB(18) = B18.DataContext
        SB(21) = B21.DataContext
        SB(22) = B22.DataContext
        SB(23) = B23.DataContext
        SB(24) = B24.DataContext
        SB(25) = B25.DataContext
        SB(26) = B26.DataContext
        SB(27) = B27.DataContext
        SB(28) = B28.DataContext
        SB(31) = B31.DataContext
        SB(32) = B32.DataContext
        SB(33) = B33.DataContext
        SB(34) = B34.DataContext
        SB(35) = B35.DataContext
        SB(36) = B36.DataContext
        SB(37) = B37.DataContext
        SB(38) = B38.DataContext
        SB(41) = B41.DataContext
        SB(42) = B42.DataContext
        SB(43) = B43.DataContext
        SB(44) = B44.DataContext
        SB(45) = B45.DataContext
        SB(46) = B46.DataContext
        SB(47) = B47.DataContext
        SB(48) = B48.DataContext
    End Sub
    ''' <summary>
    ''' Builds one line of text per group into ShiString(1–4), in the form StringMode selects.
    ''' </summary>
    Sub GetShibanString()
        For i = 1 To 4
            Dim S As String = ""
            '切り離し指定の場合
            If StringMode = 1 Or StringMode = 2 Then
                '１項と４項は逆順
                If i = 1 Or i = 4 Then
                    For n = 8 To 1 Step -1
                        If SA(i * 10 + n) = "" Then
                            If StringMode = 1 Then
                                S += "　"
                            End If
                        Else
                            S += SA(i * 10 + n)
                        End If
                    Next
                Else
                    For n = 1 To 8
                        If SA(i * 10 + n) = "" Then
                            If StringMode = 1 Then
                                S += "　"
                            End If
                        Else
                            S += SA(i * 10 + n)
                        End If
                    Next
                End If
            Else
                ' In the range form only the outermost marked labels are kept, and positions
                ' between them are not shown. For groups 1 and 4 the reverse scan makes S1 the
                ' highest marked position and S2 the lowest. For groups 2 and 3 the forward scan
                ' sets S2 to the lowest and S1 to the highest, so in both cases S1 ≥ S2, and S1 =
                ' 0 means nothing is marked.
                Dim S1 As Integer = 0
                Dim S2 As Integer = 0
                If i = 1 Or i = 4 Then
                    For n = 8 To 1 Step -1
                        If Not SA(i * 10 + n) = "" Then
                            If S1 = 0 Then
                                S1 = n
                            End If
                            S2 = n

                        End If
                    Next
                Else
                    For n = 1 To 8
                        If Not SA(i * 10 + n) = "" Then
                            If S2 = 0 Then
                                S2 = n
                            End If
                            S1 = n
                        End If
                    Next
                End If
                If S1 = 0 Then
                    S = ""
                ElseIf S1 = S2 Then
                    S = SA(i * 10 + S1)
                Else
                    ' The high-to-low order of groups 1 and 4 is kept here too. Example: group 1
                    ' with 3, 6 and 7 marked gives "７～３", group 2 with 2 and 5 marked gives "２～５",
                    ' and a single mark gives just its own label.
                    If i = 1 Or i = 4 Then
                        S = SA(i * 10 + S1) & "～" & SA(i * 10 + S2)
                    Else
                        S = SA(i * 10 + S2) & "～" & SA(i * 10 + S1)
                    End If
                End If
            End If
            ShiString(i) = S
        Next
    End Sub
    ''' <summary>
    ''' A state-0 button still carries its digit in Tag, so state 0 has to be mapped to an empty
    ''' string here; any other state returns the Tag as the label.
    ''' </summary>
    Function GetHaString(B As ToggleButton, SNo As Integer) As String
        If B.DataContext = 0 Then
            GetHaString = ""
        Else
            GetHaString = B.Tag
        End If
    End Function
    ''' <summary>
    ''' The three text-style toggles act like radio buttons: all are unchecked and then only the
    ''' sender is checked again, so clicking the active one cannot turn it off. Any sender other
    ''' than C1 or C2 selects style 3.
    ''' </summary>
    Private Sub C_Click(sender As Object, e As RoutedEventArgs) Handles C1.Click, C2.Click, C3.Click
        C1.IsChecked = False
        C2.IsChecked = False
        C3.IsChecked = False
        If sender Is C1 Then
            StringMode = 1
            C1.IsChecked = True
        ElseIf sender Is C2 Then
            StringMode = 2
            C2.IsChecked = True
        Else
            StringMode = 3
            C3.IsChecked = True
        End If
    End Sub
    ''' <summary>
    ''' The seven layout toggles use the same exclusive scheme, and any sender other than T1–T6
    ''' means PosMode 7. Button states are not touched here; groups outside the layout are cleared
    ''' only when OK is pressed.
    ''' </summary>
    Private Sub T_Click(sender As Object, e As RoutedEventArgs) Handles T1.Click, T2.Click, T3.Click, T4.Click, T5.Click, T7.Click, T6.Click
        T1.IsChecked = False
        T2.IsChecked = False
        T3.IsChecked = False
        T4.IsChecked = False
        T5.IsChecked = False
        T6.IsChecked = False
        T7.IsChecked = False
        If sender Is T1 Then
            PosMode = 1
            T1.IsChecked = True
        ElseIf sender Is T2 Then
            PosMode = 2
            T2.IsChecked = True
        ElseIf sender Is T3 Then
            PosMode = 3
            T3.IsChecked = True
        ElseIf sender Is T4 Then
            PosMode = 4
            T4.IsChecked = True
        ElseIf sender Is T5 Then
            PosMode = 5
            T5.IsChecked = True
        ElseIf sender Is T6 Then
            PosMode = 6
            T6.IsChecked = True
        Else
            PosMode = 7
            T7.IsChecked = True
        End If
    End Sub

    ''' <summary>
    ''' Opens WinFont modally with the current size; the size changes only when that dialog returns
    ''' True, and a Nothing result counts as a cancel.
    ''' </summary>
    Private Sub CmdFont_Click(sender As Object, e As RoutedEventArgs) Handles CmdFont.Click
        Dim WF As New WinFont
        WF.ReturnFontSize = ShishikiFontSize
        WF.Owner = Me
        If WF.ShowDialog Then
            ShishikiFontSize = WF.ReturnFontSize
        End If
    End Sub

    ''' <summary>
    ''' Restores the last text style from regkey2, defaulting to 1 when none is stored, by calling
    ''' C_Click as if the user had clicked. A stored value outside 1–3 leaves StringMode at 0, which
    ''' behaves like the range style. The layout always starts at 1, showing all groups.
    ''' </summary>
    Private Sub WinShiretsu_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim MD = gr.regkey2.GetValue("KarteNoteShishikiMode", 1)
        If MD = 1 Then
            C_Click(C1, Nothing)
        ElseIf MD = 2 Then
            C_Click(C2, Nothing)
        ElseIf MD = 3 Then
            C_Click(C3, Nothing)
        End If
        T_Click(T1, Nothing)
    End Sub
End Class
