' Builds a printable PDF preview of one to four plaque records for a patient, lets the user print
' it or save it into the patient's folder, and deletes its scratch PDFs when the window closes. On
' load the first layout is taken, the title list is filled, and Refresh picks the records
' according to PlaqueType. Types 1 and 2 are rendered by MakePDF in Preview1. Type 3 and above are
' drawn by hand onto the first page of the layout's template PDF, by Preview2 for A4 and Preview3
' for other sizes. Each preview is written to a new timestamped file and shown in PdfPreview, and
' the print and save handlers act on PdfPreview.FileName. Per-record chart images are cached as
' JPEG files in the patient folder and built only when missing, and CmdClear removes them so the
' next preview rebuilds them.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports Bytescout.PDFRenderer
Imports Microsoft.WindowsAPICodePack.Shell


Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Shapes
Imports O2S.Components.PDF4NET.Graphics.Fonts

''' <summary>
''' The caller is expected to set Registry, BaseSettings, KanjyaInfo, PlaqueList, DateList,
''' Original, IInfo, MWindow and UiHelper before the window loads, because Refresh, the preview
''' builders and the save handler read them directly; only PrintParams is checked for Nothing.
''' </summary>
Public Class WinPrint
    ''' <summary>
    ''' The current layout, set from LayoutList on load and again whenever the layout selection
    ''' changes. Its PlaqueType chooses how records are selected and which preview path runs,
    ''' KartePageSize chooses between Preview2 and Preview3, and PDFPath names the template whose
    ''' first page is drawn on.
    ''' </summary>
    Public Property PrintParams As PPPrint
    ''' <summary>
    ''' The four record slots are drawn in order from top to bottom. Any slot may be Nothing, and
    ''' its row is then skipped. Preview1 reads only Plaque1 and Plaque2.
    ''' </summary>
    Public Property Plaque1 As PlaqueItem
    Public Property Plaque2 As PlaqueItem
    Public Property Plaque3 As PlaqueItem
    Public Property Plaque4 As PlaqueItem
    Public Property Registry As GlobalRegistry
    Public Property BaseSettings As BaseSettingInfo
    Public Property UiHelper As UIHelper
    Public Property BikoM As List(Of BikoMasterItem)
    Public Property BikoString As String
    Public Property PlaqueList As List(Of PlaqueItem)
    Public Property DateList As List(Of Date)
    Public Property KanjyaInfo As KanjyaItem
    Public Property MWindow As MainWindow
    Public Property IInfo As IINInfo
    Public Property KensaType As String
    ''' <summary>
    ''' The record the window was opened for. It becomes Plaque1 for PlaqueType 1 and supplies the
    ''' default date for the date dialogs in Refresh.
    ''' </summary>
    Public Property Original As PlaqueItem
    ''' <summary>
    ''' プレビューに表示された一時ファイル名
    ''' </summary>
    ''' <remarks></remarks>
    Public Property tempPDFFileName As String
    ''' <summary>
    ''' Passed straight through to MakePDF in Preview1; the hand-drawn layouts do not read it.
    ''' </summary>
    Public Property ShikanBurashiData As List(Of ShikanBurashiItem)

    ''' <summary>
    ''' Copies the matching PDFTextAlign into tfo and returns the same object. A LayoutPosition that
    ''' is not listed leaves tfo's alignment unchanged.
    ''' </summary>
    Private Function SetAlign(bp As LayoutPosition, tfo As PDFTextFormatOptions) As PDFTextFormatOptions
        Select Case bp

            Case LayoutPosition.TopRight
                tfo.Align = PDFTextAlign.TopRight

            Case LayoutPosition.MiddleRight
                tfo.Align = PDFTextAlign.MiddleRight

            Case LayoutPosition.BottomRight
                tfo.Align = PDFTextAlign.BottomRight

            Case LayoutPosition.MiddleCenter
                tfo.Align = PDFTextAlign.MiddleCenter

            Case LayoutPosition.TopCenter
                tfo.Align = PDFTextAlign.TopCenter

            Case LayoutPosition.BottomCenter
                tfo.Align = PDFTextAlign.BottomCenter

            Case LayoutPosition.TopLeft
                tfo.Align = PDFTextAlign.TopLeft

            Case LayoutPosition.MiddleLeft
                tfo.Align = PDFTextAlign.MiddleLeft

            Case LayoutPosition.BottomLeft
                tfo.Align = PDFTextAlign.BottomLeft

        End Select
        Return tfo
    End Function

    ''' <summary>
    ''' Two-record report for PlaqueType 1 and 2. MakePDF renders Plaque1 and Plaque2 with the
    ''' selected title, the remarks text and the patient data into a new timestamped file. The
    ''' preview is replaced only when MakePDF returns True; on failure the previous preview stays
    ''' and LastError is shown.
    ''' </summary>
    Private Sub Preview1()
        Dim MP As New MakePDF(Registry, BaseSettings)

        If Not Plaque1 Is Nothing Then
            MP.Pla1 = Plaque1
            MP.Date1 = Plaque1.Kensabi
        End If
        If Not Plaque2 Is Nothing Then
            MP.Pla2 = Plaque2
            MP.Date2 = Plaque2.Kensabi
        End If
        MP.Filename = GetFileName()
        MP.ShikanBurashiData = ShikanBurashiData
        MP.PlaqueList = PlaqueList
        MP.KI = KanjyaInfo
        MP.BikoString = BikoString
        MP.PlaqueMode = True
        MP.PP = PrintParams
        MP.Title = CmbTitle.SelectedItem

        If MP.MakePDF("") = True Then
            PdfPreview.LoadFile(MP.Filename)
        Else
            MessageBox.Show(MP.LastError)
        End If
    End Sub

    ''' <summary>
    ''' Unpacks the record's digit strings back into its arrays, then returns the path of its cached
    ''' chart JPEG, creating the image first when that file does not exist yet. It returns "" when
    ''' creation fails or when Type is anything other than 1, and callers treat "" as a reason to
    ''' stop drawing.
    ''' </summary>
    Private Function GetFileName(pj As PlaqueItem, Type As Integer) As String
        Dim strFile As String = ""
        ' Position k of KensashiSave (1-based) becomes Kensashi(k), and position k of each
        ' PlaqueSave(r) becomes Plaque(r, k), unless Kensashi(k) is 3 or more, which sets all five
        ' entries to 0. Example: "1" at position 7 of KensashiSave and "4" at position 7 of
        ' PlaqueSave(2) give Plaque(2, 7) = 4, while a "3" in KensashiSave gives Plaque(1..5, 7) =
        ' 0. Each string needs at least 50 characters, all digits there, since Substring past the
        ' end or converting a non-digit throws.
        For ktmp As Integer = 1 To 50
            pj.Kensashi(ktmp) = CType(pj.KensashiSave.Substring(ktmp - 1, 1), Integer)
            For rtmp As Integer = 1 To 5
                If pj.Kensashi(ktmp) < 3 Then
                    pj.Plaque(rtmp, ktmp) = CType(pj.PlaqueSave(rtmp).Substring(ktmp - 1, 1), Integer)
                Else
                    pj.Plaque(rtmp, ktmp) = 0
                End If
            Next
        Next

        Select Case Type
            Case 1
                ' The name carries the record's date as yyyyMMdd with the suffix _1, so records
                ' with the same date share one cached image. An existing file is reused as is, and
                ' it is replaced only after CmdClear deletes it.
                strFile = IO.Path.Combine(Registry.GetPatientFolder(KanjyaInfo.KaruteNo), "CP\PLAQUE" & pj.Kensabi.ToString("yyyyMMdd") & "_1.jpg")
                If NFil.FileExt(strFile) = False Then
                    If Ope.PlaqueKarteImage(Registry, BaseSettings, pj, strFile, "") = False Then
                        MessageBox.Show("検査画像の作成に失敗しました")
                        Return ""
                    End If
                End If
            Case Else
        End Select
        Return strFile
    End Function

    ''' <summary>
    ''' Text placed directly after the date or time range in a row header. For Type 1 it is the
    ''' layout's KensaTypeMeisyo followed by the PCR value and a percent sign, with no separating
    ''' space in front. Any other Type gives "".
    ''' </summary>
    Private Function GetKensaString(pj As PlaqueItem, Type As Integer) As String
        Select Case Type
            Case 1'報告書
                Return PrintParams.KensaTypeMeisyo & " PCR:" & pj.Pcr & "％"
            Case Else
                Return ""
        End Select
    End Function


    ''' <summary>
    ''' A4 layout for PlaqueType 3 and above. It copies page 1 of the template PDF and draws up to
    ''' four rows, each a header line with the chart image below it. Rows start at Y 40, 230, 420
    ''' and 610, 190 points apart, and each image is fitted into a 565 by 175 box 15 points under
    ''' its header, so row 4 ends at 800. The new file is saved and shown only if every filled slot
    ''' yields an image, so any failure leaves the old preview in place.
    ''' </summary>
    Public Sub Preview2()
        Try
            Dim FileName As String
            Using pdf As New PDFDocument()
                pdf.SerialNumber = "YOUR-PDF4NET-SERIAL-NUMBER"
                Dim doc As PDFFile.PDFFile
                Dim page As PDFPage
                Dim canvas As PDFCanvas
                doc = PDFFile.PDFFile.FromFile(PrintParams.PDFPath)
                ' Only page 1 of the template is used; any further template pages are not copied.
                pdf.Pages.Add(doc.ExtractPage(0))
                page = pdf.Pages(0)
                canvas = page.Canvas

                Dim tfo As New PDFTextFormatOptions
                Dim font As System.Drawing.Font

                ' Each System.Drawing.Font is disposed right after the TrueTypeFont is built from
                ' it, and only the TrueTypeFont is passed to DrawText afterwards.
                font = New System.Drawing.Font("Meiryo", 12)
                Dim f12 As TrueTypeFont = New TrueTypeFont(font, True, True)
                font.Dispose()
                font = New System.Drawing.Font("Meiryo", 10)
                Dim f10 As TrueTypeFont = New TrueTypeFont(font, True, True)
                font.Dispose()
                Dim t As String

                ' create pen, brush, text format and font objects

                Dim color As New PDFRgbColor(System.Drawing.Color.Black)
                Dim Black As New PDFBrush(color)
                tfo.Align = PDFTextAlign.MiddleLeft
                Dim Y As Integer = 15
                Dim x As Integer = 15

                Y = 40
                ' The patient line at the top of the page is drawn only together with Plaque1, so
                ' a page whose first slot is empty has no patient line.
                If Not Plaque1 Is Nothing Then
                    t = KanjyaInfo.KaruteNo & " " & KanjyaInfo.KanjyaMei
                    canvas.DrawText(t, f12, Black, 15, 15)
                    With Plaque1
                        ' StartTime and EndTime are compared with Nothing, which tests for the
                        ' default Date value, so the time range is printed only when both were
                        ' filled.
                        If .StartTime <> Nothing AndAlso .EndTime <> Nothing Then
                            t = "検査日：" & .Kensabi.ToString("yyyy/MM/dd") & " " & .StartTime.ToString("H:mm") & "～" & .EndTime.ToString("H:mm") & GetKensaString(Plaque1, 1) & " 担当者：" & .TantoEiseishi
                        Else
                            t = "検査日：" & .Kensabi.ToString("yyyy/MM/dd") & GetKensaString(Plaque1, 1) & " 担当者：" & .TantoEiseishi
                        End If
                        canvas.DrawText(t, f12, Black, x, Y)
                    End With
                    Dim fnm1 As String = GetFileName(Plaque1, 1)
                    ' An empty path or a missing image ends the whole method. Rows already drawn
                    ' are discarded, nothing is saved, and tempPDFFileName keeps its previous
                    ' value.
                    If fnm1 = "" Then Exit Sub
                    If NFil.FileExt(fnm1) = False Then Exit Sub
                    Dim i As New PDFImage(fnm1)
                    ' AspectFit keeps the image's proportions inside the box, so the image may not
                    ' fill the whole 565 by 175 area.
                    canvas.DrawImage(i, x, Y + 15, 565, 175, 0, PDFKeepAspectRatio.AspectFit)
                End If

                ' Rows 2 to 4 repeat row 1 at their own Y, without the patient line.
                Y = 230

                If Not Plaque2 Is Nothing Then
                    With Plaque2

                        If .StartTime <> Nothing AndAlso .EndTime <> Nothing Then
                            t = "検査日：" & .Kensabi.ToString("yyyy/MM/dd") & " " & .StartTime.ToString("H:mm") & "～" & .EndTime.ToString("H:mm") & GetKensaString(Plaque2, 1) & " 担当者：" & .TantoEiseishi
                        Else
                            t = "検査日：" & .Kensabi.ToString("yyyy/MM/dd") & GetKensaString(Plaque2, 1) & " 担当者：" & .TantoEiseishi
                        End If
                        canvas.DrawText(t, f12, Black, x, Y)
                        Dim fnm1 As String = GetFileName(Plaque2, 1)
                        If fnm1 = "" Then Exit Sub
                        If NFil.FileExt(fnm1) = False Then Exit Sub
                        Dim i As New PDFImage(fnm1)
                        canvas.DrawImage(i, x, Y + 15, 565, 175, 0, PDFKeepAspectRatio.AspectFit)
                    End With
                End If

                Y = 420

                If Not Plaque3 Is Nothing Then
                    With Plaque3

                        If .StartTime <> Nothing AndAlso .EndTime <> Nothing Then
                            t = "検査日：" & .Kensabi.ToString("yyyy/MM/dd") & " " & .StartTime.ToString("H:mm") & "～" & .EndTime.ToString("H:mm") & GetKensaString(Plaque3, 1) & " 担当者：" & .TantoEiseishi
                        Else
                            t = "検査日：" & .Kensabi.ToString("yyyy/MM/dd") & GetKensaString(Plaque3, 1) & " 担当者：" & .TantoEiseishi
                        End If
                        canvas.DrawText(t, f12, Black, x, Y)
                        Dim fnm1 As String = GetFileName(Plaque3, 1)
                        If fnm1 = "" Then Exit Sub
                        If NFil.FileExt(fnm1) = False Then Exit Sub
                        Dim i As New PDFImage(fnm1)
                        canvas.DrawImage(i, x, Y + 15, 565, 175, 0, PDFKeepAspectRatio.AspectFit)
                    End With
                End If

                Y = 610
                If Not Plaque4 Is Nothing Then
                    With Plaque4

                        If .StartTime <> Nothing AndAlso .EndTime <> Nothing Then
                            t = "検査日：" & .Kensabi.ToString("yyyy/MM/dd") & " " & .StartTime.ToString("H:mm") & "～" & .EndTime.ToString("H:mm") & GetKensaString(Plaque4, 1) & " 担当者：" & .TantoEiseishi
                        Else
                            t = "検査日：" & .Kensabi.ToString("yyyy/MM/dd") & GetKensaString(Plaque4, 1) & " 担当者：" & .TantoEiseishi
                        End If
                        canvas.DrawText(t, f12, Black, x, Y)
                        Dim fnm1 As String = GetFileName(Plaque4, 1)
                        If fnm1 = "" Then Exit Sub
                        If NFil.FileExt(fnm1) = False Then Exit Sub
                        Dim i As New PDFImage(fnm1)
                        canvas.DrawImage(i, x, Y + 15, 565, 175, 0, PDFKeepAspectRatio.AspectFit)
                    End With
                End If

                ' The file name is taken only after every row has been drawn, so an aborted
                ' preview never creates a scratch file.
                FileName = GetFileName()

                pdf.Save(FileName)
                PdfPreview.LoadFile(FileName)
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Layout for page sizes other than A4. It follows the same steps as Preview2 but uses 10-point
    ''' text and no time range in the header. Rows start at Y 40, 210, 380 and 550, 170 apart, and
    ''' images are fitted into 485 by 145 boxes, so row 4 ends at 710.
    ''' </summary>
    Public Sub Preview3()
        Try
            Dim FileName As String
            Using pdf As New PDFDocument()
                pdf.SerialNumber = "YOUR-PDF4NET-SERIAL-NUMBER"
                Dim doc As PDFFile.PDFFile
                Dim page As PDFPage
                Dim canvas As PDFCanvas
                doc = PDFFile.PDFFile.FromFile(PrintParams.PDFPath)
                pdf.Pages.Add(doc.ExtractPage(0))
                page = pdf.Pages(0)
                canvas = page.Canvas

                Dim tfo As New PDFTextFormatOptions
                Dim font As System.Drawing.Font
                font = New System.Drawing.Font("Meiryo", 10)
                Dim f10 As TrueTypeFont = New TrueTypeFont(font, True, True)
                font.Dispose()
                font = New System.Drawing.Font("Meiryo", 9)
                Dim f9 As TrueTypeFont = New TrueTypeFont(font, True, True)
                font.Dispose()
                Dim t As String

                ' create pen, brush, text format and font objects

                Dim color As New PDFRgbColor(System.Drawing.Color.Black)
                Dim Black As New PDFBrush(color)
                tfo.Align = PDFTextAlign.MiddleLeft
                Dim Y As Integer = 15
                Dim x As Integer = 15

                Y = 40
                If Not Plaque1 Is Nothing Then
                    t = KanjyaInfo.KaruteNo & " " & KanjyaInfo.KanjyaMei
                    canvas.DrawText(t, f10, Black, 15, 15)
                    With Plaque1
                        t = "検査日：" & .Kensabi.ToString("yyyy/MM/dd") & GetKensaString(Plaque1, 1) & " 担当者：" & .TantoEiseishi
                        canvas.DrawText(t, f10, Black, x, Y)
                        Dim fnm1 As String = GetFileName(Plaque1, 1)
                        If fnm1 = "" Then Exit Sub
                        If NFil.FileExt(fnm1) = False Then Exit Sub
                        Dim i As New PDFImage(fnm1)
                        canvas.DrawImage(i, x, Y + 15, 485, 145, 0, PDFKeepAspectRatio.AspectFit)
                    End With
                End If

                Y = 210

                If Not Plaque2 Is Nothing Then
                    With Plaque2
                        t = "検査日：" & .Kensabi.ToString("yyyy/MM/dd") & GetKensaString(Plaque2, 1) & " 担当者：" & .TantoEiseishi
                        canvas.DrawText(t, f10, Black, x, Y)
                        Dim fnm1 As String = GetFileName(Plaque2, 1)
                        If fnm1 = "" Then Exit Sub
                        If NFil.FileExt(fnm1) = False Then Exit Sub

                        Dim i As New PDFImage(fnm1)
                        canvas.DrawImage(i, x, Y + 15, 485, 145, 0, PDFKeepAspectRatio.AspectFit)
                    End With
                End If

                Y = 380

                If Not Plaque3 Is Nothing Then
                    With Plaque3
                        t = "検査日：" & .Kensabi.ToString("yyyy/MM/dd") & GetKensaString(Plaque3, 1) & " 担当者：" & .TantoEiseishi
                        canvas.DrawText(t, f10, Black, x, Y)
                        Dim fnm1 As String = GetFileName(Plaque3, 1)
                        If fnm1 = "" Then Exit Sub
                        If NFil.FileExt(fnm1) = False Then Exit Sub
                        Dim i As New PDFImage(fnm1)
                        canvas.DrawImage(i, x, Y + 15, 485, 145, 0, PDFKeepAspectRatio.AspectFit)
                    End With
                End If

                Y = 550
                If Not Plaque4 Is Nothing Then
                    With Plaque4
                        t = "検査日：" & .Kensabi.ToString("yyyy/MM/dd") & GetKensaString(Plaque4, 1) & " 担当者：" & .TantoEiseishi
                        canvas.DrawText(t, f10, Black, x, Y)
                        Dim fnm1 As String = GetFileName(Plaque4, 1)
                        If fnm1 = "" Then Exit Sub
                        If NFil.FileExt(fnm1) = False Then Exit Sub
                        Dim i As New PDFImage(fnm1)
                        canvas.DrawImage(i, x, Y + 15, 485, 145, 0, PDFKeepAspectRatio.AspectFit)
                    End With
                End If

                FileName = GetFileName()

                pdf.Save(FileName)
                PdfPreview.LoadFile(FileName)
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' PDFを生成するためのファイル名を取得する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFileName() As String
        Dim docs As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Dim dir As String = IO.Path.Combine(docs, "Tatsujin6\Plaque")

        If IO.Directory.Exists(dir) = False Then
            IO.Directory.CreateDirectory(dir)
        End If

        Dim filename As String = IO.Path.Combine(dir, Now.ToString("yyyyMMddHHmmss") & ".pdf")
        tempPDFFileName = filename
        Return filename
    End Function

    ''' <summary>
    ''' Reruns the whole record selection, so for PlaqueType 2 and above the date dialog opens
    ''' again.
    ''' </summary>
    Private Sub CmdRefresh_Click(sender As Object, e As RoutedEventArgs) Handles CmdRefresh.Click
        Refresh()
    End Sub

    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click
        ' Printing needs a preview file name that still exists on disk. SetDefPrinter sits in
        ' Finally, so it runs even when the print dialog throws.
        If String.IsNullOrEmpty(PdfPreview.FileName) = False AndAlso NFil.FileExt(PdfPreview.FileName) = True Then
            Dim PS As New PrinterSetting
            PS.SetTPPrinter()
            Try
                PdfPreview.PrintWithDialog()
            Finally
                PS.SetDefPrinter()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Prints a two-page copy. Page 1 of the current preview is copied twice into a new timestamped
    ''' PDF, and Image\2.png from the application folder is drawn in a 40 by 40 box at (20, 20) on
    ''' the second page only. The copy then becomes the preview, so a later save or print uses the
    ''' two-page file.
    ''' </summary>
    Private Sub CmdPrint2_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint2.Click
        If String.IsNullOrEmpty(PdfPreview.FileName) = False AndAlso NFil.FileExt(PdfPreview.FileName) = True Then
            Dim s As String = PdfPreview.FileName
            Dim d As String = GetFileName()
            Dim pdf As New PDFDocument() With {.SerialNumber = "YOUR-PDF4NET-SERIAL-NUMBER"}
            Dim doc As PDFFile.PDFFile = PDFFile.PDFFile.FromFile(s)

            pdf.Pages.Add(doc.ExtractPage(0))
            pdf.Pages.Add(doc.ExtractPage(0))
            Dim canvas As PDFCanvas = pdf.Pages(1).Canvas

            Dim b2 As New PDFImage(IO.Path.Combine(Registry.GetApplicationFolder, "Image\2.png"))
            canvas.DrawImage(b2, 20, 20, 40, 40, 0, PDFKeepAspectRatio.AspectFit)

            pdf.Save(d)
            PdfPreview.LoadFile(d)
            Dim PS As New PrinterSetting
            PS.SetTPPrinter()
            Try
                PdfPreview.PrintWithDialog()
            Finally
                PS.SetDefPrinter()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Chooses the records for the current layout and rebuilds the preview, and does nothing when
    ''' no layout is set. The window closes instead when MonshinFlg is set without Monshin data, or
    ''' when a date dialog is cancelled.
    ''' </summary>
    Private Sub Refresh()
        If Not PrintParams Is Nothing Then
            ' And evaluates both operands, so KanjyaInfo must be set even when MonshinFlg is
            ' False.
            If PrintParams.MonshinFlg = True And KanjyaInfo.Monshin Is Nothing Then
                MessageBox.Show("患者マスタより問診入力を行ってください")
                Me.Close()
                Exit Sub
            End If
            ' Type 1 uses the record the window was opened for as is, without a dialog.
            If PrintParams.PlaqueType = 1 Then
                Plaque1 = Original
                '１描画（現在日）
            ElseIf PrintParams.PlaqueType = 2 Then
                '２　初期検診-2回目
                Dim PDS As New WinPrintDateSelect2
                PDS.Owner = Me
                PDS.KL = DateList
                PDS.DefDate = Original.Kensabi
                PDS.SetDef1()
                If PDS.ShowDialog() <> True Then
                    Me.Close()
                    Exit Sub
                End If

                ' Type 2 needs both dates. Or evaluates both operands, and a default value in
                ' either slot closes the window without a preview.
                If PDS.SelectedDate(0) = Nothing Or PDS.SelectedDate(1) = Nothing Then
                    Me.Close()
                    Exit Sub
                End If

                Plaque1 = Nothing
                Plaque2 = Nothing
                If PDS.SelectedDate(0) <> Nothing Then
                    ' FirstOrDefault gives Nothing when no record in PlaqueList has that date,
                    ' which leaves the slot empty. When several records share a date, the first in
                    ' list order is used.
                    Plaque1 = (From w In PlaqueList
                     Where w.Kensabi = PDS.SelectedDate(0)).FirstOrDefault
                End If
                If PDS.SelectedDate(1) <> Nothing Then
                    Plaque2 = (From w In PlaqueList
                     Where w.Kensabi = PDS.SelectedDate(1)).FirstOrDefault
                End If

            ElseIf PrintParams.PlaqueType >= 3 Then
                BikoButton.Visibility = Windows.Visibility.Collapsed
                Dim PDS As New WinPrintDateSelect4
                '３　述べ検診
                PDS.Owner = Me
                PDS.KL = DateList
                PDS.DefDate = Original.Kensabi
                PDS.SetDef1()
                If PDS.ShowDialog() <> True Then
                    Me.Close()
                    Exit Sub
                End If
                Plaque1 = Nothing
                Plaque2 = Nothing
                Plaque3 = Nothing
                Plaque4 = Nothing

                If PDS.SelectedDate(0) <> Nothing Then
                    Plaque1 = (From w In PlaqueList
     Where w.Kensabi = PDS.SelectedDate(0)).FirstOrDefault
                End If
                If PDS.SelectedDate(1) <> Nothing Then
                    Plaque2 = (From w In PlaqueList
     Where w.Kensabi = PDS.SelectedDate(1)).FirstOrDefault
                End If
                If PDS.SelectedDate(2) <> Nothing Then
                    Plaque3 = (From w In PlaqueList
     Where w.Kensabi = PDS.SelectedDate(2)).FirstOrDefault
                End If
                If PDS.SelectedDate(3) <> Nothing Then
                    Plaque4 = (From w In PlaqueList
     Where w.Kensabi = PDS.SelectedDate(3)).FirstOrDefault
                End If
            End If

            ' Types 1 and 2 stop here after Preview1. The date button and divider belong to the
            ' four-record layouts, and the remarks button belongs to the MakePDF ones.
            If PrintParams.PlaqueType = 1 Or PrintParams.PlaqueType = 2 Then
                DividerLine.Visibility = Windows.Visibility.Collapsed
                CmdDateSelect.Visibility = Windows.Visibility.Collapsed
                BikoButton.Visibility = Windows.Visibility.Visible
                Preview1()
                Exit Sub

            Else
                DividerLine.Visibility = Windows.Visibility.Visible
                CmdDateSelect.Visibility = Windows.Visibility.Visible
                BikoButton.Visibility = Windows.Visibility.Collapsed
            End If

            ' Only A4 uses the larger Preview2 layout; every other size goes to Preview3.
            If PrintParams.KartePageSize = PrintPaperSize.A4 Then
                Preview2()
            Else
                Preview3()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empties the scratch folder, removing every file in it, including those left from earlier
    ''' sessions. Files that cannot be deleted are skipped one at a time so the rest still go. Saved
    ''' previews survive because CmdSave copies them into the patient folder. Any other error is
    ''' swallowed so it does not escape the closing handler.
    ''' </summary>
    Private Sub WinPrint_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            Dim docs As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            Dim dir As String = IO.Path.Combine(docs, "Tatsujin6\Plaque")
            Dim d As New IO.DirectoryInfo(dir)
            If d.Exists Then
                For Each f As IO.FileInfo In d.GetFiles()
                    Try
                        f.Delete()
                    Catch ex As Exception
                    End Try
                Next
            End If
            PdfPreview.Close()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Fills the title list from Master\PlaqueTitle.xml in list order, or with one fixed title when
    ''' the load returns Nothing, then selects the first title and builds the preview. The selection
    ''' has to come before Refresh, because Preview1 reads CmbTitle.SelectedItem as the report
    ''' title.
    ''' </summary>
    Public Sub Prepare()
        Dim M As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(Registry.GetBaseFolder, "Master\PlaqueTitle.xml"), GetType(List(Of BikoMasterItem)))

        If M IsNot Nothing Then
            For Each v As BikoMasterItem In M
                CmbTitle.Items.Add(v.Meisyo)
            Next
        Else
            CmbTitle.Items.Add("プラークチャート")
        End If

        CmbTitle.SelectedIndex = 0
        Refresh()
    End Sub

    ''' <summary>
    ''' Without any layouts, PrintParams stays as the caller set it, and Refresh does nothing if it
    ''' is Nothing. Any exception from Prepare, including one from Preview1 or from the record
    ''' selection, shows one message and closes the window.
    ''' </summary>
    Private Sub WinPrint_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If LayoutList.Items.Count > 0 Then PrintParams = LayoutList.FirstItem
        Try
            Prepare()
        Catch ex As Exception
            MessageBox.Show("エラーが発生し、印刷プレビューを作成できませんでした")
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Picks up to four dates again and redraws with Preview2 or Preview3, and an empty date clears
    ''' its slot. Unlike Refresh, this dialog gets no default date, and cancelling leaves the
    ''' current preview untouched.
    ''' </summary>
    Private Sub CmdDateSelect_Click(sender As Object, e As RoutedEventArgs) Handles CmdDateSelect.Click
        Dim PDS As New WinPrintDateSelect4
        PDS.KL = DateList
        PDS.Owner = Me
        If PDS.ShowDialog Then
            If PDS.SelectedDate(0) <> Nothing Then
                Plaque1 = (From w In PlaqueList
                 Where w.Kensabi = PDS.SelectedDate(0)).FirstOrDefault
            Else
                Plaque1 = Nothing
            End If
            If PDS.SelectedDate(1) <> Nothing Then
                Plaque2 = (From w In PlaqueList
                 Where w.Kensabi = PDS.SelectedDate(1)).FirstOrDefault
            Else
                Plaque2 = Nothing
            End If
            If PDS.SelectedDate(2) <> Nothing Then
                Plaque3 = (From w In PlaqueList
                 Where w.Kensabi = PDS.SelectedDate(2)).FirstOrDefault

            Else
                Plaque3 = Nothing
            End If
            If PDS.SelectedDate(3) <> Nothing Then
                Plaque4 = (From w In PlaqueList
                 Where w.Kensabi = PDS.SelectedDate(3)).FirstOrDefault
            Else
                Plaque4 = Nothing
            End If
            If PrintParams.KartePageSize = PrintPaperSize.A4 Then
                Preview2()
            Else
                Preview3()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick remarks text from BikoM and redraws through Preview1. Cancelling keeps
    ''' the previous BikoString and preview. The button is shown only for types 1 and 2, the layouts
    ''' that pass BikoString on.
    ''' </summary>
    Private Sub CmdBiko_Click(sender As Object, e As RoutedEventArgs) Handles BikoButton.Click
        Dim win As New WinBikoSelect
        win.BM = BikoM
        win.Owner = Me
        If win.ShowDialog = True Then
            BikoString = win.BikoString
            Preview1()
        End If

    End Sub

    ''' <summary>
    ''' Deletes the _1 and _2 chart images cached for each filled slot, so the next preview rebuilds
    ''' them through GetFileName(pj, 1). The current preview is not redrawn here.
    ''' </summary>
    Private Sub CmdClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdClear.Click
        If Not Plaque1 Is Nothing Then
            NFil.FileDelete(IO.Path.Combine(Registry.GetPatientFolder(KanjyaInfo.KaruteNo), "CP\PLAQUE" & Plaque1.Kensabi.ToString("yyyyMMdd") & "_1.jpg"))
            NFil.FileDelete(IO.Path.Combine(Registry.GetPatientFolder(KanjyaInfo.KaruteNo), "CP\PLAQUE" & Plaque1.Kensabi.ToString("yyyyMMdd") & "_2.jpg"))
        End If
        If Not Plaque2 Is Nothing Then
            NFil.FileDelete(IO.Path.Combine(Registry.GetPatientFolder(KanjyaInfo.KaruteNo), "CP\PLAQUE" & Plaque2.Kensabi.ToString("yyyyMMdd") & "_1.jpg"))
            NFil.FileDelete(IO.Path.Combine(Registry.GetPatientFolder(KanjyaInfo.KaruteNo), "CP\PLAQUE" & Plaque2.Kensabi.ToString("yyyyMMdd") & "_2.jpg"))
        End If
        If Not Plaque3 Is Nothing Then
            NFil.FileDelete(IO.Path.Combine(Registry.GetPatientFolder(KanjyaInfo.KaruteNo), "CP\PLAQUE" & Plaque3.Kensabi.ToString("yyyyMMdd") & "_1.jpg"))
            NFil.FileDelete(IO.Path.Combine(Registry.GetPatientFolder(KanjyaInfo.KaruteNo), "CP\PLAQUE" & Plaque3.Kensabi.ToString("yyyyMMdd") & "_2.jpg"))
        End If
        If Not Plaque4 Is Nothing Then
            NFil.FileDelete(IO.Path.Combine(Registry.GetPatientFolder(KanjyaInfo.KaruteNo), "CP\PLAQUE" & Plaque4.Kensabi.ToString("yyyyMMdd") & "_1.jpg"))
            NFil.FileDelete(IO.Path.Combine(Registry.GetPatientFolder(KanjyaInfo.KaruteNo), "CP\PLAQUE" & Plaque4.Kensabi.ToString("yyyyMMdd") & "_2.jpg"))
        End If
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Stores the current preview in the patient's PDF folder under its own timestamped name,
    ''' together with a JPEG rendering and an XML record that share the same base name, then may
    ''' copy them to a data folder. The window is disabled during the save and re-enabled both when
    ''' folder creation fails and at the end.
    ''' </summary>
    Private Sub CmdSave_Click(sender As Object, e As RoutedEventArgs) Handles CmdSave.Click
        Me.IsEnabled = False
        If PdfPreview.FileName <> "" Then

            Dim S As String = IO.Path.GetFileName(PdfPreview.FileName)
            Dim inf As String = NFil.GetFullPath(Registry.GetPatientFolder(KanjyaInfo.KaruteNo), "PDF\" & S)
            Dim tf As String = NFil.GetFullPath(Registry.GetPatientFolder(KanjyaInfo.KaruteNo), "PDF\" & IO.Path.GetFileNameWithoutExtension(S) & ".xml")
            Dim tj As String = NFil.GetFullPath(Registry.GetPatientFolder(KanjyaInfo.KaruteNo), "PDF\" & IO.Path.GetFileNameWithoutExtension(S) & ".jpg")

            If NFil.FileExt(IO.Path.GetDirectoryName(inf)) = False Then
                Try
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(inf))
                Catch ex As Exception
                    MessageBox.Show("フォルダを作成できませんでした")
                    Me.IsEnabled = True
                    Exit Sub
                End Try
            End If
            Dim ti As New ImageInfomation

            ti.ExeID = ExeIDEnum.Plaque
            ti.PDFType = PDFTypeEnum.Plaque
            ' ID and SourceFile hold only the bare file name S, the same name the copy gets in the
            ' PDF folder.
            ti.ID = S
            ' Dated by the first exam on the page (a slot may be left empty). Formatting and
            ' converting back leaves only the date, with no time part.
            ti.ImageDate = CType(If(Plaque1, If(Plaque2, If(Plaque3, Plaque4))).Kensabi.ToString("yyyy/MM/dd"), Date)
            ti.ImageType = ImageTypeEnum.PDF

            ti.SourceFile = S
            ti.KNo = KanjyaInfo.KaruteNo
            Try
                ' The copy overwrites a file of the same name. A failed copy or rendering is
                ' swallowed, and the XML record is still written.
                IO.File.Copy(PdfPreview.FileName, inf, True)

                Dim rr As New Bytescout.PDFRenderer.RasterRenderer("licensee@company.example", "YOUR-PDFRENDERER-KEY")
                ' The rendering reads the copy in the patient folder, not the scratch file.
                rr.LoadDocumentFromFile(inf)
                rr.Save(tj, Bytescout.PDFRenderer.RasterImageFormat.Jpeg, 0, -1, 500)
            Catch ex As Exception

            End Try

            GlobalRegistry.NXmlClass.SaveXmlClass(tf, ti, GetType(ImageInfomation), False, Registry)

            'アップロード
            Try
                ' Upload happens only when the registry value AG_MYPAGE is 1, IInfo.LightFlg is
                ' False and GetAGDataFolder returns a non-empty folder. A second JPEG is rendered
                ' straight into that folder. Every error in this block is swallowed, so the local
                ' save still completes.
                If Registry.regkey.GetValue("AG_MYPAGE", 0) = 1 Then
                    If IInfo.LightFlg = False Then
                        Dim s1 As String = Functions.GetAGDataFolder(Registry, KanjyaInfo.KaruteNo)
                        If s1 <> "" Then
                            NFil.FileCopy(tf, NFil.GetFullPath(s1, IO.Path.GetFileName(tf)), True)
                            NFil.FileCopy(inf, NFil.GetFullPath(s1, IO.Path.GetFileName(inf)), False)
                            Try
                                Dim r As New Bytescout.PDFRenderer.RasterRenderer("licensee@company.example", "YOUR-PDFRENDERER-KEY")
                                r.LoadDocumentFromFile(inf)
                                r.Save(NFil.GetFullPath(s1, IO.Path.GetFileName(tj)), Bytescout.PDFRenderer.RasterImageFormat.Jpeg, 0, -1, 750)
                            Catch ex As Exception

                            End Try

                        End If
                    End If
                End If
            Catch ex As Exception

            End Try

            ' The new XML path is added to the main window's sXInfo list, and TpNewFlg is set
            ' there.
            MWindow.sXInfo.Add(tf)
            MWindow.TpNewFlg = True
            UiHelper.ShowSave(CType(FindResource("BG"), Brush), CType(FindResource("BD"), Brush), Me, 500)

        End If
        Me.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Pairs a PDF path with the target image path for ThumbnailWorker.
    ''' </summary>
    Private Class ThreadParm
        Property pdffile As String
        Property imgfile As String
        Public Sub New()

        End Sub
        Public Sub New(Pdf As String, Target As String)
            pdffile = Pdf
            imgfile = Target
        End Sub
    End Class

    ''' <summary>
    ''' Saves the shell's extra-large thumbnail of parm.pdffile as a JPEG at parm.imgfile. Any
    ''' failure, such as a missing thumbnail, is swallowed silently.
    ''' </summary>
    Private Sub ThumbnailWorker(parm As ThreadParm)
        Try
            '結果サムネ作成
            Dim shellFile As ShellFile = ShellFile.FromFilePath(parm.pdffile)
            shellFile.Thumbnail.ExtraLargeBitmap.Save(parm.imgfile, System.Drawing.Imaging.ImageFormat.Jpeg)
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' A new layout selection reruns Refresh, so for PlaqueType 2 and above the date dialog opens
    ''' again, and cancelling it closes the window.
    ''' </summary>
    Private Sub PL_ItemChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles LayoutList.ItemChanged
        PrintParams = Me.LayoutList.SelectedItem
        Refresh()
    End Sub
End Class
