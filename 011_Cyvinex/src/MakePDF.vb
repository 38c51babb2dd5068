Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports O2S.Components.PDF4NET.Graphics.Shapes

''' <summary>
''' Fills a chart print layout (PPPrint) into a PDF: the template pages of PP.PDFPath (a blank A4
''' page without one), the exam charts in the Plaque1 to 4, Pocket1/2 and Diag1 boxes, the chosen
''' pictures in the Picture boxes, and the text boxes, lines and rectangles of the layout. A chart is
''' the one saved with the exam in the patient's CP folder (PLAQUE, POCKET and DIAG plus the exam
''' date), or drawn anew through the chart library (010, Ope): the plaque chart with the
''' interdental brushes of ShikanBurashiData when the layout's ShikanBurashiMode is set, the pocket
''' chart of each tooth's deepest site when its PocketMaxMode is set. With PlaqueMode (PocketMode)
''' the boxes of that kind left without an exam take the exams of PlaqueList (PocketList) dated
''' before the first one, newest first. A comparison (Pok2 with a threshold PocketHikakuKbn above 0
''' or PocketHikakuSFlg, as 036's WinHikaku hands them) puts the comparison chart of Pok1 against
''' Pok2 in Pocket1 and Pok1's record page coloured where it changed against Pok2 in Pocket2.
''' </summary>
Public Class MakePDF
    Private ReadOnly gr As GlobalRegistry
    Private ReadOnly BS As BaseSettingInfo

    Public Property KI As KanjyaItem
    Public Property PP As PPPrint
    Public Property Filename As String = ""
    Public Property Title As String = ""
    Public Property BikoString As String = ""
    Public Property LastError As String = ""
    Public Property Date1 As Date
    Public Property Date2 As Date
    Public Property Pla1 As PlaqueItem
    Public Property Pla2 As PlaqueItem
    Public Property Pok1 As PocketItem
    Public Property Pok2 As PocketItem
    Public Property Diag1 As DiagItem
    Public Property PlaqueMode As Boolean = False
    Public Property PocketMode As Boolean = False
    Public Property PlaqueList As List(Of PlaqueItem)
    Public Property PocketList As List(Of PocketItem)
    Public Property ShikanBurashiData As List(Of ShikanBurashiItem)
    ''' <summary>The pictures chosen with UIHelper.GetPicture (Picture.ImageListItem).</summary>
    Public Property PictureList As IEnumerable
    Public Property PocketHikakuKbn As Integer = 0
    Public Property PocketHikakuSFlg As Boolean = False

    Public Sub New(gr As GlobalRegistry, BS As BaseSettingInfo)
        Me.gr = gr
        Me.BS = BS
    End Sub

    ''' <summary>
    ''' Writes the PDF to OutFile, or to Filename when OutFile is "". False with LastError set when
    ''' the layout is missing or the file cannot be written.
    ''' </summary>
    Public Function MakePDF(OutFile As String) As Boolean
        LastError = ""
        If OutFile <> "" Then Filename = OutFile
        If PP Is Nothing Then
            LastError = "レイアウトが選択されていません"
            Return False
        End If
        Try
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Filename))
            Using doc As New PDFDocument
                If NFil.FileExt(PP.PDFPath) Then
                    Dim tmpl = PDFFile.PDFFile.FromFile(PP.PDFPath)
                    For i = 0 To tmpl.PagesCount - 1
                        doc.Pages.Add(tmpl.ExtractPage(i))
                    Next
                Else
                    doc.Pages.Add(New PDFPage With {.Size = PDFPageSize.A4})
                End If
                Dim Canvas = Function(p As Integer) doc.Pages(Math.Min(Math.Max(p, 0), doc.Pages.Count - 1)).Canvas
                Dim pat = gr.GetPatientFolder(KI.KaruteNo)
                Dim Chart = Sub(box As PictureRectange, img As Func(Of PDFImage))
                                Dim pi = If(box Is Nothing, Nothing, img())
                                If pi IsNot Nothing Then Canvas(box.PageIndex).DrawImage(pi, box.X, box.Y, box.W, box.H, 0, PDFKeepAspectRatio.AspectFit)
                            End Sub
                Dim Saved = Function(kind As String, d As Date) As PDFImage
                                Dim f = NFil.GetFullPath(pat, "CP\" & kind & d.ToString("yyyyMMdd") & ".jpg")
                                Return If(d <> Nothing AndAlso NFil.FileExt(f), New PDFImage(f), Nothing)
                            End Function
                Dim PlaBox = {PP.Plaque1, PP.Plaque2, PP.Plaque3, PP.Plaque4}
                Dim Pla = Listed({Pla1, Pla2, Nothing, Nothing}, If(PlaqueMode, PlaqueList, Nothing), Function(c) c.Kensabi)
                For i = 0 To 3
                    Dim pj = Pla(i)
                    If pj IsNot Nothing Then Chart(PlaBox(i), Function() If(PP.ShikanBurashiMode, Picture(Ope.PlaqueImage(gr, BS, OpenPlaque(pj), True, ShikanBurashiData)), Saved("PLAQUE", pj.Kensabi)))
                Next
                If Pok1 IsNot Nothing AndAlso Pok2 IsNot Nothing AndAlso (PocketHikakuKbn > 0 OrElse PocketHikakuSFlg) Then
                    Functions.OpenPocketData(Pok1, KI)
                    Functions.OpenPocketData(Pok2, KI)
                    Chart(PP.Pocket1, Function() Stacked(If(PP.PocketMaxMode OrElse Pok1.PMode = PocketModeEnum.Mode1, Ope.PocketHikakuImage1(gr, BS, Pok1, Pok2, KI), Ope.PocketHikakuImage(gr, BS, Pok1, Pok2, KI))))
                    Chart(PP.Pocket2, Function() Drawn(Function(f) Ope.PocketKarteImageWithDoyo(gr, BS, Pok1, f, Pok2, PocketHikakuKbn, PocketHikakuSFlg)))
                Else
                    Dim Pok = Listed({Pok1, Pok2}, If(PocketMode, PocketList, Nothing), Function(c) c.Kensabi)
                    For i = 0 To 1
                        Dim pj = Pok(i)
                        If pj IsNot Nothing Then Chart({PP.Pocket1, PP.Pocket2}(i), Function() If(PP.PocketMaxMode, Drawn(Function(f) Ope.PocketImage1(gr, BS, Functions.OpenPocketData(pj, KI), KI, f)), Saved("POCKET", pj.Kensabi)))
                    Next
                End If
                If Diag1 IsNot Nothing Then Chart(PP.Diag1, Function() Saved("DIAG", Diag1.Kensabi))
                If PictureList IsNot Nothing AndAlso PP.Picture IsNot Nothing Then
                    Dim i = 0
                    For Each pic In PictureList
                        If i >= PP.Picture.Count Then Exit For
                        Dim box = PP.Picture(i)
                        Canvas(box.PageIndex).DrawImage(New PDFImage(CStr(pic.source)), box.X, box.Y, box.W, box.H, 0, PDFKeepAspectRatio.AspectFit)
                        i += 1
                    Next
                End If
                For Each ln In If(PP.Lines, New List(Of PrintLine))
                    Canvas(ln.PageIndex).DrawLine(New PDFPen(New PDFRgbColor(System.Drawing.ColorTranslator.FromHtml(ln.LineColor)), ln.PenWidth), ln.x1, ln.y1, ln.x2, ln.y2)
                Next
                For Each r In If(PP.Rectanges, New List(Of PrintRectanges))
                    Dim c = Canvas(r.PageIndex)
                    If r.Fill Then c.DrawRectangle(New PDFBrush(New PDFRgbColor(System.Drawing.ColorTranslator.FromHtml(r.FillColor))), r.Print.X, r.Print.Y, r.Print.W, r.Print.H)
                    c.DrawRectangle(New PDFPen(New PDFRgbColor(System.Drawing.ColorTranslator.FromHtml(r.LineColor)), r.PenWidth), r.Print.X, r.Print.Y, r.Print.W, r.Print.H)
                Next
                For Each b In If(PP.Others, New List(Of BikoPositionItem))
                    Dim c = Canvas(b.PageIndex)
                    If InStr(b.StringFormat, "#PIC#") > 0 Then
                        Dim logo = NFil.GetFullPath(gr.GetBaseFolder, "Master\IIN.png")
                        If NFil.FileExt(logo) Then c.DrawImage(New PDFImage(logo), b.Print.X, b.Print.Y, b.Print.W, b.Print.H, 0, PDFKeepAspectRatio.AspectFit)
                        Continue For
                    End If
                    Dim s = FillText(b.StringFormat)
                    If s = "" Then Continue For
                    Using fnt As New System.Drawing.Font(If(b.FontFamily, "Meiryo"), Math.Max(1, b.FontSize))
                        c.DrawTextBox(s, New TrueTypeFont(fnt, True, True), New PDFBrush(New PDFRgbColor(System.Drawing.ColorTranslator.FromHtml(If(b.Color, "#000000")))),
                                      b.Print.X, b.Print.Y, b.Print.W, b.Print.H, PrintFunctions.SetAlign(b.Position, New PDFTextFormatOptions With {.BreakLongWords = True}))
                    End Using
                Next
                doc.Save(Filename)
            End Using
            Return True
        Catch ex As Exception
            LastError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The exams set for the boxes, those left empty filled from list (when given) with its exams
    ''' not on the page dated before the first exam, newest first.
    ''' </summary>
    Private Shared Function Listed(Of T As Class)(exams As T(), list As List(Of T), Kensabi As Func(Of T, Date)) As T()
        If list Is Nothing Then Return exams
        Dim more = list.Where(Function(c) Not exams.Any(Function(e) e IsNot Nothing AndAlso Kensabi(e) = Kensabi(c)) AndAlso
                                  (exams(0) Is Nothing OrElse Kensabi(c) < Kensabi(exams(0)))).OrderByDescending(Kensabi).GetEnumerator
        For i = 0 To exams.Length - 1
            If exams(i) Is Nothing AndAlso more.MoveNext Then exams(i) = more.Current
        Next
        Return exams
    End Function

    ''' <summary>The plaque exam with its teeth and plaque read from the saved strings, as 035 reads them.</summary>
    Private Shared Function OpenPlaque(pj As PlaqueItem) As PlaqueItem
        For n = 1 To 50
            pj.Kensashi(n) = CInt(pj.KensashiSave.Substring(n - 1, 1))
            For r = 1 To 5
                pj.Plaque(r, n) = If(pj.Kensashi(n) < 3, CInt(pj.PlaqueSave(r).Substring(n - 1, 1)), 0)
            Next
        Next
        Return pj
    End Function

    Private Shared Function Picture(img As System.Drawing.Image) As PDFImage
        Return If(img Is Nothing, Nothing, New PDFImage(img))
    End Function

    ''' <summary>The chart that make writes to the file it is given (a temporary one, deleted after).</summary>
    Private Shared Function Drawn(make As Func(Of String, Boolean)) As PDFImage
        Dim f = IO.Path.GetTempFileName()
        Try
            Return If(make(f), New PDFImage(f), Nothing)
        Finally
            IO.File.Delete(f)
        End Try
    End Function

    ''' <summary>The comparison chart: its halves (sites 1-3, 4-6) one above the other, as in the saved chart.</summary>
    Private Shared Function Stacked(r As Ope.PocketReturnImage) As PDFImage
        If r?.Image1 Is Nothing OrElse r.Image2 Is Nothing Then Return Picture(r?.Image1)
        Using bmp As New System.Drawing.Bitmap(r.Image1.Width, r.Image1.Height + r.Image2.Height + 50), g = System.Drawing.Graphics.FromImage(bmp)
            g.Clear(System.Drawing.Color.White)
            g.DrawImage(r.Image1, 0, 0, r.Image1.Width, r.Image1.Height)
            g.DrawImage(r.Image2, 0, r.Image1.Height + 50, r.Image2.Width, r.Image2.Height)
            Return New PDFImage(bmp)
        End Using
    End Function

    ''' <summary>The layout text with its #...# fields filled from the patient, clinic and exams.</summary>
    Friend Function FillText(format As String) As String
        If String.IsNullOrEmpty(format) Then Return ""
        Dim ii = gr.GetIinInfo()
        Dim tanto1 = If(Pla1?.TantoIshi, If(Pok1?.TantoIshi, If(Diag1?.TantoIshi, "")))
        Dim tanto2 = If(Pla1?.TantoEiseishi, If(Pok1?.TantoEiseishi, If(Diag1?.TantoEiseishi, "")))
        Dim fields As New Dictionary(Of String, String) From {
            {"#KNO#", KI?.KaruteNo}, {"#KMEI#", KI?.KanjyaMei},
            {"#IMEI#", ii?.Name}, {"#IJ1#", ii?.J1}, {"#IJ2#", ii?.J2}, {"#ITEL#", ii?.TEL}, {"#IMAIL#", ii?.Mail},
            {"#IURL#", ii?.URL}, {"#IOTHER1#", ii?.Other1}, {"#IOTHER2#", ii?.Other2},
            {"#BIKO#", BikoString}, {"#TITLE#", Title}, {"#TODAY#", Today.ToString("yyyy/MM/dd")},
            {"#DATE1#", If(Date1 = Nothing, "", Date1.ToString("yyyy/MM/dd"))}, {"#DATE2#", If(Date2 = Nothing, "", Date2.ToString("yyyy/MM/dd"))},
            {"#DATE#", If(Date1 = Nothing, "", Date1.ToString("yyyy/MM/dd"))}, {"#TANTO1#", tanto1}, {"#TANTO2#", tanto2}}
        For Each f In fields
            format = format.Replace(f.Key, If(f.Value, ""))
        Next
        Return format
    End Function
End Class
