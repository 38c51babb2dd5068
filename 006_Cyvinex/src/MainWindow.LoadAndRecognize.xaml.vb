' Builds the ink page for the current note record, NowKni, and turns selected handwriting into
' text. DataOpen resets the IC canvas to the record's size and guide lines, then loads saved
' strokes or draws the guide lines as strokes. It then places the background image, image items
' and text items, and finally resets scroll, undo history and the change flag. CmdRecognize_Click
' takes the selected strokes from the same canvas, runs Microsoft.Ink recognition on them and puts
' the resulting text in their place.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Ink
Imports BaseSetting
Imports UIHelper

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "カルテデータ読込・新規作成"
    Private Async Sub DataOpen()
        NotAction = True

        ' The canvas takes NowKni's size and restarts at scale 1.0. Strokes, children, the removal
        ' list, the background control and the undo list are emptied so nothing from the previous
        ' page carries over.
        Me.IC.InkC.Width = CInt(Me.NowKni.Width)
        Me.IC.InkC.Height = CInt(Me.NowKni.Height)
        Me.IC.Scale = 1.0
        Me.IC.InkC.Children.Clear()
        Me.IC.InkC.Strokes.Clear()
        Me.IC.RemoveFileList.Clear()
        Me.IC.Line1 = Me.NowKni.Line1
        Me.IC.Line2 = Me.NowKni.Line2
        Me.IC.Line3 = Me.NowKni.Line3

        Me.IC.BKCC = Nothing
        Me.IC.UndoBufferList.Clear()

        ' The stroke file is "KN" plus the record number in the patient's Clinical folder; for
        ' example, No 12 gives Clinical\KN12.isf.
        If IO.File.Exists(IO.Path.Combine(Me.gr.GetPatientFolder(Me.KI.KaruteNo), "Clinical", "KN" & Me.NowKni.No & ".isf")) = True Then
            Using db As New IO.FileStream(IO.Path.Combine(Me.gr.GetPatientFolder(Me.KI.KaruteNo), "Clinical", "KN" & Me.NowKni.No & ".isf"), IO.FileMode.Open)
                Me.IC.InkC.Strokes = New StrokeCollection(db)
                db.Close()
            End Using
        End If

        ' Guide lines are drawn only when no strokes loaded, because the file is missing or empty.
        ' A loaded file is used as it stands.
        If Me.IC.InkC.Strokes.Count = 0 Then

            If Me.NowKni.Line1 > 0 OrElse Me.NowKni.Line2 > 0 OrElse Me.NowKni.Line3 > 0 Then
                If Me.NowKni.Line1 > 0 Then

                    ' Each guide line is a two-point vertical stroke over the full height; for
                    ' example, Line1 = 300 and Height = 1000 give (300,0) to (300,1000). A value
                    ' of 0 or less draws nothing. InkDA is cloned so the colour and width 2 don't
                    ' alter the shared pen.
                    Dim sp As New StylusPointCollection
                    sp.Add(New StylusPoint(Me.NowKni.Line1, 0))
                    sp.Add(New StylusPoint(Me.NowKni.Line1, Me.NowKni.Height))

                    Dim st As New Stroke(sp)
                    Dim da As DrawingAttributes = Me.IC.InkDA.Clone
                    da.Color = ColorConverter.ConvertFromString(Me.BS.KarteNoteLineColor)
                    da.Width = 2
                    st.DrawingAttributes = da
                    Me.IC.InkC.Strokes.Add(st)

                End If

                If Me.NowKni.Line2 > 0 Then

                    Dim sp As New StylusPointCollection
                    sp.Add(New StylusPoint(Me.NowKni.Line2, 0))
                    sp.Add(New StylusPoint(Me.NowKni.Line2, Me.NowKni.Height))

                    Dim st As New Stroke(sp)
                    Dim da As DrawingAttributes = Me.IC.InkDA.Clone
                    da.Color = ColorConverter.ConvertFromString(Me.BS.KarteNoteLineColor)
                    da.Width = 2
                    st.DrawingAttributes = da
                    Me.IC.InkC.Strokes.Add(st)

                End If

                If Me.NowKni.Line3 > 0 Then

                    Dim sp As New StylusPointCollection
                    sp.Add(New StylusPoint(Me.NowKni.Line3, 0))
                    sp.Add(New StylusPoint(Me.NowKni.Line3, Me.NowKni.Height))

                    Dim st As New Stroke(sp)
                    Dim da As DrawingAttributes = Me.IC.InkDA.Clone
                    da.Color = ColorConverter.ConvertFromString(Me.BS.KarteNoteLineColor)
                    da.Width = 2
                    st.DrawingAttributes = da
                    Me.IC.InkC.Strokes.Add(st)

                End If
            End If
        End If

        If String.IsNullOrEmpty(Me.NowKni.BackImagePath) = False Then
            ' The background file lives under the base folder's Master\KN directory and is placed
            ' at the origin with the record's stored size. The returned control is kept in BKCC.
            Dim cc As ContentControl = Await Me.IC.SetImage(New Point(0, 0), IO.Path.Combine(Me.gr.GetBaseFolder, "Master\KN\", Me.NowKni.BackImagePath), Nothing, "", False, Me.NowKni.BackImageW, Me.NowKni.BackImageH, True, 0, "")
            Me.IC.BKCC = cc
        End If

        Dim stretchflg As Boolean = False

        If Me.NowKni.ImageCollection Is Nothing = False Then
            For Each ki As KNImageItem In Me.NowKni.ImageCollection
                ' Any exception while placing one image is written to the log. That item is left off the
                ' page and the loop goes on.
                Try
                    ' On a fixed-size page with a background image, the first image entry is not
                    ' placed. Exit Try moves the loop to the next entry, and stretchflg, now True,
                    ' lets every later entry through.
                    If stretchflg = False AndAlso Me.NowKni.FixSizeFlg = True AndAlso String.IsNullOrEmpty(Me.NowKni.BackImagePath) = False Then
                        '固定サイズの場合（定義されている場合）
                        stretchflg = True
                        Exit Try
                    End If
                    ' A UNC or drive-letter filename is cut back to begin at "master", which is
                    ' found without regard to case but kept in its own case. For example,
                    ' "D:\Data\Master\KN\a.png" becomes "Master\KN\a.png". Setting SchemaFlg to 1
                    ' then makes it resolve under the base folder. Without "master" or without ii,
                    ' the absolute name is kept.
                    If ki.Filename.Substring(0, 2) = "\\" OrElse ki.Filename.Substring(1, 1) = ":" Then
                        Dim fn As Integer = ki.Filename.ToLower.IndexOf("master")
                        If fn > -1 AndAlso ki.ii Is Nothing = False Then
                            ki.Filename = ki.Filename.Substring(fn, ki.Filename.Length - fn)
                            ki.ii.SchemaFlg = 1
                            ki.ii.ImageType = ImageTypeEnum.Other
                            ki.ii.ExeID = ExeIDEnum.Other
                        End If
                    End If

                    ' Items with no ii, or with a SchemaFlg other than 1, resolve under the
                    ' patient folder. Path.Combine returns a rooted second argument unchanged.
                    Dim path As String = ""
                    If ki.ii Is Nothing = True Then
                        path = IO.Path.Combine(Me.gr.GetPatientFolder(Me.KI.KaruteNo), ki.Filename)
                    Else
                        If ki.ii.SchemaFlg = 1 Then
                            'カルテノートマスタ
                            path = IO.Path.Combine(Me.gr.GetBaseFolder, ki.Filename)
                        Else
                            path = IO.Path.Combine(Me.gr.GetPatientFolder(Me.KI.KaruteNo), ki.Filename)
                        End If
                    End If

                    ' The control keeps the source item in DataContext and a KNDateItem copy of
                    ' its write and registration fields in Tag. Text boxes get the same pair
                    ' below.
                    Dim cc As ContentControl = Await Me.IC.SetImage(New Point(ki.X, ki.Y), path, ki.ii, "", False, CInt(ki.W), CInt(ki.H), True, ki.RotateAngle, ki.Shishiki)
                    Dim d As New KNDateItem
                    d.LastWrite = ki.LastWrite
                    d.Torokubi = ki.Torokubi
                    d.Torokusya = ki.Torokusya
                    d.Koshinsya = ki.Koshinsya
                    cc.Tag = d
                    cc.DataContext = ki

                Catch ex As Exception
                    Me.WriteLog("IMAGE LOAD ERROR:" & ki.Filename & " " & ex.Message)
                End Try
            Next
        End If

        If Me.NowKni.TextCollection Is Nothing = False Then
            For Each kt As KNTextItem In Me.NowKni.TextCollection
                Dim tb As TextBox = Await Me.IC.SetText(New Point(kt.X, kt.Y))
                If kt.TimeStamp = True Then
                    '操作日時、操作者の場合
                    tb.IsReadOnly = True
                End If

                tb.FontSize = CInt(kt.FontSize)
                tb.Text = kt.Text
                ' A stored width applies only when it is positive and differs from MaxWidth; a
                ' stored height applies only when positive. Otherwise the box keeps the size
                ' SetText gave it.
                If kt.W <> tb.MaxWidth AndAlso kt.W > 0 Then
                    tb.Width = kt.W
                End If
                If kt.H > 0 Then
                    tb.Height = kt.H
                End If
                If kt.NoBorderFlg = True Then
                    tb.BorderThickness = New Thickness(0)
                Else
                    tb.BorderThickness = New Thickness(1)
                    tb.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString(kt.BorderColor))
                End If

                If String.IsNullOrEmpty(kt.PenColor) = False Then
                    tb.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString(kt.PenColor))
                End If

                tb.DataContext = kt
                Dim d As New KNDateItem
                d.LastWrite = kt.LastWrite
                d.Torokubi = kt.Torokubi
                d.Torokusya = kt.Torokusya
                d.Koshinsya = kt.Koshinsya
                tb.Tag = d

            Next
        End If

        Me.IC.InkC.Visibility = Visibility.Visible

        Me.IC.SetScale(True, Me.IC.Scale)

        ' Fixed-size pages open scrolled to the top with both stretch commands disabled. Other
        ' pages open at the bottom with them enabled.
        If Me.NowKni.FixSizeFlg = True Then
            Me.IC.Scl.ScrollToTop()
            Me.CmdStretch.IsEnabled = False
            Me.CmdStretch1.IsEnabled = False
        Else
            Me.IC.Scl.ScrollToBottom()
            Me.CmdStretch.IsEnabled = True
            Me.CmdStretch1.IsEnabled = True
        End If

        ' Cleared again, together with DataChange, so the loaded page starts with no undo history
        ' and counts as unchanged, whatever placing the items recorded.
        Me.IC.UndoBufferList.Clear()
        Me.IC.DataChange = False

        Me.NotAction = False
        Me.WriteLog("OPEN:" & IO.Path.Combine(Me.gr.GetPatientFolder(Me.KI.KaruteNo), "Clinical", "KN" & Me.NowKni.No & ".xml"))

    End Sub

#End Region

#Region "文字認識"
    Private Async Sub CmdRecognize_Click(sender As Object, e As RoutedEventArgs) Handles CmdRecognize.Click, CmdRecognize1.Click
        Try
            Me.WriteLog("文字認識ボタン押下")
            ' Selection order can differ from canvas order, so each stroke is paired with its
            ' index in InkC.Strokes. The copy sent to recognition is sorted by that index.
            Dim sc As StrokeCollection = Me.IC.InkC.GetSelectedStrokes
            Dim schand As New StrokeCollection
            Dim ls As New List(Of KNStrokeOrderItem)
            For Each s In sc
                Dim d As New KNStrokeOrderItem
                d.st = s
                d.no = Me.IC.InkC.Strokes.IndexOf(s)
                ls.Add(d)
            Next
            Dim lsd = ls.OrderBy(Function(c) c.no)
            For Each sd In lsd
                schand.Add(sd.st)
            Next
            If sc.Count > 0 Then
                ' The start values exceed any page coordinate. After every stylus point is
                ' scanned, they hold the smallest X and Y. For example, points (120,40) and
                ' (90,75) give (90,40), where the text box goes.
                Dim xadr As Double = 9999999999
                Dim yadr As Double = 9999999999
                For Each s In sc
                    For Each ps In s.StylusPoints
                        If xadr > ps.X Then
                            xadr = ps.X
                        End If
                        If yadr > ps.Y Then
                            yadr = ps.Y
                        End If
                    Next
                Next
                Using iserni As New System.IO.MemoryStream
                    ' The strokes are saved as Ink Serialized Format and loaded into a
                    ' Microsoft.Ink Ink, which supplies the recognizer's strokes.
                    schand.Save(iserni)
                    Using ink As New Microsoft.Ink.Ink
                        ink.Load(iserni.ToArray)
                        Using rec As New Microsoft.Ink.RecognizerContext
                            Dim status As New Microsoft.Ink.RecognitionStatus
                            rec.Strokes = ink.Strokes
                            Dim rs As Microsoft.Ink.RecognitionResult = rec.Recognize(status)
                            ' Only with NoError is text added and the selection removed; any other
                            ' status leaves the canvas unchanged without a message.
                            If status = Microsoft.Ink.RecognitionStatus.NoError Then
                                Dim tb As TextBox = Await Me.IC.SetText(New Point(xadr, yadr))
                                tb.Text = rs.TopString
                                ' Puts the caret after the recognized text so typing continues
                                ' from there.
                                tb.Select(tb.Text.Length, 0)
                                For Each s In sc
                                    Me.IC.InkC.Strokes.Remove(s)
                                Next
                            End If
                        End Using
                    End Using
                End Using
            End If
        Catch ex As Exception
            MessageBox.Show("エラーが発生しました" & vbCrLf & vbCrLf & ex.Message.ToString)
        End Try
    End Sub
#End Region

End Class
