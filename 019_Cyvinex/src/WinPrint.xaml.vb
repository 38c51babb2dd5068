' Builds and shows a PDF preview of one risk-chart record, then prints it or files it with the
' patient. Preview1 copies a page from the selected template PDF and draws layout items on it
' through DrawContents. It then adds an optional chart image and a judgement image, then one row
' per record item, breaking onto a new template page when space runs out. It saves the result
' under a timestamped name in the user's Documents RC folder and loads it into the PdfV viewer.
' CmdSave_Click copies that file into the patient folder with XML metadata and a JPEG rendering,
' and closing the window deletes every file in the RC folder.
Imports System.IO
Imports O2S.Components
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports O2S.Components.PDF4NET.Graphics.Shapes
Imports O2S.Components.PDF4NET.PDFFile
Imports System.Drawing.Printing
Imports Bytescout.PDFRenderer
Imports System.Drawing.Imaging
Imports Microsoft.WindowsAPICodePack
Imports Microsoft.WindowsAPICodePack.Shell
Public Class WinPrint
    ''' <summary>
    ''' Pairs a source PDF path with a target image path so that both can be handed to
    ''' ThumbnailWorker as one argument.
    ''' </summary>
    Private Class ThreadParm
        Public Property pdffile As String
        Public Property imgfile As String
        Public Sub New()
        End Sub
        Public Sub New(ByVal Pdf As String, ByVal Target As String)
            pdffile = Pdf
            imgfile = Target
        End Sub
    End Class

    Public Property PrintProfile As KQPrint
    Public Property CurrentRecord As RCItem
    Public Property Registry As GlobalRegistry
    Public Property Settings As BaseSettingInfo
    Public Property ViewHelper As UIHelper
    Public Property Patient As KanjyaItem
    Public Property MWindow As MainWindow

    ''' <summary>
    ''' Clinic logo loaded in WinPrint_Loaded when Master\IIN.png exists; DrawContents draws it for
    ''' any item whose format contains #PIC#, and skips those items while it is Nothing.
    ''' </summary>
    Dim IinLogo As PDF4NET.Graphics.Shapes.PDFImage
    ''' <summary>
    ''' Maps each LayoutPosition to the PDFTextAlign of the same name on the options passed in and
    ''' returns that same object; a value matching no case leaves Align as it was.
    ''' </summary>
    Private Function SetAlign(ByVal bp As LayoutPosition, ByVal tfo As PDF4NET.Graphics.Shapes.PDFTextFormatOptions) As PDF4NET.Graphics.Shapes.PDFTextFormatOptions
        Select Case bp
            Case LayoutPosition.TopLeft
                tfo.Align = PDFTextAlign.TopLeft
            Case LayoutPosition.TopCenter
                tfo.Align = PDFTextAlign.TopCenter
            Case LayoutPosition.TopRight
                tfo.Align = PDFTextAlign.TopRight
            Case LayoutPosition.MiddleLeft
                tfo.Align = PDFTextAlign.MiddleLeft
            Case LayoutPosition.MiddleCenter
                tfo.Align = PDFTextAlign.MiddleCenter
            Case LayoutPosition.MiddleRight
                tfo.Align = PDFTextAlign.MiddleRight
            Case LayoutPosition.BottomLeft
                tfo.Align = PDFTextAlign.BottomLeft
            Case LayoutPosition.BottomCenter
                tfo.Align = PDFTextAlign.BottomCenter
            Case LayoutPosition.BottomRight
                tfo.Align = PDFTextAlign.BottomRight
        End Select
        Return tfo
    End Function
    Dim bmp As Drawing.Bitmap
    Dim ig As Drawing.Graphics

    ''' <summary>
    ''' Draws one layout block: text and picture items first, then lines, then rectangles. Every Y
    ''' is shifted by BaseY, so the same block can be drawn at a page's absolute position (0) or
    ''' below flowing content (the content footer passes PageY). A Nothing block or Nothing list is
    ''' skipped.
    ''' </summary>
    Private Sub DrawContents(ByRef g As PDF4NET.Graphics.PDFCanvas, ByVal pi As PrintItem, ByVal iinfo As IINInfo, ByVal tfo As PDF4NET.Graphics.Shapes.PDFTextFormatOptions, Optional ByVal BaseY As Integer = 0)
        If Not pi Is Nothing Then
            If Not pi.Others Is Nothing Then
                For Each Biko In pi.Others
                    Dim str As String = Biko.StringFormat
                    ' A #PIC# item is drawn as the logo scaled into its box; its format string is
                    ' not used as text.
                    If InStr(Biko.StringFormat, "#PIC#") > 0 Then
                        If IinLogo IsNot Nothing Then
                            g.DrawImage(IinLogo, Biko.Print.X, Biko.Print.Y + BaseY, Biko.Print.W, Biko.Print.H, 0, PDF4NET.Graphics.Shapes.PDFKeepAspectRatio.Expand)
                        End If
                    Else
                        ' Patient placeholders become empty strings when no patient is set, so the
                        ' raw tokens never reach the page.
                        If Patient IsNot Nothing Then
                            ReplaceText(str, "#KNO#", Patient.KaruteNo)
                            ReplaceText(str, "#KMEI#", Patient.KanjyaMei)
                        Else
                            ReplaceText(str, "#KNO#", "")
                            ReplaceText(str, "#KMEI#", "")
                        End If
                        ReplaceText(str, "#IMEI#", iinfo.Name)
                        ReplaceText(str, "#IJ1#", iinfo.J1)
                        ReplaceText(str, "#IJ2#", iinfo.J2)
                        ReplaceText(str, "#ITEL#", iinfo.TEL)
                        ReplaceText(str, "#IMAIL#", iinfo.Mail)
                        ReplaceText(str, "#IURL#", iinfo.URL)
                        ReplaceText(str, "#IOTHER1#", iinfo.Other1)
                        ReplaceText(str, "#IOTHER2#", iinfo.Other2)
                        If Not String.IsNullOrEmpty(str) AndAlso str.IndexOf("#BIKO#") > -1 Then
                            tfo.LineSpacing = 5
                        End If
                        ReplaceText(str, "#BIKO#", CurrentRecord.Biko)
                        ReplaceText(str, "#TODAY#", Today.ToString("yyyy/MM/dd"))
                        ReplaceText(str, "#DATE#", CurrentRecord.Kensabi.ToString("yyyy/MM/dd"))
                        ' Reads the title combo, which Prepare fills and selects before the first
                        ' preview.
                        ReplaceText(str, "#TITLE#", CStr(CmbTitle.SelectedItem))
                        ReplaceText(str, "#TANTO1#", CurrentRecord.TantoIshi)
                        ReplaceText(str, "#TANTO2#", CurrentRecord.TantoEiseishi)
                        ' An item whose text comes out empty draws nothing, yet it still resets
                        ' the line spacing below.
                        If str <> "" Then
                            Dim fnt As New System.Drawing.Font(Biko.FontFamily, Biko.FontSize)
                            Dim trueTypeFont As New TrueTypeFont(fnt, True, True)
                            ' SetAlign writes into the same tfo object used for later items, so
                            ' each text item sets its own alignment before drawing.
                            tfo = SetAlign(Biko.Position, tfo)
                            Dim col As Drawing.Color = System.Drawing.ColorTranslator.FromHtml(Biko.Color)
                            Dim fcol As New PDF4NET.Graphics.PDFRgbColor(col)
                            Dim Brush As New PDF4NET.Graphics.PDFBrush(fcol)
                            g.DrawTextBox(str, trueTypeFont, Brush, Biko.Print.X, Biko.Print.Y + BaseY, Biko.Print.W, Biko.Print.H, tfo)
                            ' Only the GDI font is disposed here; the TrueTypeFont built from it
                            ' has already been used for drawing.
                            fnt.Dispose()
                        End If
                        tfo.LineSpacing = 0
                    End If
                Next
            End If
            If Not pi.Lines Is Nothing Then
                For Each ln In pi.Lines
                    Dim col As Drawing.Color = System.Drawing.ColorTranslator.FromHtml(ln.LineColor)
                    Dim fcol As New PDF4NET.Graphics.PDFRgbColor(col)
                    Dim pen As New PDF4NET.Graphics.PDFPen(fcol, ln.PenWidth)
                    g.DrawLine(pen, ln.x1, ln.y1 + BaseY, ln.x2, ln.y2 + BaseY)
                Next
            End If
            If Not pi.Rectanges Is Nothing Then
                For Each rct In pi.Rectanges
                    Dim col As Drawing.Color = System.Drawing.ColorTranslator.FromHtml(rct.LineColor)
                    Dim fcol As New PDF4NET.Graphics.PDFRgbColor(col)
                    Dim pen As New PDF4NET.Graphics.PDFPen(fcol, rct.PenWidth)
                    ' The fill is painted before the outline, so the border stays visible on top
                    ' of it.
                    If rct.Fill = True Then
                        Dim fillc As Drawing.Color = System.Drawing.ColorTranslator.FromHtml(rct.FillColor)
                        Dim fillcol As New PDF4NET.Graphics.PDFRgbColor(fillc)
                        Dim bsh As New PDF4NET.Graphics.PDFBrush(fillcol)
                        g.DrawRectangle(bsh, rct.Print.X, rct.Print.Y + BaseY, rct.Print.W, rct.Print.H)
                    End If
                    g.DrawRectangle(pen, rct.Print.X, rct.Print.Y + BaseY, rct.Print.W, rct.Print.H)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces every occurrence of dis in s in place; an empty or Nothing s, or one without the
    ''' token, is left untouched.
    ''' </summary>
    Private Sub ReplaceText(ByRef s As String, ByVal dis As String, ByVal tar As String)
        If Not String.IsNullOrEmpty(s) AndAlso s.IndexOf(dis) > -1 Then
            s = Replace(s, dis, tar)
        End If
    End Sub


    ''' <summary>
    ''' Fits an image into a layout box and keeps its aspect ratio. If the image is relatively wider
    ''' than the box, the width fills and the height scales; Top keeps the box's Y, Middle centres
    ''' it, Bottom aligns to its foot. If relatively taller, the height fills; Left keeps X, Center
    ''' centres, Right aligns right. Equal ratios return the box unchanged. Example: a 200x100 image
    ''' in a 100x100 box at Y=50 gives height 50, and BottomCenter puts Y at 100.
    ''' </summary>
    Private Function GetPosition(ByVal bp As LayoutPosition, ByVal ImgW As Integer, ByVal ImgH As Integer, ByVal r As PictureRectange) As Drawing.Rectangle
        Dim ret As New Drawing.Rectangle
        ret.X = r.X : ret.Y = r.Y : ret.Width = r.W : ret.Height = r.H
        If ImgW / ImgH > r.W / r.H Then
            If bp = LayoutPosition.BottomCenter Or bp = LayoutPosition.BottomLeft Or bp = LayoutPosition.BottomRight Then
                ret.Y = r.Y + r.H - (r.W / ImgW * ImgH)
                ret.Height = r.W / ImgW * ImgH
            ElseIf bp = LayoutPosition.MiddleLeft Or bp = LayoutPosition.MiddleCenter Or bp = LayoutPosition.MiddleRight Then
                ret.Y = r.Y + (r.H - (r.W / ImgW * ImgH)) / 2
                ret.Height = r.W / ImgW * ImgH
            End If
        ElseIf ImgW / ImgH < r.W / r.H Then
            ' Preview1 always passes TopCenter, so a tall image is centred horizontally: 100x200
            ' into a 100x100 box at X=0 gives width 50 and X=25.
            If bp = LayoutPosition.BottomCenter Or bp = LayoutPosition.MiddleCenter Or bp = LayoutPosition.TopCenter Then
                ret.Width = r.H / ImgH * ImgW
                ret.X = r.X + (r.W - ret.Width) / 2
            ElseIf bp = LayoutPosition.BottomRight Or bp = LayoutPosition.MiddleRight Or bp = LayoutPosition.TopRight Then
                ret.Width = r.H / ImgH * ImgW
                ret.X = r.X + r.W - ret.Width
            End If
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Estimates the text height as font size times the line count. Every vbCr-separated piece adds
    ''' its wrapped-line overflow, Ceiling(width/Base)-1. Every vbCrLf adds one line, plus one for
    ''' the first line. Example: "A"+vbCrLf+"B" with both pieces narrower than Base gives 0+0+1+1 =
    ''' 2 lines, so 20 at size 10.
    ''' </summary>
    Private Function CalcH(ByVal Str As String, ByVal Base As Integer, ByVal fnt As PDF4NET.Graphics.Fonts.TrueTypeFont) As Integer
        Dim strs() As String = Str.Split(CChar(Microsoft.VisualBasic.vbCr))
        Dim Line As Integer = 0

        For Each s In strs
            Line += Math.Ceiling(fnt.MeasureString(s) / Base) - 1
        Next
        ' The length difference is two characters per vbCrLf, hence the division by 2.
        Line = Line + (Str.Length - Str.Replace(Microsoft.VisualBasic.vbCrLf, "").Length) / 2 + 1
        Return (fnt.Size * Line)

    End Function

    ''' <summary>
    ''' Returns the number of characters removed, which is two per vbCrLf pair:
    ''' "a"+vbCrLf+"b"+vbCrLf gives 4.
    ''' </summary>
    Private Function CountCrLf(ByVal s As String, c As Char) As Integer
        Return (s.Length - s.Replace(Microsoft.VisualBasic.vbCrLf, "").Length)
    End Function

    ''' <summary>
    ''' Rebuilds the whole preview PDF from PrintProfile and CurrentRecord and shows it; it does
    ''' nothing when no profile is selected. Each call writes a new file, named to the second.
    ''' </summary>
    Private Sub Preview1()
        If PrintProfile Is Nothing Then Exit Sub
        Dim bpath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Dim ReportDir As String = "Tatsujin6\RC"
        Dim newfile As String = Path.Combine(bpath, ReportDir, Now.ToString("yyyyMMddHHmmss") & ".pdf")
        Dim newdir As String = Path.GetDirectoryName(newfile)
        ' A failure to create the folder is only reported; the save further down then runs against
        ' the missing folder.
        If Not NFol.FolderExt(newdir) Then
            Try
                Directory.CreateDirectory(newdir)
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString)
            End Try
        End If
        Dim src As PDFFile = PDFFile.FromFile(PrintProfile.PDFPath)
        Dim doc As New PDFDocument()
        doc.SerialNumber = "YOUR_PDF4NET_SERIAL_NUMBER"
        ' Page 0 of the template is the first-page background; continuation pages use page 1 when
        ' the template has one.
        doc.Pages.Add(src.ExtractPage(0))
        Dim pg As PDFPage = doc.Pages(0)
        Dim g As PDFCanvas = pg.Canvas
        Dim iinfo As IINInfo = Registry.GetIinInfo
        Dim tfo As New PDF4NET.Graphics.Shapes.PDFTextFormatOptions
        tfo.BreakLongWords = True
        Dim fcol As New PDF4NET.Graphics.PDFRgbColor(CByte(0), CByte(0), CByte(0))
        Dim Brush As New PDF4NET.Graphics.PDFBrush(fcol)
        Dim fnt As New System.Drawing.Font("Meiryo", 10)
        Dim fnt12 As New System.Drawing.Font("Meiryo", 12)
        Dim fntT As New System.Drawing.Font("Meiryo", 14)
        Dim fntGoSm As New System.Drawing.Font("ＭＳ ゴシック", 10)
        Dim trueTypeFont As New TrueTypeFont(fnt, True, True)
        Dim trueTypeFont12 As New TrueTypeFont(fnt12, True, True)
        Dim trueTypeFontT As New TrueTypeFont(fntT, True, True)
        Dim trueTypeFontSmall As New TrueTypeFont(fntGoSm, True, True)
        Dim BorderPen As New PDF4NET.Graphics.PDFPen(fcol, 1)

        ' The header is drawn at absolute coordinates on the first page only.
        DrawContents(g, PrintProfile.Header, iinfo, tfo, 0)
        Dim PageY As Integer = PrintProfile.HeaderHeight
        Dim NewPage As Boolean = True
        ' The chart image is looked for in the patient's CP folder under the record date; it is
        ' drawn only when that file exists and the profile gives the chart box a width.
        Dim ChartImage As String = NFil.GetFullPath(Registry.GetPatientFolder(Patient.KaruteNo), "CP\RC" & CurrentRecord.Kensabi.ToString("yyyyMMdd") & ".jpg")
        If NFil.FileExt(ChartImage) And PrintProfile.Chart.W > 0 Then
            Dim ch As New PDF4NET.Graphics.Shapes.PDFImage(ChartImage)
            Dim size As Drawing.Rectangle = GetPosition(LayoutPosition.TopCenter, ch.Width, ch.Height, PrintProfile.Chart)
            g.DrawImage(ch, size.X, size.Y, size.Width, size.Height, 0, PDF4NET.Graphics.Shapes.PDFKeepAspectRatio.Expand)
        End If
        ' The judgement image comes from the shared master folder and needs both a file name on
        ' the record and a Hantei box in the profile.
        If CurrentRecord.HanteiImage <> "" AndAlso PrintProfile.Hantei IsNot Nothing Then
            Dim Hantei As String = NFil.GetFullPath(Registry.GetBaseFolder, "Master\RCHantei\" & CurrentRecord.HanteiImage)
            If NFil.FileExt(Hantei) And PrintProfile.Hantei.W > 0 Then
                Dim ch As New PDF4NET.Graphics.Shapes.PDFImage(Hantei)
                Dim size As Drawing.Rectangle = GetPosition(LayoutPosition.TopCenter, ch.Width, ch.Height, PrintProfile.Hantei)
                g.DrawImage(ch, size.X, size.Y, size.Width, size.Height, 0, PDF4NET.Graphics.Shapes.PDFKeepAspectRatio.Expand)
            End If
        End If
        PageY = PrintProfile.HeaderHeight
        For Each s In CurrentRecord.Items
            ' NewPage is only True for the first item, so the Pages layout is drawn once, on the
            ' first page, and not at all when the record has no items.
            If NewPage Then
                DrawContents(g, PrintProfile.Pages, iinfo, tfo, 0)
                NewPage = False
            End If

            Dim strs As New List(Of String)
            Dim fmts As New List(Of String)
            Dim bos As New List(Of BikoPositionItem)
            Dim tfos As New List(Of PDF4NET.Graphics.Shapes.PDFTextFormatOptions)
            Dim fnts As New List(Of TrueTypeFont)
            Dim bshs As New List(Of PDF4NET.Graphics.PDFBrush)
            Dim MaxH As Integer = 0

            ' First pass: build and measure every field of this row without drawing, so the row's
            ' full height is known before deciding on a page break.
            For Each b In PrintProfile.RCSyosai

                Dim fnt1 As New System.Drawing.Font(b.FontFamily, b.FontSize)
                Dim trueTypeFont1 As New TrueTypeFont(fnt1, True, True)
                Dim tfo1 As New PDF4NET.Graphics.Shapes.PDFTextFormatOptions
                ' Each field keeps options of its own, so its alignment is not changed by the next
                ' field's.
                tfo1.BreakLongWords = tfo.BreakLongWords
                tfo1 = SetAlign(b.Position, tfo1)
                Dim col As Drawing.Color = System.Drawing.ColorTranslator.FromHtml(b.Color)
                Dim fcol1 As New PDF4NET.Graphics.PDFRgbColor(col)
                Dim Brush1 As New PDF4NET.Graphics.PDFBrush(fcol1)
                Dim str As String = HyokaFormat(s, b.StringFormat)
                Dim CalcHH As Integer = 0
                If Not String.IsNullOrEmpty(str) Then
                    ' Wrapping is estimated against the profile's BikoWidth rather than each
                    ' field's own width.
                    CalcHH = CalcH(str, PrintProfile.BikoWidth, trueTypeFont1)
                End If
                ' MaxH tracks the lowest bottom edge of any field, measured from the row top.
                If MaxH < CalcHH + b.Print.Y Then
                    MaxH = CalcHH + b.Print.Y
                End If
                strs.Add(str)
                fnts.Add(trueTypeFont1)
                bos.Add(b)
                bshs.Add(Brush1)
                tfos.Add(tfo1)
                fnt1.Dispose()

            Next
            ' Rows are at least MinContentH tall; with ContentHLock every row is exactly
            ' MinContentH, however much text it holds.
            If MaxH < PrintProfile.MinContentH Then
                MaxH = PrintProfile.MinContentH
            End If
            If PrintProfile.ContentHLock Then
                MaxH = PrintProfile.MinContentH
            End If
            ' A row that would end below Y 800, margin included, moves to a new template page and
            ' starts at PageStartY; one row taller than a page is still drawn whole on that page.
            If PrintProfile.YMargin + PageY + MaxH > 800 Then
                If src.PagesCount > 1 Then
                    doc.Pages.Add(src.ExtractPage(1))
                Else
                    doc.Pages.Add(src.ExtractPage(0))
                End If
                pg = doc.Pages(doc.Pages.Count - 1)
                g = pg.Canvas
                PageY = PrintProfile.PageStartY
            End If

            ' Second pass: draw the fields measured above at the row's final Y.
            For i As Integer = 0 To strs.Count - 1
                If Not strs(i) Is Nothing Then
                    g.DrawTextBox(strs(i), fnts(i), bshs(i), bos(i).Print.X, PageY + bos(i).Print.Y, bos(i).Print.W, bos(i).Print.H, tfos(i))
                End If
            Next
            ' The next row starts below this one plus the profile's vertical margin.
            PageY += PrintProfile.YMargin + MaxH
        Next
        If PrintProfile.ContentFooter IsNot Nothing Then
            ' The content footer flows right after the last row and moves to a new page if the
            ' space left is smaller than its height.
            If pg.Height - PageY < PrintProfile.ContentFooterHeight Then
                If src.PagesCount > 1 Then
                    doc.Pages.Add(src.ExtractPage(1))
                Else
                    doc.Pages.Add(src.ExtractPage(0))
                End If
                pg = doc.Pages(doc.Pages.Count - 1)
                g = pg.Canvas
                PageY = PrintProfile.PageStartY
            End If
            DrawContents(g, PrintProfile.ContentFooter, iinfo, tfo, PageY)
            PageY += PrintProfile.ContentFooterHeight
        End If
        ' The footer is drawn at absolute coordinates, so it only needs a fresh page when flowing
        ' content has already reached into its area.
        If pg.Height - PageY < PrintProfile.FooterHeight Then
            If src.PagesCount > 1 Then
                doc.Pages.Add(src.ExtractPage(1))
            Else
                doc.Pages.Add(src.ExtractPage(0))
            End If
            pg = doc.Pages(doc.Pages.Count - 1)
            g = pg.Canvas
        End If
        DrawContents(g, PrintProfile.Footer, iinfo, tfo, 0)
        doc.Save(newfile)
        PdfV.LoadFile(newfile)
    End Sub

    ''' <summary>
    ''' Fills a row format string from one record item; #BR# becomes vbCrLf, which CalcH counts as a
    ''' line break. #HYOKA# does not match inside #HYOKA_MEISYO#, so the order of these replacements
    ''' does not matter.
    ''' </summary>
    Private Function HyokaFormat(ByVal s As RCSubItem, ByVal sformat As String) As String
        Dim ret As String
        ret = Replace(sformat, "#MEISYO#", s.Meisyo)
        ret = Replace(ret, "#HYOKA#", CStr(s.Hyoka))
        ret = Replace(ret, "#HYOKA_MEISYO#", s.HyokaMeisyo)
        ret = Replace(ret, "#VALUE#", CStr(s.Value))
        ret = Replace(ret, "#BIKO#", s.Biko)
        ret = Replace(ret, "#BR#", vbCrLf)
        Return ret
    End Function

    Private Sub CmdRefresh_Click(sender As Object, e As RoutedEventArgs) Handles CmdRefresh.Click
        Preview1()
    End Sub

    ''' <summary>
    ''' The printer is switched for the print dialog and switched back in Finally, so the default is
    ''' restored even if printing throws.
    ''' </summary>
    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click
        If Not PrintProfile Is Nothing Then
            Dim psettinhg As New PrinterSetting
            psettinhg.SetTPPrinter()
            Try
                PdfV.PrintWithDialog()
            Finally
                psettinhg.SetDefPrinter()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Deletes every file in the RC preview folder, including previews from earlier runs. A file
    ''' that fails to delete is skipped, and any other failure while closing is ignored.
    ''' </summary>
    Private Sub WinPrint_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            Dim bpath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Tatsujin6\RC")
            Dim DI As New DirectoryInfo(bpath)
            If DI.Exists Then
                For Each f In DI.GetFiles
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
    ''' Fills the title list, makes sure the header, footer and page blocks exist, then builds the
    ''' first preview. It reads PrintProfile members, so it throws when no profile is selected;
    ''' WinPrint_Loaded catches that.
    ''' </summary>
    Public Sub Prepare()
        Dim bs As List(Of BikoMasterItem) = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(Registry.GetBaseFolder, "Master\RCTitle.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        If Not bs Is Nothing Then
            For Each b In bs
                CmbTitle.Items.Add(b.Meisyo)
            Next
        Else
            ' Without a title master file, one fixed default title is offered.
            CmbTitle.Items.Add("リスクチャート")
        End If
        ' A title must be selected before Preview1 runs, because #TITLE# reads the selected item.
        CmbTitle.SelectedIndex = 0
        If PrintProfile.Header Is Nothing Then
            PrintProfile.Header = New PrintItem
        End If
        If PrintProfile.Footer Is Nothing Then
            PrintProfile.Footer = New PrintItem
        End If
        If PrintProfile.Pages Is Nothing Then
            PrintProfile.Pages = New PrintItem
        End If

        bmp = New Drawing.Bitmap(10, 10)
        ig = Drawing.Graphics.FromImage(bmp)
        Preview1()
    End Sub

    Private Sub WinPrint_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If PL.Items.Count > 0 Then
            ' The first profile in the list is used unless the user picks another, which
            ' PL_ItemChanged handles.
            PrintProfile = PL.FirstItem
        End If
        ' The logo is loaded before Prepare so that the first preview already contains it.
        If NFil.FileExt(Registry.GetBaseFolder, "Master\IIN.png") Then
            IinLogo = New PDFImage(NFil.GetFullPath(Registry.GetBaseFolder, "Master\IIN.png"))
        End If
        ' Any failure while preparing shows an error and closes the window, instead of leaving an
        ' empty preview open.
        Try
            Prepare()
        Catch ex As Exception
            MessageBox.Show("エラーが発生し、印刷プレビューを作成できませんでした")
            Me.Close()
        End Try
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Files the shown preview with the patient and keeps the window disabled meanwhile; every exit
    ''' path re-enables it. Nothing happens when no file is loaded.
    ''' </summary>
    Private Sub CmdSave_Click(sender As Object, e As RoutedEventArgs) Handles CmdSave.Click
        Me.IsEnabled = False
        If PdfV.FileName <> "" Then
            Dim fname As String = Path.GetFileName(PdfV.FileName)
            ' The PDF, its XML record and its JPEG share the preview's timestamped base name in
            ' the patient's PDF folder.
            Dim Dest As String = NFil.GetFullPath(Registry.GetPatientFolder(Patient.KaruteNo), "PDF\" & fname)
            Dim DestXml As String = NFil.GetFullPath(Registry.GetPatientFolder(Patient.KaruteNo), "PDF\" & Path.GetFileNameWithoutExtension(fname) & ".xml")
            Dim DestJpg As String = NFil.GetFullPath(Registry.GetPatientFolder(Patient.KaruteNo), "PDF\" & Path.GetFileNameWithoutExtension(fname) & ".jpg")
            If Not NFil.FileExt(Path.GetDirectoryName(Dest)) Then
                Try
                    Directory.CreateDirectory(Path.GetDirectoryName(Dest))
                Catch ex As Exception
                    MessageBox.Show("フォルダを作成できませんでした")
                    Me.IsEnabled = True
                    Exit Sub
                End Try
            End If
            Dim IInfo As New ImageInfomation
            IInfo.ExeID = ExeIDEnum.RC
            IInfo.ID = fname
            ' Formatting and parsing again drops the time of day, so the image date is midnight of
            ' the record date.
            IInfo.ImageDate = CDate(CurrentRecord.Kensabi.ToString("yyyy/MM/dd"))
            IInfo.ImageType = ImageTypeEnum.PDF
            IInfo.SourceFile = fname
            IInfo.KNo = Patient.KaruteNo
            Try
                File.Copy(PdfV.FileName, Dest, True)
            Catch ex As Exception
                MessageBox.Show("ファイルをコピーできませんでした")
                Me.IsEnabled = True
                Exit Sub
            End Try
            ' A rendering failure is ignored; the PDF and the XML are still saved.
            Try
                Dim renderer As RasterRenderer = New RasterRenderer("YOUR_REGISTRATION_NAME", "YOUR_REGISTRATION_KEY")
                renderer.LoadDocumentFromFile(Dest)
                renderer.Save(DestJpg, Bytescout.PDFRenderer.RasterImageFormat.Jpeg, 0, -1, 500)
            Catch ex As Exception
            End Try
            GlobalRegistry.NXmlClass.SaveXmlClass(DestXml, IInfo, GetType(ImageInfomation), False, Registry)
            Try
                ' The copy to the AG data folder runs only when the AG_MYPAGE registry value is 1
                ' and the clinic is not flagged Light. Any failure there is ignored, and the local
                ' save still counts.
                If Registry.regkey.GetValue("AG_MYPAGE", 0) = 1 Then
                    If Not Registry.GetIinInfo.LightFlg Then
                        Dim agfolder As String = Functions.GetAGDataFolder(Registry, Patient.KaruteNo)
                        If agfolder <> "" Then
                            NFil.FileCopy(DestXml, NFil.GetFullPath(agfolder, Path.GetFileName(DestXml)), True)
                            ' Here the PDF copy passes False and the XML copy True for the last
                            ' argument.
                            NFil.FileCopy(Dest, NFil.GetFullPath(agfolder, Path.GetFileName(Dest)), False)
                            Try
                                Dim renderer As RasterRenderer = New RasterRenderer("YOUR_REGISTRATION_NAME", "YOUR_REGISTRATION_KEY")
                                renderer.LoadDocumentFromFile(Dest)
                                renderer.Save(NFil.GetFullPath(agfolder, Path.GetFileName(DestJpg)), Bytescout.PDFRenderer.RasterImageFormat.Jpeg, 0, -1, 750)
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
            ' Registers the new XML with the main window and sets its flag before showing the
            ' saved notice.
            MWindow.sXInfo.Add(DestXml)
            MWindow.TpNewFlg = True
            ViewHelper.ShowSave(Me.FindResource("BG"), Me.FindResource("BD"), Me, 500)
        End If
        Me.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Saves the shell's extra-large thumbnail of the PDF as a JPEG at the target path; any failure
    ''' is ignored, leaving no image.
    ''' </summary>
    Private Sub ThumbnailWorker(ByVal parm As ThreadParm)
        Try
            Dim sh As Microsoft.WindowsAPICodePack.Shell.ShellFile = Microsoft.WindowsAPICodePack.Shell.ShellFile.FromFilePath(parm.pdffile)
            sh.Thumbnail.ExtraLargeBitmap.Save(parm.imgfile, System.Drawing.Imaging.ImageFormat.Jpeg)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Changing the selected profile rebuilds the preview at once with the new layout.
    ''' </summary>
    Private Sub PL_ItemChanged(sender As Object, e As RoutedEventArgs) Handles PL.ItemChanged
        PrintProfile = PL.SelectedItem
        Preview1()

    End Sub
End Class
