' Saves the current page's ink and placed objects, builds the left-hand page list, and handles the
' zoom, pen-colour and text-border buttons. DataSave first rebuilds NowKni's image and text
' collections from the canvas children through MakeSaveCollection. It then writes the canvas
' strokes to an .isf file by way of a temp file and serializes NowKni to an .xml file in the same
' Clinical folder. The page list is made of header Button and child StackPanel pairs created by
' AddButton2, and AddButton3 and OpenButton_Click both rely on each child panel sitting directly
' after its header. PageButton_Click saves pending work through CheckAndSave before it switches
' NowKni and calls DataOpen.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Fills derived search fields on every loaded page: a normalized SearchText for each text item
    ''' and a per-digit ShishikiArray for each image item. Each item has its own Try, so one failing
    ''' item is logged and the loop goes on with the next.
    ''' </summary>
    Private Sub SetSearchText()
        Try
            If KL IsNot Nothing Then
                For Each kni As KNItem In KL
                    If kni.TextCollection IsNot Nothing Then
                        For Each knt As KNTextItem In kni.TextCollection
                            Try
                                ' SearchText is computed only when empty, so a value already
                                ' present is kept as is. The Text is converted to hiragana, then
                                ' to narrow width, then to lower case, so that searches can ignore
                                ' kana type, width and case, for example full-width "ＡＢＣ" becomes
                                ' "abc".
                                If String.IsNullOrEmpty(knt.SearchText) Then
                                    '才ス４）0.半角・全角・大文字小文字生成
                                    knt.SearchText = StrConv(StrConv(StrConv(knt.Text, VbStrConv.Hiragana), VbStrConv.Narrow), VbStrConv.Lowercase)
                                End If
                            Catch ex As Exception
                                WriteLog("SetSearchText TextCollection Exception" & vbCrLf & ex.Message.ToString)
                            End Try
                        Next
                    End If
                    If kni.ImageCollection IsNot Nothing Then
                        For Each kni2 As KNImageItem In kni.ImageCollection
                            Try
                                ' The array is reallocated on every call with indexes 0 to 50;
                                ' index 0 is never written, and positions 1 to 50 stay zero unless
                                ' Shishiki is exactly 50 characters long.
                                kni2.ShishikiArray = New Integer(50) {}
                                If kni2.Shishiki.Length = 50 Then
                                    For i As Integer = 1 To 50
                                        ' Character i of Shishiki goes to index i through an
                                        ' implicit string-to-Integer conversion. For example, "12"
                                        ' at the start gives ShishikiArray(1)=1 and
                                        ' ShishikiArray(2)=2, and a non-digit character throws and
                                        ' is logged below.
                                        kni2.ShishikiArray(i) = kni2.Shishiki.Substring(i - 1, 1)
                                    Next
                                End If
                            Catch ex As Exception
                                WriteLog("SetSearchText ImageCollection Exception" & vbCrLf & ex.Message.ToString)
                            End Try
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            WriteLog("SetSearchText Exception" & vbCrLf & ex.Message.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Returns True only when the backup, the ISF write, the XML write and the removal of queued
    ''' files all finish without an error. Any failure shows a message and returns False, and the
    ''' "saved" flags further down are then left unchanged. BKFlg is passed through to the XML save.
    ''' </summary>
    Private Function DataSave(Optional ByVal BKFlg As Boolean = True) As Boolean
        Dim rt As Boolean = False
        ' Path.GetExtension(".isf") yields ".isf". For page No 12, fname2 is "KN12", so the backup
        ' targets the same KN12.isf name that is written below.
        Dim fext As String = Path.GetExtension(".isf")
        Dim fname2 As String = Path.GetFileNameWithoutExtension("KN" & CStr(NowKni.No))

        Dim BkFolder As String = Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical")
        Try
            ' The backup runs before anything is overwritten; if it throws, the outer Catch
            ' reports the failure and nothing new is written.
            KNFile.Backup(BkFolder, fname2, fext)


            ' This must run before the XML serialization, because it replaces NowKni's image and
            ' text collections with the current canvas contents.
            MakeSaveCollection()
            '1）ISFファイル生成処理

            Dim TmpBase As String = Path.GetTempFileName
            ' GetTempFileName creates an empty file at TmpBase. The strokes go to a second path
            ' with ".isf" appended, so both paths are deleted in the Finally block.
            Dim TmpFn As String = TmpBase & ".isf"
            Try
                Using fs As New FileStream(TmpFn, FileMode.Create)
                    IC.InkC.Strokes.Save(fs)
                    fs.Flush()
                    fs.Close()
                End Using
                '保存処理
                If Not NFil.FileCopy(TmpFn, Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical", "KN" & CStr(NowKni.No) & ".isf"), False) Then
                    System.Windows.MessageBox.Show("データ保存に失敗しました。ネットワークまたはディスクをご確認ください(ISFコピー失敗)", "確認", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
                    rt = False
                    Return rt
                End If
                NFil.FileDelete(TmpFn)
            Catch ex As Exception
                System.Windows.MessageBox.Show("データ保存に失敗しました。ネットワークまたはディスクをご確認ください(ISF保存例外失敗)", "確認", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
                If DebugFlg Then
                    WriteLog("SAVE（失敗）:" & Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical", "KN" & CStr(NowKni.No) & ".isf"))
                    WriteLog("SAVE（例外）:" & ex.Message.ToString)
                End If
                rt = False
                Return rt
            Finally
                Try
                    ' The Finally block also runs on the early Returns above. File.Delete does not
                    ' throw for a missing file, and any other error is swallowed so that cleanup
                    ' cannot change the result.
                    File.Delete(TmpFn)
                    File.Delete(TmpBase)
                Catch ex As Exception

                End Try
            End Try

            'xmlシリアライズ
            If GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical", "KN" & CStr(NowKni.No) & ".xml"), NowKni, GetType(KNItem), BKFlg, Nothing) = False Then
                System.Windows.MessageBox.Show("データ保存に失敗しました。ネットワークまたはディスクをご確認ください(XML保存失敗)", "確認", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
                rt = False
                Return rt
            End If

            ' Files queued in IC.RemoveFileList are deleted only after both the ISF and the XML
            ' saves succeeded, and the list is then cleared so they are not processed again.
            If IC.RemoveFileList.Count > 0 Then
                For Each fn As String In IC.RemoveFileList
                    NFil.FileDelete(fn)
                Next
                IC.RemoveFileList.Clear()
            End If
        Catch ex As Exception
            System.Windows.MessageBox.Show("データ保存に失敗しました。ネットワークまたはディスクをご確認ください(DataSave例外失敗)", "確認", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
            If DebugFlg Then
                WriteLog("SAVE（失敗）:" & Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical", "KN" & CStr(NowKni.No) & ".xml"))
                WriteLog("SAVE（例外）:" & ex.Message.ToString)
            End If

            rt = False
            Return rt
        End Try

        ' These steps are reached only on full success: the change flag is cleared, the page is no
        ' longer marked new, and the page list is rebuilt by MakeList.
        IC.DataChange = False

        NowKni.NewFlg = False
        MakeList()

        If DebugFlg Then
            WriteLog("SAVE:" & Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical", "KN" & CStr(NowKni.No) & ".xml"))
        End If

        rt = True

        Return rt

    End Function

    ''' <summary>
    ''' Converts each canvas child into a serializable record. A ContentControl must hold an Image
    ''' whose Tag is a KNImageTagItem, and a TextBox is read for its text and style. Children of any
    ''' other type are ignored, and each control's DataContext is pointed at its new record.
    ''' </summary>
    Private Sub MakeSaveCollection()
        NowKni.Height = IC.InkC.Height

        NowKni.ImageCollection = New System.Collections.Generic.List(Of KNImageItem)
        NowKni.TextCollection = New System.Collections.Generic.List(Of KNTextItem)

        For Each obj In IC.InkC.Children
            If TypeOf obj Is ContentControl Then
                Dim cst As System.Windows.Controls.ContentControl = CType(obj, Controls.ContentControl)
                Dim cs As KNImageTagItem = CType(CType(cst.Content, Image).Tag, KNImageTagItem)

                Dim kni As New KNImageItem

                kni.ii = cs.ii
                If kni.ii Is Nothing Then
                    ' The image path is resolved against the base folder only when ii is set and
                    ' its SchemaFlg is 1. In every other case, including a null ii, it is resolved
                    ' against the patient folder.
                    kni.Filename = Functions.GetDynamicFileName(cs.FileName, gr.GetPatientFolder(KI.KaruteNo))
                Else
                    If kni.ii.SchemaFlg = 1 Then
                        kni.Filename = Functions.GetDynamicFileName(cs.FileName, gr.GetBaseFolder())
                    Else
                        kni.Filename = Functions.GetDynamicFileName(cs.FileName, gr.GetPatientFolder(KI.KaruteNo))
                    End If
                End If
                kni.X = InkCanvas.GetLeft(cst)
                kni.Y = InkCanvas.GetTop(cst)
                kni.Shishiki = cs.Shishiki
                ' A KNDateItem in the control's Tag carries the registration and update metadata;
                ' without a Tag these fields keep the defaults of the new record.
                If cst.Tag IsNot Nothing Then
                    Dim knd As KNDateItem = CType(cst.Tag, KNDateItem)
                    kni.LastWrite = knd.LastWrite
                    kni.Torokubi = knd.Torokubi
                    kni.Torokusya = knd.Torokusya
                    kni.Koshinsya = knd.Koshinsya
                End If

                ' WPF reports NaN for an unset (auto) Width or Height, so W and H are copied only
                ' when an explicit size exists.
                If Not System.Double.IsNaN(cst.Width) Then
                    kni.W = cst.Width
                End If
                If Not System.Double.IsNaN(cst.Height) Then
                    kni.H = cst.Height
                End If
                kni.RotateAngle = cs.RotateAngle

                NowKni.ImageCollection.Add(kni)

                cst.DataContext = kni

            ElseIf TypeOf obj Is TextBox Then

                Dim ns As TextBox = CType(obj, TextBox)
                Dim kni As New KNTextItem

                kni.Text = ns.Text
                kni.FontSize = ns.FontSize
                ' A zero thickness on every side is stored as NoBorderFlg. Otherwise the border
                ' colour is stored as a string from ColorConverter, for example "#FFFF0000" for
                ' red, which requires the BorderBrush to be a SolidColorBrush.
                If ns.BorderThickness = New Thickness(0) Then
                    kni.NoBorderFlg = True
                Else
                    kni.BorderColor = New System.Windows.Media.ColorConverter().ConvertToString(CType(ns.BorderBrush, SolidColorBrush).Color)
                End If
                kni.PenColor = New System.Windows.Media.ColorConverter().ConvertToString(CType(ns.Foreground, SolidColorBrush).Color)
                ' A read-only text box is saved with TimeStamp set to True.
                If ns.IsReadOnly = True Then
                    kni.TimeStamp = True
                End If
                If ns.Tag IsNot Nothing Then
                    Dim knd As KNDateItem = CType(ns.Tag, KNDateItem)
                    kni.LastWrite = knd.LastWrite
                    kni.Torokubi = knd.Torokubi
                    kni.Torokusya = knd.Torokusya
                    kni.Koshinsya = knd.Koshinsya
                End If
                If Not System.Double.IsNaN(ns.Width) Then
                    kni.W = ns.Width
                End If
                If Not System.Double.IsNaN(ns.Height) Then
                    kni.H = ns.Height
                End If
                kni.X = InkCanvas.GetLeft(ns)
                kni.Y = InkCanvas.GetTop(ns)

                NowKni.TextCollection.Add(kni)
                ns.DataContext = kni
            End If
        Next
    End Sub


    ''' <summary>
    ''' Adds a flat page toggle button at the end of SpPage. The first button gets a 20-pixel top
    ''' margin and later ones get 10. The context menu carries the page item in each entry's Tag,
    ''' and the rename entry also gets the button as its DataContext.
    ''' </summary>
    Private Function AddButton(ByVal kii As KNItem) As Controls.Primitives.ToggleButton
        Dim tb As New ToggleButton

        tb.FocusVisualStyle = Nothing

        tb.Tag = kii.Name

        tb.Width = 140
        tb.Height = 32

        If SpPage.Children.Count = 0 Then
            tb.Margin = New Thickness(20, 20, 0, 0)
        Else
            tb.Margin = New Thickness(20, 10, 0, 0)
        End If
        tb.Template = FindResource("LeftToggleButtonTemplate")
        tb.VerticalAlignment = VerticalAlignment.Top
        tb.HorizontalAlignment = HorizontalAlignment.Left
        tb.DataContext = kii

        AddHandler tb.Click, AddressOf PageButton_Click

        SpPage.Children.Add(tb)
        Dim cm As ContextMenu = New ContextMenu
        cm.Tag = tb

        Dim mi As MenuItem = New MenuItem
        mi.Header = "名前の変更"
        mi.Tag = kii
        mi.DataContext = tb
        cm.Items.Add(mi)
        AddHandler mi.Click, AddressOf MnuReName_Click

        Dim mi2 As MenuItem = New MenuItem
        mi2.Header = "削除"
        mi2.Tag = kii
        cm.Items.Add(mi2)
        AddHandler mi2.Click, AddressOf MnuDelete_Click

        tb.ContextMenu = cm

        Return tb

    End Function

    ''' <summary>
    ''' Adds a page button inside the year/category tree instead of the flat list. It searches
    ''' SpPage for a year header whose Year matches the page's Torokubi year, then searches that
    ''' year's panel for a category header whose KbnName matches. The button goes into the panel
    ''' that follows the matched category header.
    ''' </summary>
    Private Function AddButton3(ByVal kii As KNItem) As Controls.Primitives.ToggleButton
        Dim tb As New ToggleButton

        tb.FocusVisualStyle = Nothing

        tb.Tag = kii.Name

        tb.Width = 120
        tb.Height = 27
        tb.Margin = New Thickness(40, 10, 0, 0)

        tb.Template = FindResource("LeftToggleButtonTemplate")
        tb.VerticalAlignment = VerticalAlignment.Top
        tb.HorizontalAlignment = HorizontalAlignment.Left
        tb.DataContext = kii

        AddHandler tb.Click, AddressOf PageButton_Click

        Dim sp As Controls.StackPanel = Nothing


        ' The search relies on the AddButton2 layout, where the StackPanel at i+1 belongs to the
        ' header Button at i. Exit For leaves only the inner loop, so a later matching year header
        ' can still overwrite sp.
        For i As Integer = 0 To SpPage.Children.Count - 1 Step 1
            If TypeOf SpPage.Children(i) Is Button Then
                Dim aa As ButtonItemClass = CType(CType(SpPage.Children(i), Button).DataContext, ButtonItemClass)
                If aa.Year = kii.Torokubi.Year Then
                    Dim tpsp As StackPanel = CType(SpPage.Children(i + 1), StackPanel)
                    For j As Integer = 0 To tpsp.Children.Count - 1 Step 1
                        If TypeOf tpsp.Children(j) Is Button Then
                            Dim bb As ButtonItemClass = CType(CType(tpsp.Children(j), Button).DataContext, ButtonItemClass)
                            If kii.KbnName = bb.KbnName Then
                                sp = CType(tpsp.Children(j + 1), StackPanel)
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        Next

        ' When no year/category pair matches, the button is still built and returned but is never
        ' placed in the visual tree.
        If Not sp Is Nothing Then
            sp.Children.Add(tb)
        End If

        Dim cm As ContextMenu = New ContextMenu
        cm.Tag = tb

        Dim mi As MenuItem = New MenuItem
        mi.Header = "名前の変更"
        mi.Tag = kii
        mi.DataContext = tb
        cm.Items.Add(mi)
        AddHandler mi.Click, AddressOf MnuReName_Click

        Dim mi2 As MenuItem = New MenuItem
        mi2.Header = "削除"
        mi2.Tag = kii
        mi.DataContext = tb
        cm.Items.Add(mi2)
        AddHandler mi2.Click, AddressOf MnuDelete_Click

        tb.ContextMenu = cm
        Return tb

    End Function


    ''' <summary>
    ''' Creates a group header button and an initially collapsed StackPanel directly after it in
    ''' psp, and returns that panel so that the caller can nest further groups or page buttons in
    ''' it. Level 2 headers are 140 wide with a 20-pixel indent; any other level is 130 wide with a
    ''' 30-pixel indent.
    ''' </summary>
    Private Function AddButton2(n As String, n2 As String, lvl As Integer, ByVal psp As StackPanel) As StackPanel
        Dim tb As New Button

        tb.FocusVisualStyle = Nothing

        tb.Tag = n

        Dim bi As New ButtonItemClass

        bi.KbnName = n
        bi.Year = n2
        bi.Lvl = lvl

        tb.DataContext = bi

        tb.Template = FindResource("ButtonTemplate5")
        tb.VerticalAlignment = VerticalAlignment.Top
        tb.HorizontalAlignment = HorizontalAlignment.Left

        If lvl = 2 Then
            tb.Width = 140
            tb.Margin = New Thickness(20, 20, 0, 0)
        Else
            tb.Width = 130
            tb.Margin = New Thickness(30, 10, 0, 0)
        End If
        tb.Height = 32
        AddHandler tb.Click, AddressOf OpenButton_Click

        psp.Children.Add(tb)
        Dim sp As New Controls.StackPanel
        psp.Children.Add(sp)
        sp.Visibility = Visibility.Collapsed

        Return sp
    End Function

    ''' <summary>
    ''' Expands or collapses a group by toggling the StackPanel that sits right after the clicked
    ''' header in its parent.
    ''' </summary>
    Private Sub OpenButton_Click(sender As Object, e As RoutedEventArgs)
        Dim ts As Button = CType(sender, Button)
        Dim tsp As StackPanel = CType(ts.Parent, Windows.Controls.StackPanel)

        Dim i As Integer = tsp.Children.IndexOf(ts)
        If i > -1 Then
            Dim tdsp As StackPanel = CType(tsp.Children(i + 1), Windows.Controls.StackPanel)
            If tdsp.Visibility = Visibility.Visible Then
                tdsp.Visibility = Visibility.Collapsed
            Else
                tdsp.Visibility = Visibility.Visible
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches the shown page. Clicking the current page again only forces its toggle back to
    ''' checked, because a toggle click would otherwise uncheck it. The switch happens only when
    ''' CheckAndSave returns True; the search column is then closed by setting its width to zero
    ''' before the chosen page is loaded.
    ''' </summary>
    Private Sub PageButton_Click(sender As Object, e As RoutedEventArgs)
        If CheckKanjya() = False Then Exit Sub
        WriteLog("左側ページボタン押下")

        If NowKni IsNot Nothing Then
            Dim kni As KNItem = CType(CType(sender, Controls.Primitives.ToggleButton).DataContext, KNItem)
            If NowKni.No = kni.No Then
                CType(sender, Controls.Primitives.ToggleButton).IsChecked = True
                Exit Sub
            End If
        End If

        If CheckAndSave() Then
            ' The sender is checked after ButtonCheckChange(0), so it ends up as the checked page
            ' button.
            ButtonCheckChange(0)
            CType(sender, ToggleButton).IsChecked = True
            CmdSearch.IsChecked = False
            MainGrid.ColumnDefinitions(2).Width = New Windows.GridLength(0, GridUnitType.Pixel)
            NowKni = CType(CType(sender, Controls.Primitives.ToggleButton).DataContext, KNItem)
            DataOpen()
        End If
    End Sub

    ''' <summary>
    ''' Both button pairs zoom by steps of 0.3, and the result is clamped to the range 0.1 to 3. For
    ''' example, 2.9 + 0.3 gives 3.2, which is clamped to 3. Stepping down from 1.0 three times
    ''' gives about 0.0999 because of floating-point error, which is then raised to 0.1.
    ''' </summary>
    Private Sub CmdZoom_Click(sender As Object, e As RoutedEventArgs) Handles CmdZoomIn.Click, CmdZoomOut.Click, CmdZoomIn1.Click, CmdZoomOut1.Click
        If CheckKanjya() = False Then Exit Sub

        Select Case CType(sender, Button).Name
            Case "CmdZoomIn", "CmdZoomIn1"
                IC.Scale += 0.3
            Case "CmdZoomOut", "CmdZoomOut1"
                IC.Scale -= 0.3
        End Select

        If IC.Scale > 3 Then IC.Scale = 3
        If IC.Scale < 0.1 Then IC.Scale = 0.1

        IC.SetScale(False, 0)
        WriteLog("ZOOMページボタン押下")
    End Sub

    Private Sub CmdPenColor_Click(sender As Object, e As RoutedEventArgs) Handles CmdPenColor.Click, CmdPenColor1.Click
        ' The selected text boxes are collected before the dialog opens. If any are selected, only
        ' their foreground changes and the pen colour stays as it was.
        Dim tbl As New Generic.List(Of TextBox)
        For Each toe As UIElement In IC.InkC.GetSelectedElements
            If TypeOf (toe) Is TextBox Then
                tbl.Add(CType(toe, TextBox))
            End If
        Next

        Dim sd As New WinPenColor()
        sd.Owner = Me
        If sd.ShowDialog() = True Then
            WriteLog("PenColor押下")
            If tbl.Count > 0 Then
                For Each tb As TextBox In tbl
                    tb.Foreground = sd.PenColor
                Next
            Else
                IC.PenColor = sd.PenColor.Color
                Dim ima As Image = CType(CmdPenColor.Content, Image)
                Dim imb As Image = CType(CmdPenColor1.Content, Image)
                ' Both pen buttons' icons are updated only for black, blue, red and yellow; for
                ' any other colour the icons keep their previous image.
                If IC.PenColor = Media.Colors.Black Then
                    ima.Source = FindResource("ResBlack")
                    imb.Source = FindResource("ResBlack")
                ElseIf IC.PenColor = Media.Colors.Blue Then
                    ima.Source = FindResource("ResBlue")
                    imb.Source = FindResource("ResBlue")
                ElseIf IC.PenColor = Media.Colors.Red Then
                    ima.Source = FindResource("ResRed")
                    imb.Source = FindResource("ResRed")
                ElseIf IC.PenColor = Media.Colors.Yellow Then
                    ima.Source = FindResource("ResYellow")
                    imb.Source = FindResource("ResYellow")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The two sets of four border-colour toggles behave as one radio group. All eight are cleared,
    ''' and then the pair matching the sender is checked, so both toolbars show the same choice.
    ''' </summary>
    Private Sub CmdBColorSelect_Click(sender As Object, e As RoutedEventArgs) Handles CmdCBBlack.Click, CmdCBRed.Click, CmdCBBlue.Click, CmdCBNone.Click, CmdCBBlack1.Click, CmdCBRed1.Click, CmdCBBlue1.Click, CmdCBNone1.Click

        Dim cb As ToggleButton = CType(sender, ToggleButton)

        CmdCBBlack.IsChecked = False
        CmdCBBlue.IsChecked = False
        CmdCBRed.IsChecked = False
        CmdCBNone.IsChecked = False

        CmdCBBlack1.IsChecked = False
        CmdCBBlue1.IsChecked = False
        CmdCBRed1.IsChecked = False
        CmdCBNone1.IsChecked = False

        Select Case cb.Name
            Case "CmdCBBlack", "CmdCBBlack1"
                CmdCBBlack.IsChecked = True
                CmdCBBlack1.IsChecked = True
                BrushColor = Media.Colors.Black
            Case "CmdCBBlue", "CmdCBBlue1"
                CmdCBBlue.IsChecked = True
                CmdCBBlue1.IsChecked = True
                BrushColor = Media.Colors.Blue
            Case "CmdCBRed", "CmdCBRed1"
                CmdCBRed.IsChecked = True
                CmdCBRed1.IsChecked = True
                BrushColor = Media.Colors.Red
            Case "CmdCBNone", "CmdCBNone1"
                CmdCBNone.IsChecked = True
                CmdCBNone1.IsChecked = True
                BrushColor = Nothing
        End Select

        ' The chosen colour, or Nothing for "none", is passed to the canvas as the text border
        ' colour. CmdEdit_Click is then invoked as though CmdText had been clicked.
        IC.TextBorderColor = BrushColor

        CmdEdit_Click(CmdText, Nothing)
        WriteLog("BrushColor押下")

    End Sub

End Class
