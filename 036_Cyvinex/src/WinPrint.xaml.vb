' Builds, previews, prints and archives a patient's periodontal pocket chart as a PDF, using the
' chart option in pp and up to four exam rows pj1 to pj4. The window load runs Prepare, which
' fills the title list and calls Refresh. Refresh picks exam rows by the option's type and then
' renders with Preview1, Preview2 or Preview3. Each preview writes a new timestamped PDF into a
' per-user scratch folder and loads it into the viewer PdfV. Print, save and clear actions then
' work on whatever file the viewer holds, and closing the window empties the scratch folder.
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.PDFFile
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports O2S.Components.PDF4NET.Forms
Imports O2S.Components.PDF4NET.Graphics.Shapes
Imports System.Drawing
Imports BaseSetting
Imports Bytescout.PDFRenderer
Imports Microsoft.WindowsAPICodePack.Shell
Imports System.Drawing.Imaging
Imports System.ComponentModel
Imports System.IO


''' <summary>
''' State is set by the caller before the window loads. Lst, DateList, KI, Original, gr and BS must
''' be assigned, because Refresh and the previews read them without null checks.
''' </summary>
Public Class WinPrint
    Inherits System.Windows.Window

    ''' <summary>
    ''' Chart option in effect. It starts as the first item of PL on load and is replaced whenever
    ''' PL's selection changes. Refresh, CmdPrint and DirectPrint do nothing while it is Nothing.
    ''' </summary>
    Public Property pp As PPPrint 'ポケットチャートオプション
    ''' <summary>
    ''' pj1 to pj4 are the exam rows drawn top to bottom. Each is looked up from Lst by exam date,
    ''' and Nothing means that slot is left blank.
    ''' </summary>
    Public Property pj1 As PocketItem '検査結果１row
    Public Property pj2 As PocketItem '検査結果２row
    Public Property pj3 As PocketItem '検査結果３row
    Public Property pj4 As PocketItem '検査結果４row
    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public Property UI As UIHelper
    Public Property BikoM As List(Of BikoMasterItem)
    Public Property BikoString As String

    ''' <summary>
    ''' Source of the exam rows. A selected date picks the first entry whose Kensabi equals it, or
    ''' Nothing when none matches.
    ''' </summary>
    Public Property Lst As List(Of PocketItem)
    ''' <summary>
    ''' Dates offered by the date-selection dialogs.
    ''' </summary>
    Public Property DateList As List(Of Date)
    Public Property KI As KanjyaItem
    Public Property MWindow As MainWindow
    Public Property KensaType As String
    ''' <summary>
    ''' Path most recently produced by the parameterless GetFileName, which overwrites it on every
    ''' call.
    ''' </summary>
    Public Property tempPDFFileName As String
    Public Property IInfo As IINInfo
    ''' <summary>
    ''' Exam the window was opened for. Type 1 prints it directly, and the date dialogs in Refresh
    ''' use its date as their default.
    ''' </summary>
    Public Property Original As PocketItem
    ''' <summary>
    ''' When True, Loaded hides the picture, save and related controls, and DrawSyosaiText leaves
    ''' out the PISA figure.
    ''' </summary>
    Public Property PamLicenseMode As Boolean = False
    ''' <summary>
    ''' Pictures chosen through CmdPicSelect. They are passed unchanged to MakePDF in Preview1.
    ''' </summary>
    Public Property PictureList As List(Of Picture.ImageListItem)

    ''' <summary>
    ''' Maps each LayoutPosition to the PDFTextAlign of the same name. It changes the passed options
    ''' object and returns that same object. A position not listed leaves Align as it was.
    ''' </summary>
    Private Function SetAlign(bp As LayoutPosition, tfo As PDFTextFormatOptions) As PDFTextFormatOptions
        Select Case bp
            Case LayoutPosition.MiddleRight
                tfo.Align = PDFTextAlign.MiddleRight
            Case LayoutPosition.TopRight
                tfo.Align = PDFTextAlign.TopRight
            Case LayoutPosition.BottomRight
                tfo.Align = PDFTextAlign.BottomRight
            Case LayoutPosition.TopCenter
                tfo.Align = PDFTextAlign.TopCenter
            Case LayoutPosition.MiddleCenter
                tfo.Align = PDFTextAlign.MiddleCenter
            Case LayoutPosition.BottomCenter
                tfo.Align = PDFTextAlign.BottomCenter
            Case LayoutPosition.MiddleLeft
                tfo.Align = PDFTextAlign.MiddleLeft
            Case LayoutPosition.TopLeft
                tfo.Align = PDFTextAlign.TopLeft
            Case LayoutPosition.BottomLeft
                tfo.Align = PDFTextAlign.BottomLeft
        End Select
        Return tfo
    End Function

    ''' <summary>
    ''' Renders the layouts handled by MakePDF (types 1, 2, 8, 9 and 10 in Refresh). Only pj1 and
    ''' pj2 are passed, each with its exam date, and only when present, so a missing row leaves
    ''' those MakePDF members unset.
    ''' </summary>
    Private Sub Preview1()
        Dim MP As New MakePDF(gr, BS)
        If Not pj1 Is Nothing Then
            MP.Pok1 = pj1
            MP.Date1 = pj1.Kensabi
        End If
        If Not pj2 Is Nothing Then
            MP.Pok2 = pj2
            MP.Date2 = pj2.Kensabi
        End If

        MP.PictureList = PictureList
        MP.PocketList = Lst
        ' Each preview gets a fresh timestamped path in the scratch folder, so the viewer never
        ' reopens an older file.
        MP.Filename = GetFileName()
        MP.KI = KI
        MP.BikoString = BikoString
        MP.PocketMode = True
        MP.PP = pp
        ' Prepare selects index 0 before its first Refresh, so a title is always chosen by the
        ' time this runs.
        MP.Title = CmbTitle.SelectedItem
        ' On failure the viewer keeps its previous file. The error is shown only when MakePDF
        ' reports a non-empty message.
        If MP.MakePDF("") Then
            PdfV.LoadFile(MP.Filename)
        Else
            If MP.LastError <> "" Then
                MessageBox.Show(MP.LastError)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Despite the name, this first unpacks pj's stored strings into its per-tooth arrays and then
    ''' returns the chart image path for layout Type, building the image only when no file exists
    ''' there. Only types 3 to 7 map to an image; any other type, or a failed build, returns an
    ''' empty string, which the callers take as a signal to stop drawing.
    ''' </summary>
    Private Function GetFileName(pj As PocketItem, Type As Integer) As String

        ' Stays empty for any Type outside 3 to 7, and the Select below leaves it that way.
        Dim Imgname As String = ""
        'Kensashi
        If pj.AlSave Is Nothing OrElse pj.AlSave.Length = 0 Then
            pj.AlSave = New String(6) {}
            pj.AlSave(0) = ""
            pj.AlSave(1) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
            pj.AlSave(2) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
            pj.AlSave(3) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
            pj.AlSave(4) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
            pj.AlSave(5) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
            pj.AlSave(6) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
        End If
        ' Default of 50 zeros, one character per tooth, matching the one-character fields below.
        If pj.ImplantSave Is Nothing OrElse pj.ImplantSave.Length = 0 Then pj.ImplantSave = "00000000000000000000000000000000000000000000000000"

        ' Teeth are numbered 1 to 50. One-character fields take the character at ii-1, and
        ' two-character fields take two characters starting at ii*2-2. For example, tooth 3 reads
        ' Kensashi from index 2 and Pocket from indexes 4 and 5. Every saved string must therefore
        ' hold at least 50 or 100 characters, or Substring throws.
        For ii As Integer = 1 To 50
            pj.Kensashi(ii) = pj.KensashiSave.Substring(ii - 1, 1)
            pj.Implant(ii) = pj.ImplantSave.Substring(ii - 1, 1)
            pj.Doyo(ii) = pj.DoyoSave.Substring(ii - 1, 1)
            pj.Taisyuku(ii) = pj.TaisyukuSave.Substring(ii * 2 - 2, 2)
            pj.Fuchaku(ii) = pj.FuchakuSave.Substring(ii * 2 - 2, 2)
            ' Six values per tooth, read from PocketSave(1) to PocketSave(6) and the matching AL,
            ' bleeding, GBI, pus and furcation arrays.
            For KL As Integer = 1 To 6
                pj.Pocket(KL, ii) = pj.PocketSave(KL).Substring(ii * 2 - 2, 2)
                pj.AL(KL, ii) = pj.AlSave(KL).Substring(ii * 2 - 2, 2)
                pj.Syuketsu(KL, ii) = pj.SyuketsuSave(KL).Substring(ii - 1, 1)
                pj.GBI(KL, ii) = pj.GBISave(KL).Substring(ii - 1, 1)
                pj.Haino(KL, ii) = pj.HainoSave(KL).Substring(ii - 1, 1)
                pj.Furcation(KL, ii) = pj.FurcationSave(KL).Substring(ii - 1, 1)
            Next
        Next

        ' Each type caches its image under the patient's CP folder, named by exam date and a
        ' type-specific suffix. Type 3 uses _3, 4 uses _9, 5 uses _11, 6 uses _10 and 7 uses _12.
        ' An existing file is reused as is, so data edited later is not drawn until that file is
        ' deleted, as CmdClear does.
        Select Case Type

            Case 3
                Imgname = Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\POCKET" & pj.Kensabi.ToString("yyyyMMdd") & "_3.jpg")
                If Not NFil.FileExt(Imgname) Then
                    ' Type 3 is the only type built with the mobility-aware builder. The other
                    ' types call PocketKarteImage with a different ModeEnum.
                    If Not Ope.PocketKarteImageWithDoyo(gr, BS, pj, Imgname, Nothing, 0, False, "") Then
                        MessageBox.Show("検査画像の作成に失敗しました")
                        Return ""
                    End If
                End If
            Case 4
                '歯式・歯科用語記入表
                Imgname = Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\POCKET" & pj.Kensabi.ToString("yyyyMMdd") & "_9.jpg")
                If Not NFil.FileExt(Imgname) Then
                    If Not Ope.PocketKarteImage(gr, BS, pj, Imgname, MakePocket.ModeEnum.SC) Then
                        MessageBox.Show("検査画像の作成に失敗しました")
                        Return ""
                    End If
                End If
            Case 5
                Imgname = Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\POCKET" & pj.Kensabi.ToString("yyyyMMdd") & "_11.jpg")
                If Not NFil.FileExt(Imgname) Then
                    If Not Ope.PocketKarteImage(gr, BS, pj, Imgname, MakePocket.ModeEnum.MainX) Then
                        MessageBox.Show("検査画像の作成に失敗しました")
                        Return ""
                    End If
                End If
            Case 6
                Imgname = Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\POCKET" & pj.Kensabi.ToString("yyyyMMdd") & "_10.jpg")
                If Not NFil.FileExt(Imgname) Then
                    If Not Ope.PocketKarteImage(gr, BS, pj, Imgname, MakePocket.ModeEnum.Bunkatsu) Then
                        MessageBox.Show("検査画像の作成に失敗しました")
                        Return ""
                    End If
                End If
            Case 7
                Imgname = Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\POCKET" & pj.Kensabi.ToString("yyyyMMdd") & "_12.jpg")
                If Not NFil.FileExt(Imgname) Then
                    If Not Ope.PocketKarteImage(gr, BS, pj, Imgname, MakePocket.ModeEnum.Pocket) Then
                        MessageBox.Show("検査画像の作成に失敗しました")
                        Return ""
                    End If
                End If
        End Select
        Return Imgname
    End Function

    ''' <summary>
    ''' Only number 1 yields text, the option's exam-type name. Every other number yields an empty
    ''' string, and the row argument is not used.
    ''' </summary>
    Private Function GetKensaString(pj As PocketItem, Type As Integer) As String
        Select Case Type
            Case 1
                Return pp.KensaTypeMeisyo
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Draws the B4 page onto the first page of the option's template PDF. Up to four rows are
    ''' stacked at fixed vertical offsets 40, 230, 420 and 610, each with a header, an optional
    ''' legend, optional summary text and the chart image scaled into a 565 by 175 box.
    ''' </summary>
    Public Sub Preview2()
        Try
            Dim outputFile As String
            'Open PDF document
            Using document = New PDFDocument()
                document.SerialNumber = "YOUR_PDF4NET_SERIAL_NUMBER"
                ' Only page 0 of the template is copied, so a template with more pages prints just
                ' its first page.
                Dim contentFile = PDFFile.FromFile(pp.PDFPath)
                document.Pages.Add(contentFile.ExtractPage(0))
                Dim content = document.Pages(0).Canvas
                Dim stringFormat = New PDFTextFormatOptions()

                ' Each PDF font is built from a GDI font, and the GDI font is disposed right
                ' after.
                Dim font12 As Font = New Font("Meiryo", 12)
                Dim f12 = New TrueTypeFont(font12, True, True)
                font12.Dispose()

                Dim font10 As Font = New Font("Meiryo", 10)
                Dim f10 = New TrueTypeFont(font10, True, True)
                font10.Dispose()

                Dim msg As String
                Dim BlkCol As PDFRgbColor = New PDFRgbColor(Color.Black)
                Dim cbrush As PDFBrush = New PDFBrush(BlkCol)

                stringFormat.Align = PDFTextAlign.TopLeft
                ' by is passed in the x position of the drawing calls and bx in the y position. So
                ' by stays at the left margin of 15 while bx steps down the page from row to row.
                Dim bx As Integer = 15
                Dim by As Integer = 15

                '歯科診療録(整理番号・カルテ№・患者氏名)
                bx = 40

                ' The chart number and patient name line is drawn only when the first row exists.
                ' A page whose first slot is empty has no patient line.
                If Not pj1 Is Nothing Then
                    msg = KI.KaruteNo & " " & KI.KanjyaMei
                    content.DrawText(msg, f12, cbrush, (15), 15)
                    Dim p = pj1
                    msg = GetHeaderString(p, 1)
                    content.DrawText(msg, f12, cbrush, by, bx)

                    'オプションで出血排膿表示するか
                    If pp.PocketKarteColor = 1 And pp.PocketType = 3 Then
                        DrawSHColorInfo(content, by + 380, bx, cbrush, f10)
                    End If

                    Dim imgfile = GetFileName(p, pp.PocketType)

                    ' An empty or missing image ends the whole preview inside Using. Later rows
                    ' are skipped, nothing is saved, and the viewer keeps its previous PDF.
                    If imgfile = "" Then Exit Sub
                    If Not NFil.FileExt(imgfile) Then Exit Sub


                    Dim imageFile1 = New PDFImage(imgfile)
                    ' With summary text on, the image moves down from +15 to +30 to make room. The
                    ' text itself is drawn only for type 3.
                    If pp.PocketKarteSyosaiText = 1 Then
                        If pp.PocketType = 3 Then
                            DrawSyosaiText(content, p, stringFormat, by, bx + 15, 550, cbrush, f10)
                        End If
                        content.DrawImage(imageFile1, by, bx + 30, 565, 175, 0, PDFKeepAspectRatio.True)
                    Else
                        content.DrawImage(imageFile1, by, bx + 15, 565, 175, 0, PDFKeepAspectRatio.True)
                    End If

                End If

                ' Rows are 190 points apart: a header line plus an image box 175 high.
                bx = 230
                If Not pj2 Is Nothing Then
                    Dim p = pj2
                    msg = GetHeaderString(p, 1)
                    content.DrawText(msg, f12, cbrush, by, bx)

                    'オプションで出血排膿表示するか
                    If pp.PocketKarteColor = 1 And pp.PocketType = 3 Then
                        DrawSHColorInfo(content, by + 380, bx, cbrush, f10)
                    End If

                    Dim imgfile = GetFileName(p, pp.PocketType)

                    If imgfile = "" Then Exit Sub
                    If Not NFil.FileExt(imgfile) Then Exit Sub
                    Dim imageFile2 = New PDFImage(imgfile)
                    If pp.PocketKarteSyosaiText = 1 Then
                        If pp.PocketType = 3 Then
                            DrawSyosaiText(content, p, stringFormat, by, bx + 15, 550, cbrush, f10)
                        End If
                        content.DrawImage(imageFile2, by, bx + 30, 565, 175, 0, PDFKeepAspectRatio.True)
                    Else
                        content.DrawImage(imageFile2, by, bx + 15, 565, 175, 0, PDFKeepAspectRatio.True)
                    End If

                End If
                bx = 420
                If Not pj3 Is Nothing Then
                    Dim p = pj3
                    msg = GetHeaderString(p, 1)
                    content.DrawText(msg, f12, cbrush, by, bx)
                    'オプションで出血排膿表示するか
                    If pp.PocketKarteColor = 1 And pp.PocketType = 3 Then
                        DrawSHColorInfo(content, by + 380, bx, cbrush, f10)
                    End If

                    Dim imgfile = GetFileName(p, pp.PocketType)

                    If imgfile = "" Then Exit Sub
                    If Not NFil.FileExt(imgfile) Then Exit Sub
                    Dim imageFile3 = New PDFImage(imgfile)
                    If pp.PocketKarteSyosaiText = 1 Then
                        If pp.PocketType = 3 Then
                            DrawSyosaiText(content, p, stringFormat, by, bx + 15, 550, cbrush, f10)
                        End If
                        content.DrawImage(imageFile3, by, bx + 30, 565, 175, 0, PDFKeepAspectRatio.True)
                    Else
                        content.DrawImage(imageFile3, by, bx + 15, 565, 175, 0, PDFKeepAspectRatio.True)
                    End If

                End If

                bx = 610
                If Not pj4 Is Nothing Then
                    Dim p = pj4
                    msg = GetHeaderString(p, 1)
                    content.DrawText(msg, f12, cbrush, by, bx)

                    'オプションで出血排膿表示するか
                    If pp.PocketKarteColor = 1 And pp.PocketType = 3 Then
                        DrawSHColorInfo(content, by + 380, bx, cbrush, f10)
                    End If

                    Dim imgfile = GetFileName(p, pp.PocketType)

                    If imgfile = "" Then Exit Sub
                    If Not NFil.FileExt(imgfile) Then Exit Sub
                    Dim imageFile4 = New PDFImage(imgfile)
                    If pp.PocketKarteSyosaiText = 1 Then
                        If pp.PocketType = 3 Then
                            DrawSyosaiText(content, p, stringFormat, by, bx + 15, 550, cbrush, f10)
                        End If
                        content.DrawImage(imageFile4, by, bx + 30, 565, 175, 0, PDFKeepAspectRatio.True)
                    Else
                        content.DrawImage(imageFile4, by, bx + 15, 565, 175, 0, PDFKeepAspectRatio.True)
                    End If

                End If
                ' The page is saved under a new timestamped name and then shown in the viewer.
                outputFile = GetFileName()
                'Save PDF
                document.Save(outputFile)
                PdfV.LoadFile(outputFile)
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' A4 version of Preview2 with smaller fonts and a tighter grid. Rows sit at 40, 210, 380 and
    ''' 550 (170 apart), and images fit a 485 by 145 box.
    ''' </summary>
    Public Sub Preview3()     'A4用
        Try
            Dim outputFile As String
            'Open PDF document
            Using document = New PDFDocument()
                document.SerialNumber = "YOUR_PDF4NET_SERIAL_NUMBER"
                Dim contentFile = PDFFile.FromFile(pp.PDFPath)
                document.Pages.Add(contentFile.ExtractPage(0))
                Dim content = document.Pages(0).Canvas
                Dim stringFormat = New PDFTextFormatOptions()

                Dim font10 As Font = New Font("Meiryo", 10)
                Dim f10 = New TrueTypeFont(font10, True, True)
                font10.Dispose()

                Dim font9 As Font = New Font("Meiryo", 9)
                Dim f9 = New TrueTypeFont(font9, True, True)
                font9.Dispose()

                Dim msg As String
                Dim BlkCol As PDFRgbColor = New PDFRgbColor(Color.Black)
                Dim cbrush As PDFBrush = New PDFBrush(BlkCol)

                stringFormat.Align = PDFTextAlign.TopLeft
                Dim bx As Integer = 15
                Dim by As Integer = 15

                '歯科診療録(整理番号・カルテ№・患者氏名)
                bx = 40

                If Not pj1 Is Nothing Then
                    msg = KI.KaruteNo & " " & KI.KanjyaMei
                    content.DrawText(msg, f10, cbrush, (15), 15)
                    Dim p = pj1
                    msg = GetHeaderString(p, 1)
                    content.DrawText(msg, f10, cbrush, by, bx)

                    'オプションで出血排膿表示するか
                    If pp.PocketKarteColor = 1 And pp.PocketType = 3 Then
                        ' The legend sits at 300 from the left edge here, against 380 on B4, to
                        ' match the narrower images.
                        DrawSHColorInfo(content, by + 300, bx, cbrush, f9)
                    End If

                    Dim imgfile = GetFileName(p, pp.PocketType)

                    If imgfile = "" Then Exit Sub
                    If Not NFil.FileExt(imgfile) Then Exit Sub


                    Dim imageFile1 = New PDFImage(imgfile)
                    If pp.PocketKarteSyosaiText = 1 Then
                        If pp.PocketType = 3 Then
                            ' Summary text box is 470 wide, against 550 on B4.
                            DrawSyosaiText(content, p, stringFormat, by, bx + 15, 470, cbrush, f9)
                        End If
                        content.DrawImage(imageFile1, by, bx + 30, 485, 145, 0, PDFKeepAspectRatio.True)
                    Else
                        content.DrawImage(imageFile1, by, bx + 15, 485, 145, 0, PDFKeepAspectRatio.True)
                    End If

                End If

                bx = 210
                If Not pj2 Is Nothing Then
                    Dim p = pj2
                    msg = GetHeaderString(p, 1)
                    content.DrawText(msg, f10, cbrush, by, bx)

                    'オプションで出血排膿表示するか
                    If pp.PocketKarteColor = 1 And pp.PocketType = 3 Then
                        DrawSHColorInfo(content, by + 300, bx, cbrush, f9)
                    End If

                    Dim imgfile = GetFileName(p, pp.PocketType)

                    If imgfile = "" Then Exit Sub
                    If Not NFil.FileExt(imgfile) Then Exit Sub
                    Dim imageFile2 = New PDFImage(imgfile)
                    If pp.PocketKarteSyosaiText = 1 Then
                        If pp.PocketType = 3 Then
                            DrawSyosaiText(content, p, stringFormat, by, bx + 15, 470, cbrush, f9)
                        End If
                        content.DrawImage(imageFile2, by, bx + 30, 485, 145, 0, PDFKeepAspectRatio.True)
                    Else
                        content.DrawImage(imageFile2, by, bx + 15, 485, 145, 0, PDFKeepAspectRatio.True)
                    End If

                End If
                bx = 380
                If Not pj3 Is Nothing Then
                    Dim p = pj3
                    msg = GetHeaderString(p, 1)
                    content.DrawText(msg, f10, cbrush, by, bx)
                    'オプションで出血排膿表示するか
                    If pp.PocketKarteColor = 1 And pp.PocketType = 3 Then
                        DrawSHColorInfo(content, by + 300, bx, cbrush, f9)
                    End If

                    Dim imgfile = GetFileName(p, pp.PocketType)

                    If imgfile = "" Then Exit Sub
                    If Not NFil.FileExt(imgfile) Then Exit Sub
                    Dim imageFile3 = New PDFImage(imgfile)
                    If pp.PocketKarteSyosaiText = 1 Then
                        If pp.PocketType = 3 Then
                            DrawSyosaiText(content, p, stringFormat, by, bx + 15, 470, cbrush, f9)
                        End If
                        content.DrawImage(imageFile3, by, bx + 30, 485, 145, 0, PDFKeepAspectRatio.True)
                    Else
                        content.DrawImage(imageFile3, by, bx + 15, 485, 145, 0, PDFKeepAspectRatio.True)
                    End If

                End If

                bx = 550
                If Not pj4 Is Nothing Then
                    Dim p = pj4
                    msg = GetHeaderString(p, 1)
                    content.DrawText(msg, f10, cbrush, by, bx)

                    'オプションで出血排膿表示するか
                    If pp.PocketKarteColor = 1 And pp.PocketType = 3 Then
                        DrawSHColorInfo(content, by + 300, bx, cbrush, f9)
                    End If

                    Dim imgfile = GetFileName(p, pp.PocketType)

                    If imgfile = "" Then Exit Sub
                    If Not NFil.FileExt(imgfile) Then Exit Sub
                    Dim imageFile4 = New PDFImage(imgfile)
                    If pp.PocketKarteSyosaiText = 1 Then
                        If pp.PocketType = 3 Then
                            DrawSyosaiText(content, p, stringFormat, by, bx + 15, 470, cbrush, f9)
                        End If
                        content.DrawImage(imageFile4, by, bx + 30, 485, 145, 0, PDFKeepAspectRatio.True)
                    Else
                        content.DrawImage(imageFile4, by, bx + 15, 485, 145, 0, PDFKeepAspectRatio.True)
                    End If

                End If
                outputFile = GetFileName()
                'Save PDF
                document.Save(outputFile)
                PdfV.LoadFile(outputFile)
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Draws three 10 by 10 colour squares 50 apart, each labelled 15 to their right, with colours
    ''' read from HTML colour strings in the base settings. Here bx is horizontal. For example, with
    ''' bx = 395 from the B4 call, the squares sit at 395, 445 and 495 and the labels at 410, 460
    ''' and 510.
    ''' </summary>
    Private Sub DrawSHColorInfo(g As PDFCanvas, bx As Integer, by As Integer, cbrush As PDFBrush, f2 As TrueTypeFont)
        Dim col As Color = System.Drawing.ColorTranslator.FromHtml(BS.ColorInfo.PocketSyuketsu)
        Dim SyuketsuCol As PDFRgbColor = New PDFRgbColor(col)
        Dim brush As PDFBrush = New PDFBrush(SyuketsuCol)
        g.DrawRectangle(brush, New RectangleF(bx, by, 10, 10))              '出血
        g.DrawText("出血", f2, cbrush, bx + 15, by)


        col = System.Drawing.ColorTranslator.FromHtml(BS.ColorInfo.PocketHaino)
        Dim HainoCol As PDFRgbColor = New PDFRgbColor(col)
        Dim brush2 As PDFBrush = New PDFBrush(HainoCol)
        g.DrawRectangle(brush2, New RectangleF(bx + 50, by, 10, 10))        '排膿
        g.DrawText("排膿", f2, cbrush, bx + 50 + 15, by)

        col = System.Drawing.ColorTranslator.FromHtml(BS.ColorInfo.PocketSyuketsuHaino)
        Dim SyuketsuHainoCol As PDFRgbColor = New PDFRgbColor(col)
        Dim brush3 As PDFBrush = New PDFBrush(SyuketsuHainoCol)
        g.DrawRectangle(brush3, New RectangleF(bx + 50 + 50, by, 10, 10))   '出血・排膿
        g.DrawText("出血・排膿", f2, cbrush, bx + 50 + 50 + 15, by)
    End Sub
    ''' <summary>
    ''' Writes the row's tooth count and percentages into a box w wide and 30 high at (bx, by). PISA
    ''' is added with one decimal unless PamLicenseMode is set.
    ''' </summary>
    Private Sub DrawSyosaiText(g As PDFCanvas, pj As PocketItem, tfo As PDFTextFormatOptions, bx As Integer, by As Integer, w As Integer, cbrush As PDFBrush, f2 As TrueTypeFont)

        Dim str As String = ""
        If PamLicenseMode Then
            str = "対象歯:" & pj.ToothCount & "本 4-5mm:" & pj.PI4 & "% " & ">=6mm:" & pj.PI6 & "% BOP:" & pj.BOP & "%"
        Else
            str = "対象歯:" & pj.ToothCount & "本 4-5mm:" & pj.PI4 & "% " & ">=6mm:" & pj.PI6 & "% BOP:" & pj.BOP & "%  PISA:" & pj.PISA.ToString("0.0") & "㎟"
        End If
        ' The options object is the caller's shared stringFormat, so Align is switched only for
        ' this box.
        tfo.Align = PDFTextAlign.BottomLeft
        g.DrawTextBox(str, f2, cbrush, bx, by, w, 30, tfo)
        ' Restores TopLeft so that later drawing that uses the same options object is not
        ' bottom-aligned.
        tfo.Align = PDFTextAlign.TopLeft
    End Sub
    ''' <summary>
    ''' Header is "検査日：" plus the date as yyyy/MM/dd, then the GetKensaString text, then " 担当者：" and
    ''' the staff name only when that name is non-empty. Every caller in this class passes 1, so the
    ''' exam-type name is always included.
    ''' </summary>
    Private Function GetHeaderString(PJ As PocketItem, GetKensaStringNo As Integer) As String
        If PJ.TantoEiseishi = "" Then
            Return "検査日：" & PJ.Kensabi.ToString("yyyy/MM/dd") & GetKensaString(PJ, GetKensaStringNo)
        Else
            Return "検査日：" & PJ.Kensabi.ToString("yyyy/MM/dd") & GetKensaString(PJ, GetKensaStringNo) & " 担当者：" & PJ.TantoEiseishi
        End If
    End Function
    ''' <summary>
    ''' Builds a PDF path in a fixed subfolder of the user's Documents folder and creates the folder
    ''' on first use. This folder is scratch space that WinPrint_Closing empties.
    ''' </summary>
    Private Function GetFileName() As String
        Dim T = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        Dim folder = IO.Path.Combine(T, "Tatsujin6\Pocket")
        If Not IO.Directory.Exists(folder) Then IO.Directory.CreateDirectory(folder)
        ' The name is the current time as yyyyMMddHHmmss, so it changes only once per second.
        folder = IO.Path.Combine(folder, Now.ToString("yyyyMMddHHmmss") & ".pdf")
        tempPDFFileName = folder
        Return folder
    End Function

    Private Sub CmdRefresh_Click(sender As Object, e As RoutedEventArgs) Handles CmdRefresh.Click
        Refresh()
    End Sub

    ''' <summary>
    ''' Switches the printer through PrinterSetting, prints the viewer's PDF through the print
    ''' dialog, and in Finally switches back even when printing throws.
    ''' </summary>
    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click
        If pp Is Nothing Then Exit Sub
        Dim PS As New PrinterSetting
        PS.SetTPPrinter()
        Try
            PdfV.PrintWithDialog()
        Finally
            PS.SetDefPrinter()
        End Try
    End Sub
    ''' <summary>
    ''' Same as CmdPrint but without a dialog. Any exception, including one from the printer switch,
    ''' is swallowed.
    ''' </summary>
    Public Sub DirectPrint()
        Try
            If pp Is Nothing Then Exit Sub
            Dim PS As New PrinterSetting
            PS.SetTPPrinter()
            Try
                PdfV.Print()
            Finally
                PS.SetDefPrinter()
            End Try
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds a two-page PDF from the viewer's current file and prints it. Both pages are copies of
    ''' page 0, and the second is stamped with an image from the application folder.
    ''' </summary>
    Private Sub CmdPrint2_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint2.Click
        If String.IsNullOrEmpty(PdfV.FileName) = False AndAlso NFil.FileExt(PdfV.FileName) = True Then
            Dim srcfn = PdfV.FileName
            Dim destfn As String = GetFileName()

            Dim document As PDFDocument
            Dim contentFile As PDFFile


            'Open PDF document
            document = New PDFDocument()
            document.SerialNumber = "YOUR_PDF4NET_SERIAL_NUMBER"

            contentFile = PDFFile.FromFile(srcfn)
            document.Pages.Add(contentFile.ExtractPage(0))
            ' ExtractPage(0) is called twice so the two pages are separate objects, and only the
            ' second page's canvas is drawn on.
            document.Pages.Add(contentFile.ExtractPage(0))
            Dim content = document.Pages(1).Canvas
            ' Draws Image\2.png into a 40 by 40 box at (20, 20), keeping its aspect ratio.
            Dim imageFile = New PDFImage(Path.Combine(gr.GetApplicationFolder, "Image\2.png"))
            content.DrawImage(imageFile, 20, 20, 40, 40, 0, PDFKeepAspectRatio.True)
            document.Save(destfn)
            ' The viewer now shows the two-page file, so a later save or print uses it rather than
            ' the single-page preview.
            PdfV.LoadFile(destfn)

            Dim PS As New PrinterSetting
            PS.SetTPPrinter()
            Try
                PdfV.PrintWithDialog()
            Finally
                PS.SetDefPrinter()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Chooses exam rows for the current option and renders them. Types 1, 2, 8, 9 and 10 go to
    ''' Preview1, and every other type goes to Preview2 or Preview3 by paper size.
    ''' </summary>
    Private Sub Refresh()
        If pp Is Nothing Then Exit Sub
        ' With the interview flag set and no interview data on the patient, the window closes
        ' instead of previewing.
        If pp.MonshinFlg And KI.Monshin Is Nothing Then
            MessageBox.Show("患者マスタより問診入力を行ってください")
            Close()
            Exit Sub
        End If
        ' Type 1 uses the exam the window was opened for. Types 8 to 10 assign no rows here and
        ' reuse whatever pj1 and pj2 already hold.
        If pp.PocketType = 1 Then
            pj1 = Original
        ElseIf pp.PocketType = 2 Then
            Dim w1 As New WinPrintDateSelect2
            w1.Owner = Me
            w1.KL = DateList
            w1.DefDate = Original.Kensabi
            w1.SetDef1()
            If w1.ShowDialog <> True Then Exit Sub
            ' Both dates are required for type 2. Cancelling, or leaving either date empty, keeps
            ' the current rows and the current preview.
            If w1.SelectedDate(0) = Nothing Or w1.SelectedDate(1) = Nothing Then Exit Sub
            pj1 = Nothing
            pj2 = Nothing

            ' A date with no matching exam in Lst leaves that row Nothing.
            pj1 = (From c In Lst Where c.Kensabi = w1.SelectedDate(0)).FirstOrDefault
            pj2 = (From c In Lst Where c.Kensabi = w1.SelectedDate(1)).FirstOrDefault
        ElseIf pp.PocketType = 3 Or pp.PocketType = 4 Or pp.PocketType = 5 Or pp.PocketType = 6 Or pp.PocketType = 7 Then
            Dim w1 As New WinPrintDateSelect4
            w1.Owner = Me
            w1.KL = DateList
            w1.DefDate = Original.Kensabi
            w1.SetDef1()
            If w1.ShowDialog <> True Then Exit Sub
            pj1 = Nothing
            pj2 = Nothing
            pj3 = Nothing
            pj4 = Nothing
            If w1.SelectedDate(0) <> Nothing Then
                pj1 = (From c In Lst Where c.Kensabi = w1.SelectedDate(0)).FirstOrDefault
            End If
            If w1.SelectedDate(1) <> Nothing Then
                pj2 = (From c In Lst Where c.Kensabi = w1.SelectedDate(1)).FirstOrDefault
            End If
            If w1.SelectedDate(2) <> Nothing Then
                pj3 = (From c In Lst Where c.Kensabi = w1.SelectedDate(2)).FirstOrDefault
            End If
            If w1.SelectedDate(3) <> Nothing Then
                pj4 = (From c In Lst Where c.Kensabi = w1.SelectedDate(3)).FirstOrDefault
            End If
        End If

        ' Button visibility follows the renderer: the remarks button only for Preview1, and the
        ' date button only for the grid pages.
        If pp.PocketType = 1 Or pp.PocketType = 2 Or pp.PocketType = 8 Or pp.PocketType = 9 Or pp.PocketType = 10 Then
            L1.Visibility = Windows.Visibility.Collapsed
            CmdDateSelect.Visibility = Windows.Visibility.Collapsed
            CmdBiko.Visibility = Windows.Visibility.Visible
            Preview1()
        Else
            L1.Visibility = Windows.Visibility.Visible
            CmdDateSelect.Visibility = Windows.Visibility.Visible
            CmdBiko.Visibility = Windows.Visibility.Collapsed
            ' Any paper size other than B4 is rendered as A4.
            If pp.KartePageSize = PrintPaperSize.B4 Then
                Preview2()
            Else
                Preview3()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Deletes every file in the scratch folder, one at a time, so a locked file does not stop the
    ''' rest. It then closes the viewer. All errors are ignored so that closing never fails.
    ''' </summary>
    Private Sub WinPrint_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            Dim T = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Dim folder = IO.Path.Combine(T, "Tatsujin6\Pocket")
            Dim d As New DirectoryInfo(folder)
            If d.Exists Then
                Dim fs = d.GetFiles
                For Each fi As FileInfo In fs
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
    ''' Fills the title list from Master\PocketTitle.xml. When that file yields nothing, a single
    ''' default title is used. It then renders the first preview.
    ''' </summary>
    Sub Prepare()
        Dim BM = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\PocketTitle.xml"), GetType(List(Of BikoMasterItem)))
        If Not BM Is Nothing Then
            For Each Item As BikoMasterItem In BM
                CmbTitle.Items.Add(Item.Meisyo)
            Next
        Else
            CmbTitle.Items.Add("ポケットチャート")
        End If
        ' Selecting index 0 before Refresh gives Preview1 a title to read from CmbTitle.
        CmbTitle.SelectedIndex = 0


        Refresh()
    End Sub

    ''' <summary>
    ''' Takes the first chart option and applies the license-mode layout. Any exception from
    ''' preparation shows a message and closes the window.
    ''' </summary>
    Private Sub WinPrint_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' With an empty option list, pp stays Nothing, and Refresh then does nothing.
        If PL.Items.Count > 0 Then pp = PL.FirstItem
        If PamLicenseMode Then
            PL.PerioStudioMode = True
            CmdPicSelect.Visibility = Visibility.Collapsed
            L2.Visibility = Windows.Visibility.Collapsed
            LinSave.Visibility = Visibility.Collapsed
            CmdSave.Visibility = Visibility.Collapsed
        End If
        Try
            Prepare()

        Catch ex As Exception
            MessageBox.Show("エラーが発生し、印刷プレビューを作成できませんでした")
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reselects the four grid rows without a default date. A cleared date empties its slot. The
    ''' page is re-rendered by paper size and never through Preview1, which fits this button being
    ''' shown only for grid layouts.
    ''' </summary>
    Private Sub CmdDateSelect_Click(sender As Object, e As RoutedEventArgs) Handles CmdDateSelect.Click
        Dim w1 As New WinPrintDateSelect4
        w1.KL = DateList
        w1.Owner = Me
        If w1.ShowDialog Then
            If w1.SelectedDate(0) <> Nothing Then
                pj1 = (From c In Lst Where c.Kensabi = w1.SelectedDate(0)).FirstOrDefault
            Else
                pj1 = Nothing
            End If
            If w1.SelectedDate(1) <> Nothing Then
                pj2 = (From c In Lst Where c.Kensabi = w1.SelectedDate(1)).FirstOrDefault
            Else
                pj2 = Nothing
            End If
            If w1.SelectedDate(2) <> Nothing Then
                pj3 = (From c In Lst Where c.Kensabi = w1.SelectedDate(2)).FirstOrDefault
            Else
                pj3 = Nothing
            End If
            If w1.SelectedDate(3) <> Nothing Then
                pj4 = (From c In Lst Where c.Kensabi = w1.SelectedDate(3)).FirstOrDefault()
            Else
                pj4 = Nothing
            End If

            If pp.KartePageSize = PrintPaperSize.B4 Then
                Preview2()
            Else
                Preview3()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the chosen remarks text and rebuilds the MakePDF preview, which includes it through
    ''' BikoString.
    ''' </summary>
    Private Sub CmdBiko_Click(sender As Object, e As RoutedEventArgs) Handles CmdBiko.Click
        Dim w1 As New WinBikoSelect()
        w1.BM = BikoM
        w1.Owner = Me
        If w1.ShowDialog Then
            BikoString = w1.BikoString
            Preview1()
        End If
    End Sub

    Private Sub CmdClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdClear.Click
        ' The cached images of every exam on the page go, so the next preview draws them again.
        For Each pj In {pj1, pj2, pj3, pj4}
            If pj IsNot Nothing Then PocketImageDelete.Delete(gr, KI.KaruteNo, pj.Kensabi, False)
        Next
        Refresh()
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Archives the viewer's current PDF into the patient's PDF folder, along with a JPEG render
    ''' and an XML description that share its base name. It then registers the XML with the main
    ''' window. The window is disabled for the duration and re-enabled on every exit path.
    ''' </summary>
    Private Sub CmdSave_Click(sender As Object, e As RoutedEventArgs) Handles CmdSave.Click
        Me.IsEnabled = False

        If PdfV.FileName <> "" Then
            Dim FileName = System.IO.Path.GetFileName(PdfV.FileName)
            ' The XML and JPEG names reuse the PDF's base name, which ties all three files
            ' together.
            Dim DestFileName = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & FileName)
            Dim XMLFileName = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & IO.Path.GetFileNameWithoutExtension(FileName) & ".xml")
            Dim JPGFileName = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & IO.Path.GetFileNameWithoutExtension(FileName) & ".jpg")

            If Not NFil.FileExt(System.IO.Path.GetDirectoryName(DestFileName)) Then
                Try
                    System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(DestFileName))
                Catch ex As Exception
                    MessageBox.Show("フォルダを作成できませんでした")
                    Me.IsEnabled = True
                    Exit Sub
                End Try
            End If
            ' Describes the saved PDF for the main window's image list. ID and SourceFile are the
            ' bare file name, not a full path.
            Dim IM As New ImageInfomation
            IM.ExeID = ExeIDEnum.Pocket
            IM.ID = FileName
            ' The record is dated by the first exam on the page (a row may be left empty).
            IM.ImageDate = If(pj1, If(pj2, If(pj3, pj4))).Kensabi.ToString("yyyy/MM/dd")
            IM.PDFType = PDFTypeEnum.Pocket
            IM.ImageType = ImageTypeEnum.PDF
            IM.SourceFile = FileName
            IM.KNo = KI.KaruteNo
            ' A failed copy stops the save; a failed render is swallowed here, and the XML record
            ' below is still written and listed in the main window.
            Try
                IO.File.Copy(PdfV.FileName, DestFileName, True)
            Catch ex As Exception
                MessageBox.Show("ファイルをコピーできませんでした")
                Me.IsEnabled = True
                Exit Sub
            End Try
            Try


                ' Renders page 0 of the copied PDF to the JPEG path, with 500 as the final Save
                ' argument.
                Dim renderer As RasterRenderer = New RasterRenderer("YOUR_BYTESCOUT_REGISTRATION_NAME", "YOUR_BYTESCOUT_REGISTRATION_KEY")
                renderer.LoadDocumentFromFile(DestFileName)
                renderer.Save(JPGFileName, RasterImageFormat.JPEG, 0, -1, 500)

            Catch ex As Exception

            End Try
            ' The fourth argument of SaveXmlClass is False.
            GlobalRegistry.NXmlClass.SaveXmlClass(XMLFileName, IM, GetType(ImageInfomation), False, gr)

            Try
                ' Extra copies go out only when the registry value AG_MYPAGE is 1 and
                ' IInfo.LightFlg is False. The XML copy passes True and the PDF copy passes False
                ' as the third argument. The JPEG is rendered straight into that folder with 750
                ' in place of 500.
                If gr.regkey.GetValue("AG_MYPAGE", 0) = 1 Then
                    If IInfo.LightFlg = False Then
                        Dim AgFolder = Functions.GetAGDataFolder(gr, KI.KaruteNo)
                        If AgFolder <> "" Then
                            NFil.FileCopy(XMLFileName, NFil.GetFullPath(AgFolder, IO.Path.GetFileName(XMLFileName)), True)
                            NFil.FileCopy(DestFileName, NFil.GetFullPath(AgFolder, IO.Path.GetFileName(DestFileName)), False)
                            Try
                                Dim renderer As RasterRenderer = New RasterRenderer("YOUR_BYTESCOUT_REGISTRATION_NAME", "YOUR_BYTESCOUT_REGISTRATION_KEY")
                                renderer.LoadDocumentFromFile(DestFileName)
                                renderer.Save(NFil.GetFullPath(AgFolder, IO.Path.GetFileName(JPGFileName)), RasterImageFormat.JPEG, 0, -1, 750)
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try

            ' Adds the new record to the main window's list and sets its flag. After that, a save
            ' confirmation is shown.
            MWindow.sXInfo.Add(XMLFileName)
            MWindow.TpNewFlg = True

            UI.ShowSave(Me.FindResource("BG"), Me.FindResource("BD"), Me, 500)
        End If
        Me.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Saves the shell's extra-large thumbnail of a PDF as a JPEG. Any failure is ignored, and the
    ''' image is simply left uncreated.
    ''' </summary>
    Private Sub ThumbnailWorker(parm As ThreadParm)
        Try
            Dim sf = ShellFile.FromFilePath(parm.pdffile)
            Dim iconix = sf.Thumbnail.ExtraLargeBitmap
            iconix.Save(parm.imgfile, ImageFormat.Jpeg)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Carries the source PDF and target image paths into ThumbnailWorker as a single argument.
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
    ''' Switching the chart option re-runs the whole selection and preview for the new option.
    ''' </summary>
    Private Sub PL_ItemChanged(sender As Object, e As RoutedEventArgs) Handles PL.ItemChanged
        pp = PL.SelectedItem
        Refresh()
    End Sub

    ''' <summary>
    ''' Replaces the picture list with the user's new choice and rebuilds the preview with it.
    ''' </summary>
    Private Sub CmdPicSelect_Click(sender As Object, e As RoutedEventArgs) Handles CmdPicSelect.Click
        PictureList = MWindow.UI.GetPicture(KI.KaruteNo, "")
        Refresh()
    End Sub
End Class
