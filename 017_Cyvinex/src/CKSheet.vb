Imports System.IO
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports O2S.Components.PDF4NET.Graphics.Shapes

''' <summary>
''' A treatment plan filled into a CK layout (CKPrint) as a PDF. MakePDF (UIHelper) draws what
''' every chart layout holds: the template, the plaque and pocket charts of the linked exams, the
''' texts (the plan's three remarks as #BIKO#, its date as #DATE#), lines and rectangles. Then come
''' the oral exam as tooth-row and arch charts (Ope), the RC chart with one block of RCSyosai fields
''' per RC item, the two linked pictures, and the rows of the three lists: each row's total or
''' choice with its unit (VX, VY) and its marked teeth, quadrant q from SqX, SqY, one tooth every
''' SMarginX, numbered as on screen.
''' </summary>
Public Class CKSheet
    Private ReadOnly gr As GlobalRegistry
    Private ReadOnly BS As BaseSettingInfo

    Public Property KI As KanjyaItem
    Public Property PP As CKPrint
    Public Property CKI As CKItem
    Public Property Plaque As PlaqueItem
    Public Property Pocket As PocketItem
    Public Property Kokujyoho As KokuItem
    Public Property KokuMaster As KokuMaster
    Public Property RC As RCItem
    ''' <summary>
    ''' The rows of the three lists (oral findings, treatment, periodontal care) as shown: S the
    ''' tooth marks, Meisyo2 the total or the choice, Meisyo3 the unit.
    ''' </summary>
    Public Property KRows As New List(Of CKSubItem)
    Public Property CRows As New List(Of CKSubItem)
    Public Property PRows As New List(Of CKSubItem)
    Public Property LastError As String = ""

    Public Sub New(gr As GlobalRegistry, BS As BaseSettingInfo)
        Me.gr = gr
        Me.BS = BS
    End Sub

    ''' <summary>Writes the sheet to OutFile; False with LastError set when it cannot be made.</summary>
    Public Function MakePDF(OutFile As String) As Boolean
        Dim basePdf = OutFile & ".base.pdf"
        Dim m As New MakePDF(gr, BS) With {.KI = KI, .PP = PP, .Pla1 = Plaque, .Pok1 = Pocket, .Date1 = CKI.Sakuseibi,
            .BikoString = String.Join(vbCrLf, {CKI.KBiko, CKI.CBiko, CKI.PBiko}.Where(Function(b) b <> ""))}
        If Not m.MakePDF(basePdf) Then
            LastError = m.LastError
            Return False
        End If
        Dim temp As New List(Of String) From {basePdf}
        Try
            Dim src = PDFFile.PDFFile.FromFile(basePdf)
            Using doc As New PDFDocument
                For i = 0 To src.PagesCount - 1
                    doc.Pages.Add(src.ExtractPage(i))
                Next
                Dim Canvas = Function(p As Integer) doc.Pages(Math.Min(Math.Max(p, 0), doc.Pages.Count - 1)).Canvas
                Dim pat = gr.GetPatientFolder(KI.KaruteNo)
                Dim Picture = Sub(box As PictureRectange, f As String)
                                  If box IsNot Nothing AndAlso NFil.FileExt(f) Then
                                      Canvas(box.PageIndex).DrawImage(New PDFImage(f), box.X, box.Y, box.W, box.H, 0, PDFKeepAspectRatio.AspectFit)
                                  End If
                              End Sub
                If Kokujyoho IsNot Nothing AndAlso KokuMaster IsNot Nothing Then
                    Dim f1 = OutFile & ".s.jpg", f2 = OutFile & ".b.jpg"
                    temp.AddRange({f1, f2})
                    If PP.ShiretsuImage IsNot Nothing AndAlso Ope.KokuShiretsuImage(gr, BS, Kokujyoho, KokuMaster, KI, f1) Then Picture(PP.ShiretsuImage, f1)
                    If PP.BateiImage IsNot Nothing AndAlso Ope.KokuBateiImage(gr, BS, Kokujyoho, KokuMaster, KI, f2) Then Picture(PP.BateiImage, f2)
                End If
                If RC IsNot Nothing Then
                    Picture(PP.RC, NFil.GetFullPath(pat, "CP\RC" & RC.Kensabi.ToString("yyyyMMdd") & ".jpg"))
                    If PP.RCSyosai IsNot Nothing AndAlso RC.Items IsNot Nothing Then
                        For n = 0 To RC.Items.Count - 1
                            Dim it = RC.Items(n)
                            For Each b In PP.RCSyosai
                                Dim s = b.StringFormat.Replace("#MEISYO#", it.Meisyo).Replace("#HYOKA#", CStr(it.Hyoka)).Replace("#HYOKA_MEISYO#", it.HyokaMeisyo) _
                                    .Replace("#VALUE#", CStr(it.Value)).Replace("#BIKO#", it.Biko).Replace("#BR#", vbCrLf)
                                Text(Canvas(b.PageIndex), s, b.FontFamily, b.FontSize, b.Color, b.Print.X, PP.RCStartY + n * PP.RCYMargin + b.Print.Y, b.Print.W, b.Print.H, b.Position)
                            Next
                        Next
                    End If
                End If
                If CKI.Picture1 <> "" Then Picture(PP.Picture1, NFil.GetFullPath(pat, CKI.Picture1))
                If CKI.Picture2 <> "" Then Picture(PP.Picture2, NFil.GetFullPath(pat, CKI.Picture2))
                Rows(Canvas, PP.KSubItem, KRows)
                Rows(Canvas, PP.CSubItem, CRows)
                Rows(Canvas, PP.PSubItem, PRows)
                doc.Save(OutFile)
            End Using
            Return True
        Catch ex As Exception
            LastError = ex.Message
            Return False
        Finally
            For Each f In temp
                NFil.FileDelete(f)
            Next
        End Try
    End Function

    ''' <summary>Row n of a list starts MarginY below row n-1, at the box's X and Y.</summary>
    Private Sub Rows(Canvas As Func(Of Integer, PDFCanvas), box As CKISubItemPrint, lst As List(Of CKSubItem))
        If box Is Nothing OrElse lst Is Nothing Then Exit Sub
        Dim g = Canvas(box.PageIndex)
        Dim qx = {0, box.S1X, box.S2X, box.S3X, box.S4X}, qy = {0, box.S1Y, box.S2Y, box.S3Y, box.S4Y}
        For n = 0 To lst.Count - 1
            Dim r = lst(n)
            Dim y = box.Y + n * box.MarginY
            If r.Meisyo2 <> "" Then Text(g, r.Meisyo2 & r.Meisyo3, PP.VFontFamily, PP.VFontSize, PP.VFontColor, box.X + box.VX, y + box.VY, 0, 0, LayoutPosition.All)
            For q = 1 To 4
                For k = 1 To 8
                    Dim v = r.S(q * 10 + k)
                    If v = 0 Then Continue For
                    ' Quadrants 1 and 4 run 8 to 1 from the left, 2 and 3 run 1 to 8, as on screen;
                    ' a deciduous tooth (2) shows A to E.
                    Dim col = If(q = 1 Or q = 4, 8 - k, k - 1)
                    Dim no = If(v = 2 And k < 6, ChrW(&HFF20 + k), ChrW(&HFF10 + k))
                    Text(g, no, PP.SFontFamily, PP.SFontSize, PP.SFontColor, box.X + qx(q) + col * box.SMarginX, y + qy(q), 0, 0, LayoutPosition.All)
                Next
            Next
        Next
    End Sub

    ''' <summary>Text in the box x, y, w, h; with no width, one line from x, y.</summary>
    Private Shared Sub Text(g As PDFCanvas, s As String, family As String, size As Integer, color As String, x As Double, y As Double, w As Double, h As Double, pos As LayoutPosition)
        If String.IsNullOrEmpty(s) Then Exit Sub
        Using fnt As New System.Drawing.Font(If(family, "Meiryo"), Math.Max(1, size))
            Dim ttf As New TrueTypeFont(fnt, True, True)
            Dim br As New PDFBrush(New PDFRgbColor(System.Drawing.ColorTranslator.FromHtml(If(String.IsNullOrEmpty(color), "#000000", color))))
            If w > 0 Then
                g.DrawTextBox(s, ttf, br, x, y, w, h, PrintFunctions.SetAlign(pos, New PDFTextFormatOptions With {.BreakLongWords = True}))
            Else
                g.DrawText(s, ttf, br, x, y)
            End If
        End Using
    End Sub
End Class
