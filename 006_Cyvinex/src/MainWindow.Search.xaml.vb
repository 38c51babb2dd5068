' Handles text search over the loaded records, jumping to a hit, locating an image by file, and
' several window commands. CmdSearchRun_Click normalizes up to four keyword boxes and passes them,
' with tSearch and KL, to KNSearch.Search. Each hit becomes a list TextBlock that carries the hit
' item. ListResult_SelectionChanged and ImageSearch both follow the same order: CheckAndSave, then
' set NowKni, then ButtonCheckChange, then DataOpen, and only then highlight or select on IC.InkC
' and scroll. Scrolling uses read-only TextBoxes on the canvas as anchors, and their tops are
' multiplied by IC.Scale.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Old results and Aqua highlights are cleared before the empty-input check, so they are reset
    ''' even when no search runs.
    ''' </summary>
    Private Sub CmdSearchRun_Click(sender As Object, e As RoutedEventArgs) Handles CmdSearchRun.Click
        ListResult.Items.Clear()
        For Each obj In IC.InkC.Children
            If TypeOf obj Is TextBox
                Dim t As TextBox = CType(obj, TextBox)
                t.Background = New SolidColorBrush(Colors.White)
            End If
        Next
        Dim IsCheckOK As Boolean = False
        ' The array holds indexes 0 to 4. Index 0 is never set, slots 1 to 4 match tSS1 to tSS4,
        ' and an empty box leaves its slot Nothing.
        Dim SS(4) As String
        If Not String.IsNullOrEmpty(tSS1.Text) Then
            ' Converts to hiragana, then to full width, then to uppercase, so katakana or
            ' half-width input ends up in one form; for example "abc" becomes "ＡＢＣ". The same
            ' applies to the other three boxes.
            SS(1) = StrConv(StrConv(StrConv(tSS1.Text, VbStrConv.Hiragana), VbStrConv.Wide), VbStrConv.Uppercase)
            IsCheckOK = True
        End If
        If Not String.IsNullOrEmpty(tSS2.Text) Then
            SS(2) = StrConv(StrConv(StrConv(tSS2.Text, VbStrConv.Hiragana), VbStrConv.Wide), VbStrConv.Uppercase)
            IsCheckOK = True
        End If
        If Not String.IsNullOrEmpty(tSS3.Text) Then
            SS(3) = StrConv(StrConv(StrConv(tSS3.Text, VbStrConv.Hiragana), VbStrConv.Wide), VbStrConv.Uppercase)
            IsCheckOK = True
        End If
        If Not String.IsNullOrEmpty(tSS4.Text) Then
            SS(4) = StrConv(StrConv(StrConv(tSS4.Text, VbStrConv.Hiragana), VbStrConv.Wide), VbStrConv.Uppercase)
            IsCheckOK = True
        End If
        ' tSearch is passed unconverted; a non-empty value here is enough on its own to run the
        ' search.
        If Not String.IsNullOrEmpty(tSearch.Text)
            IsCheckOK = True
        End If
        If IsCheckOK = False Then Exit Sub

        MakeSaveCollection()

        Dim h As List(Of KNSearchResultItem) = KNSearch.Search(KL, tSearch.Text, SS)
        For Each hh As KNSearchResultItem In h
            Dim tb As New TextBlock
            tb.FontFamily = CType(FindResource("GlobalFont"), FontFamily)
            tb.Text = hh.Txt
            ' The hit item is kept as DataContext so that ListResult_SelectionChanged can recover
            ' it from the selected TextBlock.
            tb.DataContext = hh
            ListResult.Items.Add(tb)
        Next
        WriteLog("検索処理完了")
    End Sub

    Private Sub ListResult_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListResult.SelectionChanged
        ' Clearing the list raises SelectionChanged with index -1, and this guard stops the cast
        ' below.
        If ListResult.SelectedIndex = -1 Then Exit Sub
        Dim n As KNSearchResultItem = CType(CType(ListResult.SelectedItem, TextBlock).DataContext, KNSearchResultItem)
        ' VB evaluates this as (NowKni Is n.kni) = False, so the switch runs only when the hit
        ' belongs to a different record.
        If NowKni Is n.kni = False Then
            ' If CheckAndSave returns False, the list selection stays but no record switch,
            ' highlight or scroll happens.
            If Not CheckAndSave() Then Exit Sub

            NowKni = n.kni
            ButtonCheckChange(NowKni.No)
            ' DataOpen runs before the loop below reads IC.InkC.Children, so that loop sees the
            ' elements of the newly opened record.
            DataOpen()
        End If

        Dim texts As New List(Of KNSearchTextItem)
        For Each f As Object In IC.InkC.Children
            If TypeOf f Is TextBox
                Dim t As TextBox = CType(f, TextBox)
                ' The hit TextBox is found by reference identity with n.kti; every other TextBox
                ' is reset to white.
                If t.DataContext Is n.kti
                    t.Background = New SolidColorBrush(Colors.Aqua)
                Else
                    t.Background = New SolidColorBrush(Colors.White)
                End If
                ' Read-only TextBoxes are collected with their canvas top as scroll anchors.
                If t.IsReadOnly Then
                    Dim st As New KNSearchTextItem
                    st.tb = t
                    st.y = CInt(InkCanvas.GetTop(t))
                    texts.Add(st)
                End If
            ElseIf TypeOf f Is ContentControl
                Dim c As ContentControl = CType(f, ContentControl)
                ' An image hit is matched by reference to n.kii and becomes the InkCanvas
                ' selection.
                If Not c.DataContext Is Nothing AndAlso c.DataContext Is n.kii
                    Dim t As New List(Of UIElement)
                    t.Add(c)
                    IC.InkC.Select(t)
                End If
            End If
        Next

        ' Walks the anchors in ascending y and keeps the last one not below the hit. For example,
        ' with anchors at 0, 200 and 500 and a hit at Y=350, zz has y 200 and the view scrolls to
        ' 200 times Scale. A hit above every anchor scrolls to the top.
        Dim lt As IOrderedEnumerable(Of KNSearchTextItem) = texts.OrderBy(Function(c) c.y)
        Dim zz As KNSearchTextItem = Nothing
        For Each k As KNSearchTextItem In lt
            ' When n.kti is Nothing the hit is treated as an image and n.kii.Y is used.
            If Not n.kti Is Nothing
                If k.y > n.kti.Y Then Exit For
                zz = k
            Else
                If k.y > n.kii.Y Then Exit For
                zz = k
            End If
        Next
        If zz Is Nothing
            IC.Scl.ScrollToTop()
        Else
            IC.Scl.ScrollToVerticalOffset(zz.y * IC.Scale)
        End If
    End Sub

    ''' <summary>
    ''' Finds the first record in KL that holds an image whose resolved file name matches imageitem,
    ''' compared in lower case. It opens that record if needed, selects a copy of the image and
    ''' scrolls to it.
    ''' </summary>
    Public Sub ImageSearch(imageitem As NImageList.ImageListItem)
        For Each kni As KNItem In KL
            For Each kii As KNImageItem In kni.ImageCollection
                Dim k As String = Functions.GetDynamicFileName(imageitem.FileName, gr.GetPatientFolder(KI.KaruteNo)).ToLower
                Dim picfe As ContentControl = Nothing
                If kii.Filename.ToLower = k Then
                    ' When the record is already open, the selected copy is remembered so the loop
                    ' below picks the first other matching copy. With copies A and B and A
                    ' selected, B is chosen.
                    If NowKni Is kni Then
                        Dim p As ReadOnlyCollection(Of UIElement) = IC.InkC.GetSelectedElements()
                        For Each o As UIElement In p
                            If TypeOf o Is ContentControl
                                Dim cc As ContentControl = CType(o, ContentControl)
                                If Functions.GetDynamicFileName(CType(CType(cc.Content, Image).Tag, KNImageTagItem).FileName, gr.GetPatientFolder(KI.KaruteNo)).ToLower = k
                                    picfe = cc
                                End If
                            End If
                        Next
                    Else
                        ' A declined save abandons the whole image search.
                        If Not CheckAndSave() Then Exit Sub

                        NowKni = kni
                        ButtonCheckChange(NowKni.No)
                        DataOpen()
                    End If
                    '同じ画像を１枚以上ロードするので、見つかった一番上を選択
                    Dim t As Integer
                    For Each ing As Object In IC.InkC.Children
                        If TypeOf ing Is ContentControl
                            Dim c As ContentControl = CType(ing, ContentControl)
                            If Functions.GetDynamicFileName(CType(CType(c.Content, Image).Tag, KNImageTagItem).FileName, gr.GetPatientFolder(KI.KaruteNo)).ToLower = k
                                If picfe Is Nothing OrElse Not picfe Is c
                                    t = CInt(InkCanvas.GetTop(c))
                                    Dim sel As New List(Of UIElement)
                                    sel.Add(c)
                                    IC.InkC.Select(sel)
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    Dim texts As New List(Of KNSearchTextItem)
                    For Each av As Object In IC.InkC.Children
                        If TypeOf av Is TextBox
                            Dim t2 As TextBox = CType(av, TextBox)
                            If t2.IsReadOnly
                                Dim s As New KNSearchTextItem
                                s.tb = t2
                                s.y = CInt(InkCanvas.GetTop(t2))
                                texts.Add(s)
                            End If
                        End If
                    Next
                    Dim lt As IOrderedEnumerable(Of KNSearchTextItem) = texts.OrderBy(Function(c) c.y)
                    Dim zz As KNSearchTextItem = Nothing
                    For Each z As KNSearchTextItem In lt
                        ' Uses the same anchor rule as ListResult_SelectionChanged, with the
                        ' selected image's top t in place of the hit's Y.
                        If z.y > t
                            Exit For
                        End If
                        zz = z
                    Next
                    If zz Is Nothing
                        IC.Scl.ScrollToTop()
                    Else
                        IC.Scl.ScrollToVerticalOffset(zz.y * IC.Scale)
                    End If
                    ' Only the first matching record is handled.
                    Exit Sub
                End If
            Next
        Next
    End Sub

    Private Sub MainWindow_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Keyboard.Modifiers must equal Control exactly, so Ctrl+Shift+Z does not trigger undo.
        If e.Key = Key.Z AndAlso Keyboard.Modifiers = ModifierKeys.Control
            CmdUndo_Click(CmdUndo, Nothing)
        ElseIf e.Key = Key.S AndAlso Keyboard.Modifiers = ModifierKeys.Control
            CmdSave_Click(CmdUndo, Nothing)
        End If
    End Sub

    Private Sub CmdPicRefresh_Click(sender As Object, e As RoutedEventArgs) Handles CmdPicRefresh.Click
        ' IsChecked is nullable, so both unchecked and indeterminate skip the reload.
        If CmdPicHyoji.IsChecked = True Then
            IL.Clear()
            ' If PL.xml gives Nothing, the list stays empty, but LoadILFlg is still set and the
            ' list is still sorted.
            Dim obj As List(Of ImageInfomation) = CType(GlobalRegistry.NXmlClass.LoadXmlClass(IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "PL.xml"), GetType(List(Of ImageInfomation))), List(Of ImageInfomation))
            If Not obj Is Nothing
                For Each i As ImageInfomation In obj
                    Dim xmlfile As String = IO.Path.Combine(gr.GetBaseFolder(), i.RelativeXMLFileName)
                    ' The picture path has the same folder and base name as the XML file, with
                    ' .jpg added; for example base\a\b.xml gives base\a\b.jpg.
                    Dim tf As String = IO.Path.Combine(IO.Path.GetDirectoryName(xmlfile), IO.Path.GetFileNameWithoutExtension(xmlfile) & ".jpg")
                    i.XmlFile = xmlfile
                    IL.Add(tf, i, 0, Nothing)
                Next
            End If
            LoadILFlg = True
            IL.Sort()
        End If
    End Sub

    Private Sub IC_ChangeToRecStopActive(sender As Object, e As EventArgs) Handles IC.ChangeToRecStopActive
        CmdRecStop.Visibility = Visibility.Visible
    End Sub

    Private Sub IC_ChangeToRecTextStop(sender As Object, e As EventArgs) Handles IC.ChangeToRecTextStop
        CmdRecStop.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' The angle grows by 45 and wraps at 360 to 0; for example 315 becomes 0, and at 0 the
    ''' transform is removed. DataChange is set even when nothing is selected.
    ''' </summary>
    Private Sub CmdRotate45_Click(sender As Object, e As RoutedEventArgs) Handles CmdRotate45.Click, CmdRotate451.Click
        For Each obj As UIElement In IC.InkC.GetSelectedElements
            If TypeOf obj Is ContentControl
                Dim c As ContentControl = CType(obj, ContentControl)
                Dim ktit As KNImageTagItem = CType(CType(c.Content, Image).Tag, KNImageTagItem)
                ktit.RotateAngle += 45
                If ktit.RotateAngle = 360 Then ktit.RotateAngle = 0
                If ktit.RotateAngle = 0
                    c.RenderTransform = Nothing
                Else
                    Dim r As New RotateTransform(ktit.RotateAngle)
                    c.RenderTransform = r
                End If
            End If
        Next
        IC.DataChange = True
    End Sub

    Private Sub CmbTanto_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CmbTanto.SelectionChanged
        ' The selected item is a TextBlock whose Tag holds the TantosyaItem; no selection clears
        ' the name.
        If CmbTanto.SelectedIndex > -1
            Dim t As TantosyaItem = CType(CType(CmbTanto.SelectedItem, TextBlock).Tag, TantosyaItem)
            IC.Tantosya = t.Meisyo
        Else
            IC.Tantosya = ""
        End If
    End Sub

    Private Sub Tim_Tick(sender As Object, e As EventArgs) Handles Tim.Tick
        ' The timer is disabled for the whole handler so that a tick cannot re-enter while the
        ' MessageBox is open; it is re-enabled at the end.
        Tim.IsEnabled = False
        ' NewInstance holds arguments from a later launch. Index 0 is skipped, and "-c" or "/c"
        ' followed by a value selects a patient through gr.GetKanjya.
        If Not NewInstance Is Nothing AndAlso NewInstance.Length > 1
            SingleInstanceHelper.SingleInstanceApp.Helper.WindowActivate(Me)
            If NewInstance.Length > 1 Then
                For i As Integer = 1 To NewInstance.Length - 1
                    Dim s As String = StrConv(NewInstance(i), VbStrConv.Lowercase)
                    If s = "-c" OrElse s = "/c" Then
                        If NewInstance.Length > i + 1
                            Dim kj As KanjyaItem = gr.GetKanjya(NewInstance(i + 1), False)
                            If kj Is Nothing Then Exit For
                            ' The lock-file prompt appears only when switching to a different
                            ' patient, and Cancel stops processing.
                            If KI Is Nothing OrElse kj.KaruteNo <> KI.KaruteNo Then
                                If IO.File.Exists(IO.Path.Combine(gr.GetPatientFolder(kj.KaruteNo), "Clinical", "KN.lock"))
                                    If MessageBox.Show("他のPCで操作中の可能性があります。強制的に開きますか？" & vbCrLf & "データが破損する可能性があります", "確認", MessageBoxButton.OKCancel, MessageBoxImage.Question) = MessageBoxResult.Cancel Then Exit For
                                End If
                            End If
                            If Not KI Is Nothing Then
                                ' The current patient's KN.lock is removed before KI is replaced
                                ' and SetPatient runs.
                                NFil.FileDelete(IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical", "KN.lock"))
                            End If
                            KI = kj
                            SetPatient()
                        End If
                    End If
                Next
            End If
            ' Clearing the arguments stops the next tick from processing them again.
            NewInstance = Nothing
        End If
        Tim.IsEnabled = True
    End Sub

    Private Sub CmdTatsujin_Click(sender As Object, e As RoutedEventArgs) Handles CmdTatsujin.Click, CmdTatsujin1.Click
        ' Reads a window handle stored under DEWinHandle; the default 0 means none. The window is
        ' restored if minimized, then brought to the foreground.
        Dim h As Integer = CInt(gr.regkey2.GetValue("DEWinHandle", 0))
        If h > 0
            If IsIconic(CType(h, IntPtr)) '最小化している場合：
                ShowWindowAsync(CType(h, IntPtr), SW_RESTORE)
            End If
            SetForegroundWindow(CType(h, IntPtr))
        End If
    End Sub

End Class
