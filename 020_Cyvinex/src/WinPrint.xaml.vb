' Builds a PDF report preview for one patient's diagnostic data, shows it in the embedded viewer
' PdfV, and lets the user print it or save it into the patient's folder. When the window loads, it
' takes the first layout from PL and calls Prepare, which fills the title list and renders the
' first preview. Changing the layout, remarks text or image, or pressing refresh, re-renders
' through Preview1. Preview1 writes a timestamped PDF into a temporary documents subfolder and
' loads it into PdfV. Saving copies the file PdfV currently shows and writes a JPG thumbnail and
' an XML record beside it, and closing the window empties the temporary folder.
Imports UIHelper
Imports System.IO
Imports System.Windows
Imports Bytescout.PDFRenderer


Public Class WinPrint
    Inherits System.Windows.Window

    ''' <summary>
    ''' Layout passed to MakePDF. It is set from PL on load and whenever PL's selection changes, and
    ''' printing does nothing while it is Nothing.
    ''' </summary>
    Public Property pp As PPPrint
    ''' <summary>
    ''' Supplies the diagram and date for the preview. Its Kensabi date also names the image that
    ''' clear deletes and stamps the saved metadata.
    ''' </summary>
    Public Property pj1 As DiagItem
    Public Property pj2 As DiagItem
    Public Property pj3 As DiagItem
    Public Property pj4 As DiagItem

    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public Property BikoM As List(Of BikoMasterItem)
    Public Property BikoString As String
    Public Property Lst As List(Of DiagItem)
    Public Property KI As KanjyaItem
    Public Property MWindow As MainWindow
    Public Property KensaType As String
    Public Property OriginalDate As Date

    ''' <summary>
    ''' Maps each of the nine LayoutPosition values onto the matching PDF text alignment, and any
    ''' other value leaves tfo.Align unchanged. The same options object is modified and returned.
    ''' </summary>
    Private Function SetAlign(bp As LayoutPosition, tfo As O2S.Components.PDF4NET.Graphics.Shapes.PDFTextFormatOptions) As O2S.Components.PDF4NET.Graphics.Shapes.PDFTextFormatOptions
        Select Case bp
            Case LayoutPosition.TopLeft
                tfo.Align = O2S.Components.PDF4NET.Graphics.PDFTextAlign.TopLeft
            Case LayoutPosition.TopCenter
                tfo.Align = O2S.Components.PDF4NET.Graphics.PDFTextAlign.TopCenter
            Case LayoutPosition.TopRight
                tfo.Align = O2S.Components.PDF4NET.Graphics.PDFTextAlign.TopRight
            Case LayoutPosition.MiddleLeft
                tfo.Align = O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleLeft
            Case LayoutPosition.MiddleCenter
                tfo.Align = O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleCenter
            Case LayoutPosition.MiddleRight
                tfo.Align = O2S.Components.PDF4NET.Graphics.PDFTextAlign.MiddleRight
            Case LayoutPosition.BottomLeft
                tfo.Align = O2S.Components.PDF4NET.Graphics.PDFTextAlign.BottomLeft
            Case LayoutPosition.BottomCenter
                tfo.Align = O2S.Components.PDF4NET.Graphics.PDFTextAlign.BottomCenter
            Case LayoutPosition.BottomRight
                tfo.Align = O2S.Components.PDF4NET.Graphics.PDFTextAlign.BottomRight
        End Select
        Return tfo
    End Function

    ''' <summary>
    ''' The file name is the current time to the second, so a render at 14:05:09 ends in 140509.pdf.
    ''' Each refresh therefore writes a new file instead of overwriting the one the viewer holds.
    ''' When pj1 is Nothing, no diagram or date is set. On failure the previous preview stays loaded
    ''' and MakePDF's error text is shown.
    ''' </summary>
    Private Sub Preview1()

        Dim MP As New MakePDF(gr, BS)
        If pj1 IsNot Nothing Then
            MP.Diag1 = pj1
            MP.Date1 = pj1.Kensabi
        End If
        MP.Filename = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Tatsujin6\Diagnodent\" & Now.ToString("yyyyMMddHHmmss") & ".pdf")

        MP.KI = KI
        MP.BikoString = BikoString
        MP.PP = pp
        MP.Title = CmbTitle.SelectedItem

        If MP.MakePDF("") Then
            PdfV.LoadFile(MP.Filename)
        Else
            MessageBox.Show(MP.LastError)
        End If

    End Sub
    Private Sub CmdRefresh_Click(sender As Object, e As RoutedEventArgs) Handles CmdRefresh.Click
        Refresh()
    End Sub

    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click
        If pp Is Nothing Then
            Return
        End If

        ' Printing sends the PDF already loaded in PdfV, not a fresh render, so it prints the last
        ' successful preview.
        Dim dp As New PrinterSetting
        dp.SetTPPrinter()            'プリンタを既定に変更
        Try
            PdfV.PrintWithDialog()
        Finally
            ' The default printer is restored only after the print dialog returns or fails.
            dp.SetDefPrinter()
        End Try
    End Sub

    Private Sub Refresh()
        Preview1()
    End Sub

    ''' <summary>
    ''' Removes every file in the temporary preview folder, including files left by earlier
    ''' sessions. A file that cannot be deleted is skipped without notice. Errors in this handler
    ''' are swallowed and the close is not cancelled.
    ''' </summary>
    Private Sub WinPrint_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            Dim tmppath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Tatsujin6\Diagnodent")
            Dim dirTmp As New DirectoryInfo(tmppath)

            If dirTmp.Exists Then
                For Each f As FileInfo In dirTmp.GetFiles
                    Try
                        f.Delete()
                    Catch ex As Exception

                    End Try
                Next

            End If
            PdfV.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Must run after gr is set, because the title list is read from the master folder. When the
    ''' XML loads as Nothing, a single fallback title is added. Index 0 is then selected before the
    ''' first render, so the preview starts with the first title.
    ''' </summary>
    Public Sub Prepare()
        Dim cfile As String = NFil.GetFullPath(gr.GetBaseFolder, "Master\DiagnodentTitle.xml")
        Dim cci As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(cfile, GetType(List(Of BikoMasterItem)))
        If cci IsNot Nothing Then
            For Each cp As BikoMasterItem In cci
                CmbTitle.Items.Add(cp.Meisyo)
            Next
        Else
            CmbTitle.Items.Add("Diagnodent")
        End If
        CmbTitle.SelectedIndex = 0
        Refresh()
    End Sub

    ''' <summary>
    ''' Only a confirmed dialog replaces the remarks text. Cancelling keeps the old text and skips
    ''' the re-render.
    ''' </summary>
    Private Sub CmdBiko_Click(sender As Object, e As RoutedEventArgs) Handles CmdBiko.Click
        Dim wb As New WinBikoSelect
        wb.BM = BikoM
        wb.Owner = Me
        If wb.ShowDialog = True Then
            BikoString = wb.BikoString
            Preview1()
        End If
    End Sub


    ''' <summary>
    ''' Deletes the stored image named CP\DIAG plus pj1's Kensabi as yyyyMMdd plus _1.jpg in the
    ''' patient folder, then re-renders so the preview no longer shows it.
    ''' </summary>
    Private Sub CmdClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdClear.Click
        NFil.FileDelete(IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\DIAG" & pj1.Kensabi.ToString("yyyyMMdd") & "_1.jpg"))
        Refresh()
    End Sub

    ''' <summary>
    ''' Copies the loaded preview into the patient's PDF folder under the same file name,
    ''' overwriting any file of that name. The .jpg thumbnail and .xml record share its base name.
    ''' Nothing happens when no file is loaded, and a failed folder creation or copy returns before
    ''' the record is written.
    ''' </summary>
    Private Sub CmdSave_Click(sender As Object, e As RoutedEventArgs) Handles CmdSave.Click
        Me.IsEnabled = True
        If PdfV.FileName <> "" Then
            Dim fn As String = IO.Path.GetFileName(PdfV.FileName)
            Dim tgtfile As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & fn)
            Dim xml As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & IO.Path.GetFileNameWithoutExtension(fn) & ".xml")
            Dim img As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & IO.Path.GetFileNameWithoutExtension(fn) & ".jpg")

            If Not NFil.FileExt(IO.Path.GetDirectoryName(tgtfile)) Then
                Try
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(tgtfile))
                Catch ex As Exception
                    MessageBox.Show("フォルダを作成できませんでした")
                    Me.IsEnabled = True
                    Return
                End Try
            End If

            ' The record is built before the copy. The date is stored as yyyy/MM/dd text, and the
            ' file name serves as both ID and source.
            Dim II As New ImageInfomation With {.ExeID = ExeIDEnum.Diagnodent, .ID = fn, .ImageDate = pj1.Kensabi.ToString("yyyy/MM/dd"), .ImageType = ImageTypeEnum.PDF, .SourceFile = fn, .KNo = KI.KaruteNo}
            Try
                File.Copy(PdfV.FileName, tgtfile, True)
            Catch ex As Exception
                MessageBox.Show("ファイルをコピーできませんでした")
                Me.IsEnabled = True
                Return
            End Try
            Try

                '一時サムネール作成
                Dim renderer As New RasterRenderer("licensee@company.example", "YOUR-LICENSE-KEY")
                ' The thumbnail is rendered from the copied file in the patient folder, not
                ' from the preview file. A failed render is swallowed here.
                renderer.LoadDocumentFromFile(tgtfile)
                ' renders PDF page into JPG file (first page of the PDF document)
                renderer.RenderPageToFile(0, RasterOutputFormat.JPG, img)


            Catch ex As Exception
            End Try
            ' This runs outside the Try above, so the metadata record is written even when the
            ' thumbnail failed.
            GlobalRegistry.NXmlClass.SaveXmlClass(xml, II, GetType(ImageInfomation), False)
        End If

        Me.IsEnabled = True
    End Sub
    ''' <summary>
    ''' Bundles the source PDF path and the target image path for ThumbnailWorker.
    ''' </summary>
    Private Class ThreadParm
        Public Sub New()

        End Sub
        Public Sub New(Pdf As String, Target As String)
            pdffile = Pdf
            imgfile = Target
        End Sub

        Public Property pdffile As String
        Public Property imgfile As String
    End Class
    ''' <summary>
    ''' Saves the shell's extra-large thumbnail of the PDF as a JPEG. Any failure leaves no image
    ''' and is swallowed.
    ''' </summary>
    Private Sub ThumbnailWorker(parm As ThreadParm)

        Try
            Dim file = Microsoft.WindowsAPICodePack.Shell.ShellFile.FromFilePath(parm.pdffile)
            Dim thumb As System.Drawing.Bitmap = file.Thumbnail.ExtraLargeBitmap
            thumb.Save(parm.imgfile, System.Drawing.Imaging.ImageFormat.Jpeg)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The layout is chosen before Prepare so that the first render has one. If preparation throws,
    ''' the user is told and the window closes.
    ''' </summary>
    Private Sub WinPrint_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If PL.Items.Count > 0 Then
            pp = PL.FirstItem
        End If
        Try
            Prepare()
        Catch ex As Exception
            MessageBox.Show("エラーが発生し、印刷プレビューを作成できませんでした")
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Each layout change re-renders at once with the newly selected layout.
    ''' </summary>
    Private Sub PL_ItemChanged(sender As Object, e As RoutedEventArgs) Handles PL.ItemChanged
        pp = PL.SelectedItem
        Refresh()
    End Sub
End Class
