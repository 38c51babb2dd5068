' Builds a one-page PDF preview from a layout PDF and the window's data, shows it in a viewer
' control, and lets the user print it or save it to a patient folder. Prepare fills the title and
' honorific combo boxes, the note master list and the logo before the first preview, because
' Preview1 reads those combo boxes. Preview1 draws the photos, then the layout's lines and
' rectangles, then placeholder boxes whose tokens are replaced with patient, clinic, note and date
' text. It saves the result as a timestamped temporary PDF, which CmdPrint and CmdSave then use
' through PdfV; closing the window deletes the temporary files.
Imports System.IO
Imports System.Windows
Imports System.Drawing
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports O2S.Components.PDF4NET.Graphics.Shapes
Imports Leadtools.Codecs
Imports Microsoft.Win32
Imports UIHelper
Imports TranslateCode
Imports System.Threading
Imports Microsoft.WindowsAPICodePack.Shell
Imports System.Drawing.Imaging

''' <summary>
''' WinPrint.xaml の相互作用ロジック
''' </summary>
Partial Public Class WinPrint
    ''' <summary>
    ''' One photo to place on the page: its image file, its target box and alignment, plus optional
    ''' pocket or plaque XML paths that can supply the note text.
    ''' </summary>
    Public Class PrintItem
        Public Property PP As PicturePositionItem
        Public Property ii As ImageInfomation
        Public Property Filename As String
        'ポケット情報
        Public Property PocketXMLName As String
        'プレート情報
        Public Property PlaqueXMLName As String
    End Class
    'プレビュースクリーンショットのリスト

    Public Property Print As New List(Of PrintItem)
    Public Property PP As PicturePosition
    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public Property BikoM As List(Of BikoMasterItem)
    ''' <summary>
    ''' Note text for the #BIKO# token; it is set by the note dialog, or on the first preview from
    ''' the first print item that has a pocket or plaque XML.
    ''' </summary>
    Public Property BikoString As String
    Public Property KI As KanjyaItem
    Public Property MWindow As MainWindow
    Public Property ReturnLayout As Boolean = False
    ''' <summary>
    ''' Clinic logo drawn into #PIC# boxes; it stays Nothing unless Prepare finds the logo file, and
    ''' then those boxes are skipped.
    ''' </summary>
    Private IinLogo As PDFImage
    ''' <summary>
    ''' Maps the layout's nine-way position onto the matching text alignment; it changes the passed
    ''' options object in place and returns that same object, so earlier settings such as
    ''' BreakLongWords are kept.
    ''' </summary>
    Private Function SetAlign(bp As LayoutPosition, tfo As PDFTextFormatOptions) As PDFTextFormatOptions

        Select Case bp

            Case LayoutPosition.BottomCenter
                tfo.Align = PDFTextAlign.BottomCenter
            Case LayoutPosition.BottomLeft
                tfo.Align = PDFTextAlign.BottomLeft
            Case LayoutPosition.BottomRight
                tfo.Align = PDFTextAlign.BottomRight
            Case LayoutPosition.MiddleLeft
                tfo.Align = PDFTextAlign.MiddleLeft
            Case LayoutPosition.MiddleCenter
                tfo.Align = PDFTextAlign.MiddleCenter
            Case LayoutPosition.MiddleRight
                tfo.Align = PDFTextAlign.MiddleRight
            Case LayoutPosition.TopCenter
                tfo.Align = PDFTextAlign.TopCenter
            Case LayoutPosition.TopLeft
                tfo.Align = PDFTextAlign.TopLeft
            Case LayoutPosition.TopRight
                tfo.Align = PDFTextAlign.TopRight
        End Select

        Return tfo
    End Function

    '画像挿入位置算出
    Private Function GetPosition(bp As LayoutPosition, ImgW As Integer, ImgH As Integer,
    r As PictureRectange) As Rectangle

        Dim rr As New Rectangle
        rr.X = r.X
        rr.Y = r.Y
        rr.Width = r.W
        rr.Height = r.H


        ' Top anchors in the wider case, Left anchors in the narrower case, and equal aspect
        ' ratios all fall through and return the full box unchanged.
        If (ImgW / ImgH) > (r.W / r.H) Then
            If bp = LayoutPosition.BottomCenter Or bp = LayoutPosition.BottomLeft Or bp = LayoutPosition.BottomRight Then
                rr.Y = r.Y + r.H - (r.W / ImgW) * ImgH
                rr.Height = (r.W / ImgW) * ImgH
            ElseIf bp = LayoutPosition.MiddleCenter Or bp = LayoutPosition.MiddleLeft Or bp = LayoutPosition.MiddleRight Then
                rr.Y = r.Y + ((r.H - (r.W / ImgW) * ImgH) / 2)
                rr.Height = (r.W / ImgW) * ImgH
            End If
        ElseIf (ImgW / ImgH) < (r.W / r.H) Then
            If bp = LayoutPosition.BottomCenter Or bp = LayoutPosition.MiddleCenter Or bp = LayoutPosition.TopCenter Then
                rr.Width = (r.H / ImgH) * ImgW
                rr.X = r.X + ((r.W - rr.Width) / 2)
            ElseIf bp = LayoutPosition.BottomRight Or bp = LayoutPosition.MiddleRight Or bp = LayoutPosition.TopRight Then
                rr.Width = (r.H / ImgH) * ImgW
                rr.X = r.X + r.W - rr.Width
            End If
        End If


        Return rr
    End Function


    ''' <summary>
    ''' Renders the whole preview from scratch on each call, so a refresh or a note change redraws
    ''' everything rather than updating a page in place.
    ''' </summary>
    Private Sub Preview1()

        Dim myPhotos As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

        Dim TempPicture As String = "Tatsujin6\Picture"
        ' The file name is the current time down to the second (14 digits), so each preview
        ' normally gets a new file in the shared temporary folder.
        Dim pfn As String = Now.ToString("yyyyMMddHHmmss") + ".pdf"
        Dim tefo As String = System.IO.Path.Combine(myPhotos, TempPicture, pfn)
        Dim basefol As String = System.IO.Path.GetDirectoryName(tefo)

        If NFol.FolderExt(basefol) = False Then
            Try
                Directory.CreateDirectory(basefol)
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString())
            End Try
        End If

        Dim pdff As PDFFile.PDFFile
        ' Without the layout PDF nothing is drawn and the viewer keeps whatever it showed before.
        If NFil.FileExt(PP.PDFPath) = False Then
            MessageBox.Show("レイアウトデータが見つかりません" + vbCrLf + PP.PDFPath)
            Return
        End If


        pdff = PDFFile.PDFFile.FromFile(PP.PDFPath)

        Dim doc As New PDFDocument()

        doc.SerialNumber = "PDF4NET-XXXXX-XXXXX-XXXXX-XXXXX-XXXXX"
        ' Only the layout's first page is copied, so the preview is always a single page.
        doc.Pages.Add(pdff.ExtractPage(0))
        Dim page As PDFPage = doc.Pages(0)

        Dim tfo As New PDFTextFormatOptions()
        tfo.BreakLongWords = True

        Dim fs As Single = 28.348
        Dim canv As PDFCanvas = page.Canvas


        For Each pi As PrintItem In Print

            ' Once BikoString is non-empty, later items never replace it, and a string chosen in
            ' the note dialog takes precedence over the XML notes.
            If BikoString = "" Then
                If pi.PocketXMLName <> "" Then
                    'ポケットパラメータ
                    Dim pocket As PocketItem = GlobalRegistry.NXmlClass.LoadXmlClass(pi.PocketXMLName, GetType(PocketItem))
                    BikoString = pocket.Biko.Replace(vbCrLf, String.Empty)
                ElseIf pi.PlaqueXMLName <> "" Then
                    'プレートパラメータ
                    Dim plaque As PlaqueItem = GlobalRegistry.NXmlClass.LoadXmlClass(pi.PlaqueXMLName, GetType(PlaqueItem))
                    BikoString = plaque.Biko.Replace(vbCrLf, String.Empty)
                End If
            End If


            Dim pimg As New PDFImage(pi.Filename)

            ' The image's own pixel size decides the fitted rectangle inside the layout box.
            Dim newwr As Rectangle = GetPosition(pi.PP.Position, pimg.Width, pimg.Height, pi.PP.Print)

            canv.DrawImage(pimg, newwr.X, newwr.Y, newwr.Width, newwr.Height, 0, PDFKeepAspectRatio.Always)


        Next

        Dim o As IINInfo = Me.MWindow.IInfo

        '線を引く
        If PP.Lines IsNot Nothing Then
            For Each pl As PrintLine In PP.Lines
                Dim lcol As Drawing.Color = Drawing.ColorTranslator.FromHtml(pl.LineColor)
                Dim colorrgb As PDFRgbColor = New PDFRgbColor(lcol)
                Dim pen As PDFPen = New PDFPen(colorrgb, pl.PenWidth)
                canv.DrawLine(pen, pl.x1, pl.y1, pl.x2, pl.y2)

            Next
        End If
        If PP.Rectanges IsNot Nothing Then
            For Each pl As PrintRectanges In PP.Rectanges
                Dim lcol As Drawing.Color = Drawing.ColorTranslator.FromHtml(pl.LineColor)
                Dim colorrgb As PDFRgbColor = New PDFRgbColor(lcol)
                Dim pen As PDFPen = New PDFPen(colorrgb, pl.PenWidth)
                ' A filled rectangle is painted with the fill brush first and then outlined with
                ' the pen, so the border stays visible over the fill.
                If pl.Fill = True Then
                    Dim lcolf As Drawing.Color = Drawing.ColorTranslator.FromHtml(pl.FillColor)
                    Dim colorrgbf As PDFRgbColor = New PDFRgbColor(lcolf)
                    Dim brushf As PDFBrush = New PDFBrush(colorrgbf)
                    canv.DrawRectangle(brushf, pl.Print.X, pl.Print.Y, pl.Print.W, pl.Print.H)
                End If
                canv.DrawRectangle(pen, pl.Print.X, pl.Print.Y, pl.Print.W, pl.Print.H)
            Next
        End If
        If PP.Others IsNot Nothing Then
            For Each bpi As BikoPositionItem In PP.Others
                Dim strD As String = bpi.StringFormat
                ' Each box's format string is checked in this order, and only the first token
                ' found is handled. A #PIC# box or a colour token box gets the logo or a solid
                ' colour fill, and none of its text is drawn.
                If InStr(bpi.StringFormat, "#PIC#") > 0 Then
                    '医院ロゴ挿入
                    If IinLogo IsNot Nothing Then
                        canv.DrawImage(IinLogo, bpi.Print.X, bpi.Print.Y, bpi.Print.W, bpi.Print.H, 0, PDFKeepAspectRatio.Always)
                    End If
                ElseIf InStr(bpi.StringFormat, "#POCKET_COLOR_LINE1#") > 0 Then

                    Dim lcol As Drawing.Color = Drawing.ColorTranslator.FromHtml(BS.ColorInfo.PocketLine1)
                    Dim colorrgb As PDFRgbColor = New PDFRgbColor(lcol)
                    Dim brush As PDFBrush = New PDFBrush(colorrgb)
                    canv.DrawRectangle(brush, bpi.Print.X, bpi.Print.Y, bpi.Print.W, bpi.Print.H)
                ElseIf InStr(bpi.StringFormat, "#POCKET_COLOR_LINE2#") > 0 Then

                    Dim lcol As Drawing.Color = Drawing.ColorTranslator.FromHtml(BS.ColorInfo.PocketLine2)
                    Dim colorrgb As PDFRgbColor = New PDFRgbColor(lcol)
                    Dim brush As PDFBrush = New PDFBrush(colorrgb)
                    canv.DrawRectangle(brush, bpi.Print.X, bpi.Print.Y, bpi.Print.W, bpi.Print.H)
                ElseIf InStr(bpi.StringFormat, "#POCKET_COLOR_S#") > 0 Then

                    Dim lcol As Drawing.Color = Drawing.ColorTranslator.FromHtml(BS.ColorInfo.PocketSyuketsu)
                    Dim colorrgb As PDFRgbColor = New PDFRgbColor(lcol)
                    Dim brush As PDFBrush = New PDFBrush(colorrgb)
                    canv.DrawRectangle(brush, bpi.Print.X, bpi.Print.Y, bpi.Print.W, bpi.Print.H)

                ElseIf InStr(bpi.StringFormat, "#POCKET_COLOR_H#") > 0 Then

                    Dim lcol As Drawing.Color = Drawing.ColorTranslator.FromHtml(BS.ColorInfo.PocketHaino)
                    Dim colorrgb As PDFRgbColor = New PDFRgbColor(lcol)
                    Dim brush As PDFBrush = New PDFBrush(colorrgb)
                    canv.DrawRectangle(brush, bpi.Print.X, bpi.Print.Y, bpi.Print.W, bpi.Print.H)

                ElseIf InStr(bpi.StringFormat, "#POCKET_COLOR_SH#") > 0 Then

                    Dim lcol As Drawing.Color = Drawing.ColorTranslator.FromHtml(BS.ColorInfo.PocketSyuketsuHaino)
                    Dim colorrgb As PDFRgbColor = New PDFRgbColor(lcol)
                    Dim brush As PDFBrush = New PDFBrush(colorrgb)
                    canv.DrawRectangle(brush, bpi.Print.X, bpi.Print.Y, bpi.Print.W, bpi.Print.H)

                Else
                    '文字列挿入
                    If KI IsNot Nothing Then
                        ReplaceText(strD, "#KNO#", KI.KaruteNo)
                        ReplaceText(strD, "#KMEI#", KI.KanjyaMei + CmbKeisyo.Text)
                        ReplaceText(strD, "#SEX#", KI.SexName)
                        ' If the format contains #AGE# and the age is not positive, the whole
                        ' string is cleared, so that box prints nothing at all.
                        If Not String.IsNullOrEmpty(strD) AndAlso strD.IndexOf("#AGE#") > -1 Then
                            If KI.Nenrei > 0 Then
                                ReplaceText(strD, "#AGE#", KI.Nenrei)
                            Else
                                strD = ""
                            End If
                        End If

                    Else
                        ReplaceText(strD, "#KNO#", "")
                        ReplaceText(strD, "#KMEI#", "")
                        ReplaceText(strD, "#AGE#", "")
                        ReplaceText(strD, "#SEX#", "")
                    End If

                    ReplaceText(strD, "#IMEI#", o.Name)
                    ReplaceText(strD, "#IJ1#", o.J1)
                    ReplaceText(strD, "#IJ2#", o.J2)
                    ReplaceText(strD, "#ITEL#", o.TEL)
                    ReplaceText(strD, "#IMAIL#", o.Mail)
                    ReplaceText(strD, "#IURL#", o.URL)
                    ReplaceText(strD, "#IOTHER1#", o.Other1)
                    ReplaceText(strD, "#IOTHER2#", o.Other2)
                    ReplaceText(strD, "#BIKO#", BikoString)
                    ReplaceText(strD, "#TODAY#", Today.ToString("yyyy/MM/dd"))
                    ' #DATE0# takes the first print item's image date; when that date is the
                    ' default value, the token is not replaced.
                    If Print IsNot Nothing AndAlso Print.Count > 0 AndAlso Print(0).ii.ImageDate <> Nothing Then
                        ReplaceText(strD, "#DATE0#", Print(0).ii.ImageDate.ToString("yyyy/MM/dd"))
                    End If


                    ReplaceText(strD, "#TITLE#", CmbTitle.SelectedItem)


                    ' Boxes whose text ends up empty are skipped, so no font or brush is created
                    ' for them.
                    If strD <> "" Then

                        ' A font is built for every text box from the box's family and size, and
                        ' it is disposed once the text has been drawn.
                        Dim ff As New System.Drawing.Font(bpi.FontFamily, bpi.FontSize)



                        Dim font As New TrueTypeFont(ff, True, True)
                        ' tfo is shared by every text box, so each box resets its alignment here
                        ' before drawing.
                        tfo = SetAlign(bpi.Position, tfo)

                        Dim lcol As Drawing.Color = Drawing.ColorTranslator.FromHtml(bpi.Color)
                        Dim color As PDFRgbColor = New PDFRgbColor(lcol)


                        Dim Kbrush As PDFBrush = New PDFBrush(color)

                        canv.DrawTextBox(strD, font, Kbrush, bpi.Print.X, bpi.Print.Y, bpi.Print.W, bpi.Print.H, tfo)
                        ff.Dispose()
                    End If

                End If
            Next
        End If

        doc.Save(tefo)
        ' Loading the saved file makes it PdfV.FileName, which CmdSave copies and CmdPrint prints.
        PdfV.LoadFile(tefo)


    End Sub
    ''' <summary>
    ''' Replaces every occurrence of dis in s through ByRef; an empty or Nothing s, or one without
    ''' the token, is left as it is.
    ''' </summary>
    Private Sub ReplaceText(ByRef s As String, dis As String, tar As String)
        If Not String.IsNullOrEmpty(s) AndAlso s.IndexOf(dis) > -1 Then
            s = Replace(s, dis, tar)
        End If
    End Sub

    Private Sub CmdRefresh_Click(sender As Object, e As RoutedEventArgs) Handles CmdRefresh.Click
        Preview1()
    End Sub

    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click

        ' The printer switch is undone in Finally, so the default printer is restored even if the
        ' print dialog throws.
        If PP IsNot Nothing Then
            Dim psi As New PrinterSetting
            psi.SetTPPrinter()
            Try
                PdfV.PrintWithDialog()
            Finally
                psi.SetDefPrinter()
            End Try
        End If


    End Sub


    ''' <summary>
    ''' Deletes every file in the temporary picture folder, not just this window's previews. Each
    ''' failed delete is ignored, so one locked file does not stop the others or the viewer from
    ''' closing.
    ''' </summary>
    Private Sub WinPrint_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing

        Try
            'ファイル削除
            Dim myPhotos As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

            Dim TempPicture As String = "Tatsujin6\Picture"

            Dim DPPicture As String = System.IO.Path.Combine(myPhotos, TempPicture)

            Dim di As New DirectoryInfo(DPPicture)
            If di.Exists Then
                For Each fi As FileInfo In di.GetFiles
                    Try
                        fi.Delete()
                    Catch ex As Exception

                    End Try
                Next

            End If
            PdfV.Close()

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Must run after gr, PP, Print, MWindow and the patient are set, because it finishes by
    ''' calling Preview1. Each master list falls back to a single default entry when its XML cannot
    ''' be loaded, so index 0 is always valid.
    ''' </summary>
    Public Sub Prepare()
        '部位
        Dim MFN As String = NFil.GetFullPath(gr.GetBaseFolder, "Master\PictureTitle.xml")
        Dim TM As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(MFN, GetType(List(Of BikoMasterItem)))
        If TM IsNot Nothing Then
            For Each tmc As BikoMasterItem In TM
                CmbTitle.Items.Add(tmc.Meisyo)
            Next

        Else
            CmbTitle.Items.Add("口腔内写真")
        End If
        CmbTitle.SelectedIndex = 0
        '敬称
        MFN = NFil.GetFullPath(gr.GetBaseFolder, "Master\PictureKeisyo.xml")
        Dim KEI As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(MFN, GetType(List(Of BikoMasterItem)))
        If KEI IsNot Nothing Then
            For Each keic As BikoMasterItem In KEI
                CmbKeisyo.Items.Add(keic.Meisyo)
            Next
        Else
            CmbKeisyo.Items.Add("様")
        End If
        CmbKeisyo.SelectedIndex = 0
        '備考リスト
        MFN = NFil.GetFullPath(gr.GetBaseFolder, "Master\PictureBiko.xml")

        ' This list is not checked here; it is only handed to the note dialog.
        BikoM = GlobalRegistry.NXmlClass.LoadXmlClass(MFN, GetType(List(Of BikoMasterItem)))
        If NFil.FileExt(gr.GetBaseFolder(), "Master\IIN.png") = True Then
            IinLogo = New PDFImage(NFil.GetFullPath(gr.GetBaseFolder, "Master\IIN.png"))

        End If

        Preview1()

    End Sub

    Private Sub CmdBiko_Click(sender As Object, e As RoutedEventArgs) Handles CmdBiko.Click
        Dim w As New WinBikoSelect
        w.BM = BikoM
        w.Owner = Me
        ' The note and the preview change only when the dialog returns True; a cancel keeps the
        ' previous note.
        If w.ShowDialog = True Then
            BikoString = w.BikoString
            Preview1()
        End If

    End Sub

    ''' <summary>
    ''' Copies the PDF currently in the viewer into the patient's PDF folder under the same file
    ''' name, and writes a JPEG thumbnail and an XML description next to it that share its base
    ''' name. The window stays disabled while this runs and is enabled again on every exit path.
    ''' </summary>
    Private Sub CmdSave_Click(sender As Object, e As RoutedEventArgs) Handles CmdSave.Click
        Me.IsEnabled = False
        ' With no file loaded in the viewer, nothing is saved.
        If PdfV.FileName <> "" Then


            Dim bfnm As String = Path.GetFileName(PdfV.FileName)

            Dim pfn As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" + bfnm)
            Dim xfn As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" + Path.GetFileNameWithoutExtension(bfnm) + ".xml")
            Dim jfn As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" + Path.GetFileNameWithoutExtension(bfnm) + ".jpg")
            If NFil.FileExt(Path.GetDirectoryName(pfn)) = False Then
                Try
                    Directory.CreateDirectory(Path.GetDirectoryName(pfn))
                Catch ex As Exception
                    MessageBox.Show("フォルダを作成できませんでした")
                    Me.IsEnabled = True
                    Return
                End Try

            End If

            Dim iinfo As New ImageInfomation
            iinfo.ExeID = ExeIDEnum.PDF
            iinfo.ID = bfnm
            ' Formatting today and parsing it back gives a date-only value with no time part.
            iinfo.ImageDate = CDate(Today().ToString("yyyy/MM/dd"))
            iinfo.ImageType = ImageTypeEnum.PDF
            iinfo.SourceFile = bfnm
            iinfo.KNo = KI.KaruteNo
            Try

                ' An existing file with the same name is overwritten.
                IO.File.Copy(PdfV.FileName, pfn, True)
            Catch ex As Exception
                MessageBox.Show("ファイルをコピーできませんでした")
                Me.IsEnabled = True
                Return
            End Try
            Try
                ' The thumbnail is made on a separate thread, but Join waits for it, so the click
                ' handler still blocks until it is done. Thumbnail errors are ignored, so the XML
                ' is written even without a JPEG.
                Dim t1 As New Thread(AddressOf ThumbnailWorker)
                t1.Start(New ThreadParm(PdfV.FileName, jfn))
                t1.Join()

            Catch ex As Exception

            End Try
            GlobalRegistry.NXmlClass.SaveXmlClass(xfn, iinfo, GetType(ImageInfomation), False)

        End If
        Me.IsEnabled = True
    End Sub
    ''' <summary>
    ''' Carries the source PDF path and the JPEG target path into ThumbnailWorker, which takes a
    ''' single argument.
    ''' </summary>
    Private Class ThreadParm
        Public Property pdffile As String
        Public Property imgfile As String
        Public Sub New()

        End Sub
        Public Sub New(Pdf As String, Target As String)
            pdffile = Pdf
            imgfile = Target
        End Sub

    End Class
    ''' <summary>
    ''' Asks the Windows shell for the PDF's extra-large thumbnail and saves it as JPEG. Any failure
    ''' is swallowed, leaving no image behind.
    ''' </summary>
    Private Sub ThumbnailWorker(parm As ThreadParm)
        'PDFFileをImageへ変更
        Try
            Dim pdfs As ShellFile = ShellFile.FromFilePath(parm.pdffile)
            Dim thumb As Drawing.Bitmap = pdfs.Thumbnail.ExtraLargeBitmap
            thumb.Save(parm.imgfile, ImageFormat.Jpeg)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Closing goes through WinPrint_Closing, which removes the temporary preview files.
    ''' </summary>
    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub
End Class
