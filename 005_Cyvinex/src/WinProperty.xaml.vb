' Property dialog for either one image record or a batch of them. When an ImageInfomation is
' passed, the form is filled from it and OK writes every field back to its XML file. When it is
' Nothing, the form starts blank and OK applies only the settings the user touched to each item of
' ILList. In single mode the constructor also builds the 4×8 grid of numbered buttons from ii.D
' and keeps each button's state in Shishiki; grid clicks change only Shishiki and the label, and
' CmdOK_Click turns Shishiki back into ii.D. UI and KI are not set by either constructor, so the
' caller assigns them before the calendar or OK button is used.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media

Public Class WinProperty

    Public Property XMLFile As String
    Public Property ImageFile As String

    Public Property gr As GlobalRegistry
    ''' <summary>
    ''' One toggle per item is created in the constructor, tagged with its Meisyo; the checked tags
    ''' become the Fusen list on OK.
    ''' </summary>
    Public Property FusenM As List(Of BikoMasterItem)

    Public Property ii As ImageInfomation
    Public Property UI As UIHelper
    Public Property KI As KanjyaItem
    Public Property ILList As List(Of NImageList.ImageListItem)


    ''' <summary>
    ''' Set by any tag toggle click; only the batch branch of OK reads it, so untouched tags leave
    ''' each item's Fusen list as it was.
    ''' </summary>
    Private FusenChangeFlg As Boolean = False

    ''' <summary>
    ''' Opens WinSyorei modally for the same XML and image files; the button is hidden in batch
    ''' mode, where there is no single file.
    ''' </summary>
    Private Sub CmdSyorei_Click(sender As Object, e As RoutedEventArgs) Handles CmdSyorei.Click
        Dim proWin As New WinSyorei
        proWin.Owner = Me
        proWin.XMLFile = XMLFile
        proWin.ImageFile = ImageFile
        proWin.gr = gr
        proWin.ShowDialog()

    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles CmdCancel.Click
        Me.Close()
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' ILList is required when ii is Nothing, since the window title is then built from its Count.
    ''' </summary>
    Public Sub New(XMLFile As String, ImageFile As String, gr As GlobalRegistry, FM As List(Of BikoMasterItem), ii As ImageInfomation, Optional ILList As List(Of NImageList.ImageListItem) = Nothing)
        ' この呼び出しは、デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.XMLFile = XMLFile
        Me.ImageFile = ImageFile
        Me.gr = gr
        Me.FusenM = FM
        Me.ii = ii
        Me.ILList = ILList
        For Each item In FusenM
            Dim TgBtn As New ToggleButton
            TgBtn.FocusVisualStyle = Nothing
            TgBtn.Tag = item.Meisyo
            TgBtn.Width = 150
            TgBtn.Height = 30
            TgBtn.Margin = New Thickness(10, 0, 0, 10)
            TgBtn.Template = DirectCast(FindResource("ButtonTemplate5"), ControlTemplate)
            AddHandler TgBtn.Click, AddressOf MainButton_Click
            Lst.Children.Add(TgBtn)
            ' Pre-checks the toggles whose name is already in the image's Fusen list; in batch
            ' mode all start unchecked.
            If ii Is Nothing = False Then
                If ii.Fusen IsNot Nothing Then

                    If ii.Fusen.Contains(item.Meisyo) = True Then
                        TgBtn.IsChecked = True
                    End If

                End If
            End If

        Next

        Dim i As Integer = 0
        Dim iSelect As Integer = -1
        ' Each enum value becomes a TextBlock whose Tag holds the value, which OK casts back. The
        ' index of the value equal to ii.ImageType is remembered and selected afterwards, so in
        ' batch mode nothing is selected and OK leaves the type alone unless the user picks one.
        For Each v As Object In [Enum].GetValues(GetType(ImageTypeEnum))
            Dim tb As New TextBlock
            tb.Tag = v
            tb.Text = v.ToString
            tb.FontFamily = DirectCast(FindResource("GlobalFont"), FontFamily)
            tb.FontSize = 14
            tb.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#333"), Color))
            CmbImageType.Items.Add(tb)
            If ii Is Nothing = False Then

                If ii.ImageType = v Then
                    iSelect = i
                End If

            End If

            i += 1
        Next
        If iSelect > -1 Then CmbImageType.SelectedIndex = iSelect


        i = 0
        iSelect = -1
        ' Same scheme for the program ID combo, matched against ii.ExeID.
        For Each v As Object In [Enum].GetValues(GetType(ExeIDEnum))
            Dim tb As New TextBlock
            tb.Tag = v
            tb.Text = v.ToString
            tb.FontFamily = DirectCast(FindResource("GlobalFont"), FontFamily)
            tb.FontSize = 14
            tb.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#333"), Color))

            CmbExe.Items.Add(tb)
            If ii Is Nothing = False Then

                If ii.ExeID = v Then
                    iSelect = i
                End If

            End If
            i += 1
        Next
        If iSelect > -1 Then CmbExe.SelectedIndex = iSelect

        If ii Is Nothing = False Then
            ' ii.D is indexed as et*10+sh. Rows 1–4 mark state 1, and rows 5–8 mark state 2 at the
            ' position 40 lower, so any value other than empty or "0" in D(63) sets
            ' Shishiki(23)=2. Rows 5–8 are read last, so state 2 wins when both cells are set.
            For et = 1 To 8
                For sh = 1 To 8

                    If ii.D(et * 10 + sh) <> "" And ii.D(et * 10 + sh) <> "0" Then
                        If et > 4 Then
                            Shishiki((et - 4) * 10 + sh) = 2
                        Else
                            Shishiki(et * 10 + sh) = 1
                        End If
                    End If

                Next

            Next
            SetButton()
            tDate.Text = ii.ImageDate.ToString("yyyy/MM/dd")
            tID.Text = ii.ID
            tOriginal.Text = ii.SourceFile
            tTW3D.Text = ii.TW3DSourceDir
            tBiko.Text = ii.Biko


            ' The video button is only offered for TW3D and Video records; its Tag tracks the
            ' current selection for CmdVideo_Click.
            If ii.ExeID = ExeIDEnum.TW3D Or ii.ExeID = ExeIDEnum.Video Then

                CmdVideo.Visibility = Windows.Visibility.Visible
                If ii.StdVideo = True Then CmdVideo.Tag = "1" 'この流れだとTagを使わなくてもいいような気がする…
            Else
                CmdVideo.Visibility = Windows.Visibility.Collapsed
            End If

            ' Both start equal; OK compares them to decide whether StdMovie.xml has to be
            ' rewritten.
            OldStdVideo = ii.StdVideo
            NewStdVideo = ii.StdVideo

            Me.Title = ii.ImageDate.ToString("yyyy/MM/dd") & "  " & ii.ID & "のプロパティ"
        Else
            ' Batch mode: the per-file text fields are disabled and the date starts blank, so OK
            ' only applies a date the user enters.
            tOriginal.IsEnabled = False
            tID.IsEnabled = False
            tTW3D.IsEnabled = False
            tBiko.IsEnabled = False
            tDate.Text = ""
            Me.Title = CType(ILList.Count, String) & "ファイルのプロパティ"
            CmdVideo.Visibility = Windows.Visibility.Collapsed
            CmdSyorei.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

#Region "色字のボタン（実験中）"
    ''' <summary>
    ''' State per grid position, indexed by quadrant*10+number (11..48): 0 off, 1 number marked, 2
    ''' letter shown. Positions 6–8 never reach 2.
    ''' </summary>
    Private Shishiki(50) As Integer
    Private OldStdVideo As Boolean = False
    Private NewStdVideo As Boolean = False

    ''' <summary>
    ''' Rebuilds the grid from Shishiki. Quadrants 1 and 2 fill the top row (left, right) and 3 and
    ''' 4 the bottom row (right, left), each a horizontal StackPanel of eight 20-pixel buttons whose
    ''' Tag is the Shishiki index. Quadrants 1 and 4 run their numbers 8..1 through ReverseNo, so in
    ''' every quadrant number 1 sits next to the centre line.
    ''' </summary>
    Private Sub SetButton()

        ButtonGrid.Children.Clear()
        For i = 1 To 4
            Dim sp As New StackPanel
            sp.Orientation = Orientation.Horizontal

            If i = 1 Or i = 4 Then
                Grid.SetColumn(sp, 0)
            Else
                Grid.SetColumn(sp, 1)
            End If
            If i = 1 Or i = 2 Then
                Grid.SetRow(sp, 0)
                sp.VerticalAlignment = VerticalAlignment.Bottom
            Else
                sp.VerticalAlignment = VerticalAlignment.Top
                Grid.SetRow(sp, 1)
            End If

            ButtonGrid.Children.Add(sp)
            For j = 1 To 8

                Dim bu As New Button
                bu.FocusVisualStyle = Nothing
                bu.Template = DirectCast(FindResource("BuiButtonTemplate"), ControlTemplate)
                Dim tb As New TextBlock
                SetNo(i, ReverseNo(i, j), CType(i * 10 + ReverseNo(i, j), Integer), tb)
                tb.HorizontalAlignment = HorizontalAlignment.Center
                tb.VerticalAlignment = VerticalAlignment.Center
                tb.TextAlignment = TextAlignment.Center
                tb.Width = 20
                sp.Children.Add(bu)
                bu.Width = 20
                bu.Height = 20
                bu.Content = tb
                bu.Tag = CType(i * 10 + ReverseNo(i, j), Integer)
                AddHandler bu.Click, AddressOf Ha_Click

            Next
        Next

        ' A horizontal line under the top row and a vertical line at the right of the left column,
        ' each spanning both cells, draw the cross between the quadrants.
        Dim lineh As New Shapes.Line
        lineh.X1 = 0
        lineh.X2 = 320
        lineh.Stroke = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#333"), Color))
        lineh.StrokeThickness = 1
        lineh.VerticalAlignment = VerticalAlignment.Bottom
        Grid.SetColumnSpan(lineh, 2)
        ButtonGrid.Children.Add(lineh)

        Dim linev As New Shapes.Line
        linev.Y1 = 0
        linev.Y2 = 40
        linev.Stroke = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#333"), Color))
        linev.StrokeThickness = 1
        linev.HorizontalAlignment = HorizontalAlignment.Right
        Grid.SetRowSpan(linev, 2)
        ButtonGrid.Children.Add(linev)

    End Sub

    Private Class BItem
        Public Property sNo As Integer
        Public Property Value As String
    End Class

    ''' <summary>
    ''' Mirrors 1..8 to 8..1 for quadrants 1 and 4 only; other quadrants pass the number through.
    ''' For example, ReverseNo(4, 3) returns 6, and out-of-range numbers give 0.
    ''' </summary>
    Private Function ReverseNo(Mode As Integer, No As Integer) As Integer

        If Mode = 1 Or Mode = 4 Then
        Else
            Return No
        End If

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

    End Function

    ''' <summary>
    ''' Styles and labels a grid button from Shishiki(sNo). Marked states are black 14pt and off is
    ''' grey 10pt. States 0 and 1 show the full-width digit for i2, while state 2 shows the letter
    ''' for i2, so position 23 in state 2 reads Ｃ.
    ''' </summary>
    Private Sub SetNo(i As Integer, i2 As Integer, sNo As Integer, tb As TextBlock)

        If Shishiki(sNo) > 0 Then
            tb.Foreground = Brushes.Black
            tb.FontSize = 14
        Else
            tb.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#333"), Color))
            tb.FontSize = 10
        End If


        Select Case Shishiki(sNo)
            Case 0
                tb.Text = ReturnEikyushi(i2)
            Case 1
                tb.Text = ReturnEikyushi(i2)
            Case 2
                tb.Text = ReturnNyushi(i2)
        End Select

    End Sub

    Private Function ReturnEikyushi(i2 As Integer) As String

        Select Case i2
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
            Case Else
                Return ""
        End Select

    End Function
    ''' <summary>
    ''' Only positions 1 to 5 have a letter; others return an empty string, matching Ha_Click, which
    ''' never gives them state 2.
    ''' </summary>
    Private Function ReturnNyushi(i2 As Integer) As String

        Select Case i2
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
            Case Else
                Return ""
        End Select

    End Function

    Private Sub MainButton_Click(sender As Object, e As RoutedEventArgs)
        FusenChangeFlg = True
    End Sub


    ''' <summary>
    ''' Cycles the clicked position's state: 0→1→2→0 for numbers 1–5 and 0→1→0 for 6–8, e.g. Tag 27
    ''' in state 1 goes back to 0. The Tag already holds the displayed number in its units digit, so
    ''' ti Mod 10 relabels correctly without ReverseNo, and only this button's TextBlock is
    ''' restyled.
    ''' </summary>
    Private Sub Ha_Click(sender As Object, e As RoutedEventArgs)

        Dim b As Button = CType(sender, Button)
        Dim tb As TextBlock = CType(b.Content, TextBlock)
        Dim ti As Integer = CType(b.Tag, Integer)

        If Shishiki(ti) = 0 Then
            Shishiki(ti) = 1
        ElseIf ti Mod 10 < 6 And Shishiki(ti) = 1 Then
            Shishiki(ti) = 2
        Else
            Shishiki(ti) = 0
        End If

        SetNo(ti \ 10, ti Mod 10, ti, tb)


    End Sub

#End Region

    ''' <summary>
    ''' Single mode overwrites every field of ii from the form and saves it; batch mode writes only
    ''' what was changed, each item to its own XmlFile.
    ''' </summary>
    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles CmdOK.Click

        If ii Is Nothing = False Then

            ii.Biko = tBiko.Text

            If IsDate(tDate.Text) = True Then
                ii.ImageDate = CType(tDate.Text, Date)
            End If
            ii.ImageType = CType(CType(CmbImageType.SelectedItem, TextBlock).Tag, ImageTypeEnum)
            ii.ExeID = CType(CType(CmbExe.SelectedItem, TextBlock).Tag, ExeIDEnum)
            ii.ID = tID.Text
            ii.SourceFile = tOriginal.Text
            ii.TW3DSourceDir = tTW3D.Text

            ' Fusen is replaced, not merged, with the Tag names of the checked toggles.
            ii.Fusen = New List(Of String)

            For Each toggle As System.Windows.Controls.Primitives.ToggleButton In Lst.Children
                If toggle.IsChecked = True Then
                    ii.Fusen.Add(CType(toggle.Tag, String))
                End If
            Next

            ' Every D entry is reset to "0" first so cells cleared in the grid do not survive.
            ' Then state 1 writes D(et*10+sh) and state 2 writes D((et+4)*10+sh), the inverse of
            ' the constructor's mapping, e.g. Shishiki(23)=2 gives D(63)="1".
            For i = 0 To CType(ii.D.Length - 1, Integer)
                ii.D(i) = "0"
            Next
            For et = 1 To 4
                For sh = 1 To 8

                    If Shishiki(et * 10 + sh) = 1 Then
                        ii.D(et * 10 + sh) = "1"
                    ElseIf Shishiki(et * 10 + sh) = 2 Then
                        ii.D((et + 4) * 10 + sh) = "1"
                    End If

                Next
            Next

            ii.StdVideo = NewStdVideo
            ' StdMovie.xml in the base folder's Master directory is only touched when the video
            ' flag changed; when loading returns Nothing the list starts empty.
            If OldStdVideo <> ii.StdVideo Then
                Dim ff As List(Of StdMovie)
                Dim sm As StdMovie

                ff = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\StdMovie.xml"), GetType(List(Of StdMovie))), List(Of StdMovie))
                If ff Is Nothing Then
                    ff = New List(Of StdMovie)
                End If
                If ii.StdVideo = True Then
                    sm = New StdMovie
                    ' Each path is passed through GetDynamicFileName with the base folder; the
                    ' video path is SourceFile resolved against the image's directory.
                    sm.Jpeg = GetDynamicFileName(ImageFile, gr.GetBaseFolder)
                    sm.XML = GetDynamicFileName(XMLFile, gr.GetBaseFolder)
                    sm.Video = GetDynamicFileName(NFil.GetFullPath(Path.GetDirectoryName(ImageFile), ii.SourceFile), gr.GetBaseFolder)
                    ff.Add(sm)
                Else
                    ' Iterates a copy so entries can be removed from ff; every entry with the same
                    ' Jpeg value is dropped.
                    For Each s In ff.ToList()

                        If s.Jpeg = GetDynamicFileName(ImageFile, gr.GetBaseFolder) Then
                            ff.Remove(s)
                        End If

                    Next

                End If

                GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\StdMovie.xml"), ff, GetType(List(Of StdMovie)), False)

            End If

            GlobalRegistry.NXmlClass.SaveXmlClass(XMLFile, ii, GetType(ImageInfomation), False)
            ' KI must have been set by the caller; the log entry names the image file.
            gr.SetLog("DeltalExplorer", KI.KaruteNo, KI.KanjyaMei, "(プロパティ変更)" & ImageFile)
        Else
            ' [option] records whether any setting applied to this item, so unchanged items are
            ' neither saved nor logged.
            For Each il In ILList

                Dim [option] As Boolean = False
                If FusenChangeFlg = True Then
                    [option] = True
                    il.ImageInfo.Fusen = New List(Of String)
                    For Each toggle As System.Windows.Controls.Primitives.ToggleButton In Lst.Children
                        If toggle.IsChecked = True Then
                            il.ImageInfo.Fusen.Add(CType(toggle.Tag, String))
                        End If
                    Next
                End If
                If CmbImageType.SelectedIndex > -1 Then
                    [option] = True
                    il.ImageInfo.ImageType = CType(CType(CmbImageType.SelectedItem, TextBlock).Tag, ImageTypeEnum)
                End If
                If CmbExe.SelectedIndex > -1 Then
                    [option] = True
                    il.ImageInfo.ExeID = CType(CType(CmbExe.SelectedItem, TextBlock).Tag, ExeIDEnum)
                End If

                ' A blank or unparsable date leaves each item's date unchanged.
                If tDate.Text <> "" Then
                    If IsDate(tDate.Text) = True Then
                        [option] = True
                        il.ImageInfo.ImageDate = CType(tDate.Text, Date)
                    End If
                End If

                If [option] = True Then
                    GlobalRegistry.NXmlClass.SaveXmlClass(il.ImageInfo.XmlFile, il.ImageInfo, GetType(ImageInfomation), False)
                    gr.SetLog("DeltalExplorer", KI.KaruteNo, KI.KanjyaMei, "(プロパティ変更)" & il.FileName)
                End If

            Next

        End If

        Me.Close()
    End Sub


#Region "日付関連"

    ''' <summary>
    ''' Seeds the calendar with the typed date when it parses, else today, and writes back only if
    ''' the calendar returns True.
    ''' </summary>
    Private Sub CmdCal1_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal1.Click

        UI.Owner = Me
        If IsDate(tDate.Text) = True Then
            UI.SelectedDate = CType(tDate.Text, Date)
        Else
            UI.SelectedDate = Today
        End If
        If UI.ShowCalendar() = True Then
            tDate.Text = UI.SelectedDate.ToString("yyyy/MM/dd")
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Toggles NewStdVideo, using the button Tag as the current state: "1" means on and any other
    ''' value counts as off.
    ''' </summary>
    Private Sub CmdVideo_Click(sender As Object, e As RoutedEventArgs) Handles CmdVideo.Click

        ' Only the selection changes here. ii.StdVideo is set and saved when OK is pressed, and
        ' Cancel discards the change.
        If CmdVideo.Tag = "1" Then
            NewStdVideo = False
            CmdVideo.Tag = "0"
        Else
            NewStdVideo = True
            CmdVideo.Tag = "1"
        End If

    End Sub

End Class
