' Handles the note-page commands of the main window: eraser width, stretching the note canvas,
' creating, saving, printing, renaming and deleting notes, plus a license check, preview-image
' creation, patient switching and the search pane. The handlers share the current note NowKni, the
' ink canvas IC, the settings BS and the page list SpPage. After the set of notes changes,
' MakeList rebuilds SpPage, and in menu mode (BS.KarteNoteMenuFlg) the first header and its first
' group are opened through OpenButton_Click. Guard calls such as CheckKanjya and CheckAndSave run
' first and abort the action when they return False.
Imports System.IO
Imports System.Net.Http
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports Bytescout.PDFRenderer
Imports Microsoft.WindowsAPICodePack.Shell

Partial Public Class MainWindow
    Inherits System.Windows.Window

    '消しゴム大きさ設定
    Private Sub CmdEraseWidth_Click(sender As Object, e As RoutedEventArgs) Handles CmdEraseWidth.Click, CmdEraseWidth1.Click
        ' The dialog starts with the current width, and the new width is applied only when it is
        ' confirmed.
        Dim win As New WinEraseWidth()
        win.EraseWidth = IC.EraseWidth
        win.Owner = Me
        If win.ShowDialog() = True Then
            WriteLog("消しゴム大きさ変更")
            IC.EraseWidth = win.EraseWidth
            ' Cycling the mode through Ink and back keeps erasing selected while making the mode
            ' change again, so whatever IC does on a mode change runs with the new width.
            If IC.Mode = InkCanvasEditingMode.EraseByPoint Then
                IC.Mode = InkCanvasEditingMode.Ink
                IC.Mode = InkCanvasEditingMode.EraseByPoint
            Else
                ' When the eraser is not active, it is selected as if its button were pressed.
                CmdEdit_Click(CmdEraser, Nothing)
            End If
        End If
    End Sub

    '用紙拡大
    Private Sub CmdStretch_Click(sender As Object, e As RoutedEventArgs) Handles CmdStretch.Click, CmdStretch1.Click
        If Not CheckKanjya() Then
            Exit Sub
        End If
        WriteLog("ノートサイズ伸長")
        If NowKni Is Nothing Then
            Exit Sub
        End If
        ' The current scale is kept so it can be applied again at the end, after the canvas height
        ' has grown.
        Dim Scale As Double = IC.Scale
        With IC.InkC
            ' The canvas grows by the configured stretch height, e.g. 1000 + 200 gives 1200.
            .Height = .Height + BS.KarteNoteStreachHeight
        End With
        '俗に言う罫線があるものは伸ばす
        Dim Cnt As Integer = 0
        ' Counts how many of Line1 to Line3 are positive. The first Cnt strokes are then treated
        ' as those ruled lines, e.g. with Line1 and Line3 set, Cnt is 2 and strokes 0 and 1 are
        ' stretched.
        If NowKni.Line1 > 0 Then
            Cnt += 1
        End If
        If NowKni.Line2 > 0 Then
            Cnt += 1
        End If
        If NowKni.Line3 > 0 Then
            Cnt += 1
        End If
        If Cnt > 0 Then
            For i As Integer = 0 To Cnt - 1
                ' StylusPoint is a structure, so point 1 is copied, moved down by the stretch
                ' height, removed and appended again; on a two-point line this extends the bottom
                ' end.
                With IC.InkC.Strokes(i).StylusPoints
                    Dim ps As StylusPoint = .Item(1)
                    ps.Y = ps.Y + BS.KarteNoteStreachHeight
                    .RemoveAt(1)
                    .Add(ps)
                End With
            Next
        End If
        IC.SetScale(True, Scale)
    End Sub

    '新規ノート作成
    Private Sub CmdNew_Click(sender As Object, e As RoutedEventArgs) Handles CmdNew.Click, CmdNew1.Click
        If Not CheckKanjya() Then
            Exit Sub
        End If
        If CheckAndSave() = False Then
            Exit Sub
        End If
        Dim win As New WinNew()
        win.gr = gr
        win.BS = BS
        win.Owner = Me
        If win.ShowDialog = True Then
            WriteLog("新規ボタン押下")
            CmdSearch.IsChecked = False
            ' Hides the search column so it matches the unchecked search toggle.
            MainGrid.ColumnDefinitions(2).Width = New GridLength(0, GridUnitType.Pixel)
            NowKni = win.ReturnKnItem
            ' The new note number is one more than the highest existing number, or 1 when there
            ' are none: numbers 1, 2 and 5 give 6, so gaps are not reused.
            If KL Is Nothing OrElse KL.Count = 0 Then
                NowKni.No = 1
            Else
                NowKni.No = KL.Select(Function(c) c.No).Max + 1
            End If
            ButtonCheckChange(0)
            DataOpen()
        End If
    End Sub

    '保存
    Private Sub CmdSave_Click(sender As Object, e As RoutedEventArgs) Handles CmdSave.Click, CmdSave1.Click
        ' Saving needs an open note; True makes DataSaveSub show the save notice.
        If NowKni IsNot Nothing Then
            DataSaveSub(True)
        End If
    End Sub
    ''' <summary>
    ''' Saves through DataSave and, on success, updates the page list so the saved note is listed
    ''' and selected. NewFlg is read before DataSave, so it reflects the note's state before saving.
    ''' </summary>
    Private Sub DataSaveSub(BKFlg As Boolean)
        Dim NewFlg As Boolean = NowKni.NewFlg
        If DataSave(BKFlg) Then
            If BKFlg Then
                UI.ShowSave(Me.FindResource("BG"), Me.FindResource("BD"), Me, 500)
            End If
            ' Only a new note needs the list rebuilt, because an existing note is already listed.
            If NewFlg = True Then
                MakeList()
            End If
            ' In menu mode SpPage holds header buttons, each followed directly by its StackPanel.
            ' The year button whose Tag is the registration year plus 年 is found and its panel
            ' opened, then inside it the KbnName button and its following panel, so the note's
            ' entry becomes visible.
            If BS.KarteNoteMenuFlg Then
                For i As Integer = 0 To SpPage.Children.Count - 1
                    If TypeOf (SpPage.Children(i)) Is Button Then
                        Dim btn As Button = SpPage.Children(i)
                        If btn.Tag = NowKni.Torokubi.Year.ToString & "年" Then
                            Dim sp As StackPanel = SpPage.Children(i + 1)
                            If sp.Visibility = Visibility.Collapsed Then
                                OpenButton_Click(btn, Nothing)
                            End If
                            For k As Integer = 0 To sp.Children.Count - 1
                                If TypeOf (sp.Children(k)) Is Button Then
                                    Dim btn2 As Button = sp.Children(k)
                                    If btn2.Tag = NowKni.KbnName Then
                                        Dim sp2 As StackPanel = sp.Children(k + 1)
                                        If sp2.Visibility = Visibility.Collapsed Then
                                            OpenButton_Click(btn2, Nothing)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
                ' The checked state is cleared with 0 and then set for the saved note's number.
                ButtonCheckChange(0)
                ButtonCheckChange(NowKni.No)
            Else
                If NewFlg = True Then
                    'KbnのはCollapsedなので押下処理をしないとBindingされず表示されない
                    CType(SpPage.Children(0), ToggleButton).IsChecked = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Printing needs an open note; the print dialog gets this window and the shared folder,
    ''' settings and UI objects.
    ''' </summary>
    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click, CmdPrint1.Click
        If NowKni Is Nothing Then
            MessageBox.Show("印刷するノートを選択してください", "エラー", MessageBoxButton.OK, MessageBoxImage.Information)
            Return
        Else
            WriteLog("印刷ボタン押下")
            Dim win As New WinPrint
            win.Owner = Me
            win.MWindow = Me
            win.TempFolder = TempFolder
            win.gr = gr
            win.BS = BS
            win.UI = UI
            win.ShowDialog()
        End If

    End Sub
    Private Sub tSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles tSearch.KeyDown
        ' Enter in the search box runs the search as if the search button were clicked.
        If e.Key = Key.Enter Then
            CmdSearchRun_Click(CmdSearchRun, Nothing)
        End If
    End Sub

    'ListBox名前変更
    Private Sub MnuReName_Click(sender As Object, e As RoutedEventArgs)
        ' Renaming is refused while ink changes are unsaved, because the current note is closed
        ' and the list rebuilt below, which would drop those changes.
        If IC.DataChange = True Then
            MessageBox.Show("先に保存を行ってください。", "確認", MessageBoxButton.OK, MessageBoxImage.Information)
            Return
        End If
        ' The menu item's Tag carries the note item, and its DataContext is the toggle button
        ' whose Tag shows the name.
        Dim itm As KNItem = CType(CType(sender, MenuItem).Tag, KNItem)
        Dim WinN As New WinChangeMeisyo()
        WinN.Owner = Me
        WinN.tMeisyo.Text = itm.Name
        If WinN.ShowDialog = True Then
            itm.Name = WinN.tMeisyo.Text
            CType(CType(sender, MenuItem).DataContext, ToggleButton).Tag = itm.Name
            ' The renamed item is written back to its own file in the patient's Clinical folder,
            ' e.g. note number 3 goes to KN3.xml.
            GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical", "KN" & itm.No & ".xml"), itm, GetType(KNItem), False, Nothing)

            ' The open note is closed before the list is rebuilt, so no view points at an entry
            ' that is about to be replaced.
            IC.InkC.Visibility = Visibility.Collapsed
            NowKni = Nothing

            MakeList()
            ' The Count > 1 checks ensure both a header button and its panel exist before the
            ' first year and its first group are opened.
            If BS.KarteNoteMenuFlg Then
                If SpPage.Children.Count > 1 Then
                    OpenButton_Click(SpPage.Children(0), Nothing)
                    Dim sp As StackPanel = SpPage.Children(1)
                    If sp.Children.Count > 1 Then
                        OpenButton_Click(sp.Children(0), Nothing)
                    End If
                End If
            End If
        End If
    End Sub

    '削除
    Private Sub MnuDelete_Click(sender As Object, e As RoutedEventArgs)
        ' Pending changes are dealt with first, then the deletion is confirmed.
        If CheckAndSave() = False Then
            Exit Sub
        End If
        Dim itm As KNItem = CType(CType(sender, MenuItem).Tag, KNItem)
        If MessageBox.Show("削除してもよろしいでしょうか", "確認", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
            WriteLog("データ削除：" & System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical", "KN" & itm.No & ".xml"))
            IC.InkC.Visibility = Visibility.Collapsed

            ' KNFile.Delete receives the Clinical folder and the note number; the list is then
            ' rebuilt without that note.
            KNFile.Delete(Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical"), itm.No)
            MakeList()
            If BS.KarteNoteMenuFlg Then
                If SpPage.Children.Count > 1 Then
                    OpenButton_Click(SpPage.Children(0), Nothing)
                    Dim sp As StackPanel = SpPage.Children(1)
                    If sp.Children.Count > 1 Then
                        OpenButton_Click(sp.Children(0), Nothing)
                    End If
                End If
            End If
        End If
    End Sub

    Private Function CheckLicense() As Boolean
        Try
            ' Returns True without contacting the service while the stored expiry is at least 7
            ' days away: an expiry on the 20th with today the 10th gives the 13th, which is not
            ' before the 10th. A failure in this check falls through to the online check.
            If IInfo.KNYukoKigen.AddDays(-7) >= Today Then
                Return True
            End If
        Catch ex As Exception

        End Try
        Dim req As New KNRequestData
        req.pid = IInfo.KNCode
        req.tel = IInfo.TEL
        Dim client As New HttpClient()
        client.BaseAddress = New Uri("https://knwapi.example/api/")
        client.DefaultRequestHeaders.Accept.Clear()
        client.DefaultRequestHeaders.Accept.Add(New Headers.MediaTypeWithQualityHeaderValue("application/json"))
        ' The request sends pid and tel and is limited to 3 seconds.
        client.Timeout = TimeSpan.FromMilliseconds(3000)
        Try
            ' Result blocks the calling thread until the response or the timeout; any exception is
            ' swallowed and control falls to the final expiry check.
            Dim response As HttpResponseMessage = client.PostAsJsonAsync("CheckLicense", req).Result
            If response.IsSuccessStatusCode Then
                Dim res As KNResultData = response.Content.ReadAsAsync(Of KNResultData).Result
                If res IsNot Nothing Then
                    If Not String.IsNullOrEmpty(res.rdata) Then
                        If Not String.IsNullOrEmpty(res.ddata) Then
                            ' ddata is stored whenever rdata is non-empty, even if rdata then
                            ' fails to match.
                            RecTextLicense = res.ddata
                        End If
                        ' On a match, the new expiry is the last day of this month when today is
                        ' before the 16th, otherwise the last day of next month. Day 10 of a
                        ' 30-day month gives the 30th; day 20 gives the last day of the following
                        ' month, and AddMonths carries December into January of the next year.
                        If res.rdata = NPassword.GetStretchedPassword(req.pid, req.tel) Then
                            Dim Salice As Date = Date.MinValue
                            If Today.Day < 16 Then
                                Salice = New Date(Today.Year, Today.Month, Date.DaysInMonth(Today.Year, Today.Month))
                            Else
                                Dim mon As Date = Today.AddMonths(1)
                                Salice = New Date(mon.Year, mon.Month, Date.DaysInMonth(mon.Year, mon.Month))
                            End If

                            ' The expiry is stored through gr only when it actually changes.
                            If IInfo.KNYukoKigen <> Salice Then
                                IInfo.KNYukoKigen = Salice
                                gr.SetIinInfo(IInfo)
                            End If

                            Return True

                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Try
            ' When the service is unreachable or does not match, the license still holds until the
            ' stored expiry itself passes, giving up to 7 days on the stored date alone.
            If IInfo.KNYukoKigen >= Today Then
                Return True
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    Private Sub IC_ChangeToMove(sender As Object, e As EventArgs) Handles IC.ChangeToSelect
        ' When IC raises ChangeToSelect, the select tool is chosen as if its button were pressed.
        CmdEdit_Click(CmdSelect, Nothing)
    End Sub
    ''' <summary>
    ''' Makes a JPEG preview in TempFolder named after the source's base name, so a.pdf and a.mp4
    ''' both map to a.jpg. PDFs go through the PDF renderer and other files use the shell's
    ''' extra-large thumbnail. It returns the path, or an empty string after any exception.
    ''' </summary>
    Private Function SetTempFile(fn As String) As String
        Dim fi As New FileInfo(fn)
        Try
            Dim ext As String = fi.Extension.ToLower
            Dim tmp As String = NFil.GetFullPath(TempFolder, Path.GetFileNameWithoutExtension(fi.Name) & ".jpg")
            If ext = ".pdf" Then
                Dim pdfr As New RasterRenderer("demo@vendor.example", "YOUR-PDFRENDERER-KEY")
                pdfr.LoadDocumentFromFile(fi.FullName)
                pdfr.Save(tmp, RasterImageFormat.Jpeg, 0, -1, 500)
            Else
                Dim shell As ShellObject = ShellFile.FromFilePath(fi.FullName)
                Dim bmp As System.Drawing.Bitmap = shell.Thumbnail.ExtraLargeBitmap
                bmp.Save(tmp, System.Drawing.Imaging.ImageFormat.Jpeg)
            End If
            ' Decoration happens only when NFil.FileExt accepts the written file.
            If NFil.FileExt(tmp) Then
                ' Video thumbnails get a film-strip frame. For a 200×100 image the pen is 10 px
                ' wide with bands at y = 5 and 95, and ten white 10×6 holes at x = 0, 20, …, 180
                ' and y = 2 and 92.
                If ext = ".mp4" Or ext = ".mpg" Or ext = ".avi" Or ext = ".flv" Or ext = ".mov" Or ext = ".wmv" Or ext = ".avchd" Or ext = ".m2ts" Or ext = ".mts" Then
                    '動画はサムネイルにフィルム風の枠を書く。
                    Dim bmp As System.Drawing.Bitmap = Functions.ReadImageFromStream(tmp)

                    If Not bmp Is Nothing Then
                        Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
                        Dim pen As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Brushes.Black, bmp.Height / 10)
                        g.DrawLine(pen, 0, CSng(bmp.Height * 0.05), bmp.Width, CSng(bmp.Height * 0.05))
                        g.DrawLine(pen, 0, CSng(bmp.Height * 0.95), bmp.Width, CSng(bmp.Height * 0.95))
                        For i As Integer = 0 To 9
                            Dim rect As New System.Drawing.Rectangle
                            rect.Width = bmp.Width * 0.05
                            rect.Height = bmp.Height * 0.06
                            rect.X = bmp.Width * i / 10
                            rect.Y = bmp.Height * 0.02
                            g.FillRectangle(System.Drawing.Brushes.White, rect)
                            rect.Y = bmp.Height * 0.92
                            g.FillRectangle(System.Drawing.Brushes.White, rect)
                        Next
                        ' The decorated image overwrites the same temporary file.
                        bmp.Save(tmp, System.Drawing.Imaging.ImageFormat.Jpeg)
                    End If
                End If
            End If
            Return tmp
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Sub SetPatient()
        ' The open note is closed first in both branches.
        IC.InkC.Visibility = Visibility.Collapsed
        NowKni = Nothing

        ' With no patient, the header, image list, page list and picture pane are all cleared, and
        ' the picture pane handler runs with its toggles unchecked.
        If KI Is Nothing Then
            NowKni = Nothing
            tKanjya.Text = ""
            IC.KI = Nothing
            IL.Clear()
            LoadILFlg = False
            SpPage.Children.Clear()
            CmdPicHyoji.IsChecked = False
            CmdPicHyoji1.IsChecked = False
            CmdPicHyoji_Click(Nothing, Nothing)
        Else
            ' The Clinical folder is created first, so KNFile.Lock and later note files always
            ' have it.
            If IO.Directory.Exists(Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical")) = False Then
                IO.Directory.CreateDirectory(Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical"))
            End If
            KNFile.Lock(Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical"))

            ' The image list is reset for the new patient, and the picture pane is refreshed only
            ' when it is showing.
            LoadILFlg = False
            IL.Clear()
            If CmdPicHyoji.IsChecked = True Then
                CmdPicHyoji_Click(Nothing, Nothing)
            End If
            ' Age is recomputed from the birth date every time a patient is set.
            KI.Nenrei = gr.GetAge(KI.Tanjyobi)

            tKanjya.Text = KI.KaruteNo & " " & KI.KanjyaMei & " " & KI.SexName & " "
            ' Age and birth date are appended only when a birth date is set, i.e. not
            ' Date.MinValue.
            If KI.Tanjyobi <> Date.MinValue Then
                tKanjya.Text += KI.Nenrei & "才(" & KI.Tanjyobi.ToString("yyyy/MM/dd") & ")"
            End If
            ' The staff line shows whichever of the doctor and DH names are non-empty, both joined
            ' by a slash, or nothing.
            If KI.TantoIshi <> "" And KI.TantoEiseishi <> "" Then
                tTanto.Text = "担当Dr:" & KI.TantoIshi & " / 担当DH:" & KI.TantoEiseishi
            ElseIf KI.TantoIshi <> "" Then
                tTanto.Text = "担当Dr:" & KI.TantoIshi
            ElseIf KI.TantoEiseishi <> "" Then
                tTanto.Text = "担当DH:" & KI.TantoEiseishi
            Else
                tTanto.Text = ""
            End If

            IC.KI = KI
            MakeList()

            If BS.KarteNoteMenuFlg Then
                If SpPage.Children.Count > 1 Then
                    OpenButton_Click(SpPage.Children(0), Nothing)
                    Dim sp As StackPanel = SpPage.Children(1)
                    If sp.Children.Count > 1 Then
                        OpenButton_Click(sp.Children(0), Nothing)
                    End If
                End If
            End If
        End If

    End Sub

#Region "検索"
    Private Sub CmdSearcn_Click(sender As Object, e As RoutedEventArgs) Handles CmdSearch.Click
        ' Search works only with an open note; otherwise the toggle is forced back off.
        If NowKni Is Nothing Then
            CmdSearch.IsChecked = False
        Else
            WriteLog("検索押下")
            OpenSearchGrid(CmdSearch.IsChecked.Value)
        End If
    End Sub
    Private Sub OpenSearchGrid(Open As Boolean)
        ' Opening widens the third grid column to 200 px and focuses the search box. Closing
        ' collapses it, clears the results and sets every TextBox on the canvas back to a white
        ' background.
        If Open Then
            MainGrid.ColumnDefinitions(2).Width = New GridLength(200, GridUnitType.Pixel)
            tSearch.Focus()
        Else
            MainGrid.ColumnDefinitions(2).Width = New GridLength(0, GridUnitType.Pixel)
            ListResult.Items.Clear()
            For Each item As Object In IC.InkC.Children
                If TypeOf item Is System.Windows.Controls.TextBox Then
                    CType(item, TextBox).Background = New SolidColorBrush(System.Windows.Media.Colors.White)
                End If
            Next
        End If
    End Sub
#End Region

End Class
