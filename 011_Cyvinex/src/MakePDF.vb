Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports O2S.Components.PDF4NET.Graphics.Shapes

''' <summary>
''' Fills a chart print layout (PPPrint) into a PDF: the template pages of PP.PDFPath (a blank A4
''' page without one), the exam charts saved in the patient's CP folder (PLAQUE, POCKET and DIAG
''' plus the exam date) in the Plaque1/2, Pocket1/2 and Diag1 boxes, the chosen pictures in the
''' Picture boxes, and the text boxes, lines and rectangles of the layout. The charts are the ones
''' saved with the exams; the exam lists, the comparison settings and the mode flags are kept for
''' charts drawn anew, which need the chart library (010, Ope).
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
                Dim Chart = Sub(box As PictureRectange, kind As String, d As Date)
                                Dim f = NFil.GetFullPath(pat, "CP\" & kind & d.ToString("yyyyMMdd") & ".jpg")
                                If box IsNot Nothing AndAlso d <> Nothing AndAlso NFil.FileExt(f) Then
                                    Canvas(box.PageIndex).DrawImage(New PDFImage(f), box.X, box.Y, box.W, box.H, 0, PDFKeepAspectRatio.AspectFit)
                                End If
                            End Sub
                If Pla1 IsNot Nothing Then Chart(PP.Plaque1, "PLAQUE", Pla1.Kensabi)
                If Pla2 IsNot Nothing Then Chart(PP.Plaque2, "PLAQUE", Pla2.Kensabi)
                If Pok1 IsNot Nothing Then Chart(PP.Pocket1, "POCKET", Pok1.Kensabi)
                If Pok2 IsNot Nothing Then Chart(PP.Pocket2, "POCKET", Pok2.Kensabi)
                If Diag1 IsNot Nothing Then Chart(PP.Diag1, "DIAG", Diag1.Kensabi)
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
