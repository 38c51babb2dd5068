Imports System.Drawing
Imports System.IO
Imports O2S.Components

''' <summary>
''' What MainWindow does with files, without WPF. A template is a set of files of one base name in
''' Master\Letter, Master\Pamphlet1 or Master\Pamphlet2: .xml (a PamphletPrint), .jpg (its
''' thumbnail), .pdf (its page) and optionally .docx (its source). Here the templates are listed,
''' copied, renamed and deleted, a template's page is filled into a PDF with the values that the
''' window's boxes hold, and that PDF is saved to the patient's PDF folder with a JPEG and a record.
''' </summary>
Public Class PamphletFile
    Private ReadOnly gr As GlobalRegistry
    Private ReadOnly BS As BaseSettingInfo
    Public Property KI As KanjyaItem
    Public Property IinLogo As O2S.Components.PDF4NET.Graphics.Shapes.PDFImage
    ' The window's boxes: "no patient name", honorific, date, title, headings and texts 1 and 2.
    Public Property NoKanjya As Boolean
    Public Property Keisyo As String = ""
    Public Property DateText As String = ""
    Public Property Title As String
    Public Property T1Title As String = ""
    Public Property T1Text As String = ""
    Public Property T2Title As String = ""
    Public Property T2Text As String = ""

    Public Sub New(gr As GlobalRegistry, BS As BaseSettingInfo)
        Me.gr = gr
        Me.BS = BS
    End Sub

    ''' <summary>
    ''' The templates in folder SD in ascending SortNo order. An .xml without its .jpg is skipped,
    ''' and a missing folder gives none.
    ''' </summary>
    Public Shared Function Templates(SD As String) As List(Of PamphletPrint)
        Dim L As New List(Of PamphletPrint)
        If NFol.FolderExt(SD) = False Then Return L
        Dim DI As New DirectoryInfo(SD)
        Dim F As FileInfo
        Dim PP As PamphletPrint
        For Each F In DI.GetFiles("*.xml")
            Dim jf As String = NFil.GetFullPath(F.Directory.FullName, System.IO.Path.GetFileNameWithoutExtension(F.Name) & ".jpg")
            If NFil.FileExt(jf) = False Then Continue For
            PP = CType(GlobalRegistry.NXmlClass.LoadXmlClass(F.FullName, GetType(PamphletPrint)), PamphletPrint)
            If PP IsNot Nothing Then
                ' The PDF path comes from the .xml file name, not from the XML content, so
                ' renaming files on disk keeps a template working.
                PP.PDFPath = NFil.GetFullPath(F.Directory.FullName, System.IO.Path.GetFileNameWithoutExtension(F.Name) & ".pdf")
                PP.FileName = F.FullName
                L.Add(PP)
            End If
        Next
        Return (From o In L Order By o.SortNo).ToList
    End Function

    ''' <summary>
    ''' Copies the template's four files under the first free name &lt;name&gt;-1 to -100.
    ''' </summary>
    Public Shared Sub CopyTemplate(PP As PamphletPrint)
        Dim fno As String = NFil.GetFullPath(System.IO.Path.GetDirectoryName(PP.PDFPath), System.IO.Path.GetFileNameWithoutExtension(PP.PDFPath))
        Dim fnn As String
        Dim NNo As Integer
        ' Takes the first suffix from 1 to 100 whose .xml does not exist; for example, with
        ' a-1.xml present, a.xml is copied as a-2. If all 100 exist, NNo stays 0 and the copy
        ' is named a-0.
        For i As Integer = 1 To 100
            fnn = NFil.GetFullPath(System.IO.Path.GetDirectoryName(PP.PDFPath), System.IO.Path.GetFileNameWithoutExtension(PP.PDFPath) & "-" & i & ".xml")
            If NFil.FileExt(fnn) = False Then
                NNo = i
                Exit For
            End If
        Next
        fnn = NFil.GetFullPath(System.IO.Path.GetDirectoryName(PP.PDFPath), System.IO.Path.GetFileNameWithoutExtension(PP.PDFPath) & "-" & NNo)
        ' Copies are made without overwriting. The copied .xml keeps its Meisyo and SortNo, so
        ' the copy appears with the same name next to the original.
        NFil.FileCopy(fno & ".xml", fnn & ".xml", False)
        NFil.FileCopy(fno & ".pdf", fnn & ".pdf", False)
        NFil.FileCopy(fno & ".docx", fnn & ".docx", False)
        NFil.FileCopy(fno & ".jpg", fnn & ".jpg", False)
    End Sub

    Public Shared Sub DeleteTemplate(PP As PamphletPrint)
        Dim fno As String = NFil.GetFullPath(System.IO.Path.GetDirectoryName(PP.PDFPath), System.IO.Path.GetFileNameWithoutExtension(PP.PDFPath))
        NFil.FileDelete(fno & ".xml")
        NFil.FileDelete(fno & ".pdf")
        NFil.FileDelete(fno & ".docx")
        NFil.FileDelete(fno & ".jpg")
    End Sub

    ''' <summary>
    ''' The new name is written back to the template's .xml, so it persists across list rebuilds.
    ''' </summary>
    Public Shared Sub RenameTemplate(PP As PamphletPrint, NNM As String)
        PP.Meisyo = NNM
        Dim fn As String = NFil.GetFullPath(System.IO.Path.GetDirectoryName(PP.FileName), System.IO.Path.GetFileNameWithoutExtension(PP.FileName))
        GlobalRegistry.NXmlClass.SaveXmlClass(fn & ".xml", PP, GetType(PamphletPrint), False, Nothing)
    End Sub

    ''' <summary>
    ''' Fills the first page of PP's PDF and saves it in Folder, named after the current time to
    ''' the second; returns the file name.
    ''' </summary>
    Public Function MakePDF(PP As PamphletPrint, Folder As String) As String
        Dim Doc As PDF4NET.PDFDocument
        Dim PDF As O2S.Components.PDF4NET.PDFFile.PDFFile
        Dim pagr As Single
        Dim FileName As String
        Doc = New PDF4NET.PDFDocument
        Doc.SerialNumber = "YOUR-PDF4NET-SERIAL-NUMBER"

        PDF = PDF4NET.PDFFile.PDFFile.FromFile(PP.PDFPath)
        ' Only the first page of the template PDF is used; later pages are ignored.
        Doc.Pages.Add(PDF.ExtractPage(0))

        Dim P As O2S.Components.PDF4NET.PDFPage = Doc.Pages(0)
        pagr = 28.348572F
        Dim c As O2S.Components.PDF4NET.Graphics.PDFCanvas = P.Canvas

        Dim opt As New O2S.Components.PDF4NET.Graphics.Shapes.PDFTextFormatOptions()
        opt.BreakLongWords = True

        Dim II As IINInfo = gr.GetIinInfo
        If PP.Others IsNot Nothing Then
            Dim PosS As BikoPositionItem
            For Each PosS In PP.Others
                ' A field containing #PIC# draws the clinic logo instead of text, scaled into
                ' the field box. Nothing is drawn when Master\IIN.png was absent at startup.
                If InStr(PosS.StringFormat, "#PIC#") > 0 Then
                    'ロゴ
                    If IinLogo IsNot Nothing Then
                        c.DrawImage(IinLogo, PosS.Print.X, PosS.Print.Y, PosS.Print.W, PosS.Print.H, 0, O2S.Components.PDF4NET.Graphics.Shapes.PDFKeepAspectRatio.OutsideClip)
                    End If
                Else
                    ' Errors are caught per field, so one bad font, colour or position skips
                    ' only that field and the rest of the page is still drawn.
                    Try
                        Dim s As String = FillText(PosS.StringFormat, II)

                        Dim F As Font = New Font(PosS.FontFamily, PosS.FontSize)
                        Dim tf As PDF4NET.Graphics.Fonts.TrueTypeFont = New O2S.Components.PDF4NET.Graphics.Fonts.TrueTypeFont(F, True, True)
                        ' opt is shared by all fields, so SetAlign must run for every field to
                        ' overwrite the alignment left by the previous one.
                        opt = PrintFunctions.SetAlign(PosS.Position, opt)
                        opt.KeepWhiteSpaces = True
                        Dim B As O2S.Components.PDF4NET.Graphics.PDFBrush
                        ' Colour is an HTML-style string read by ColorTranslator.FromHtml; a
                        ' missing colour means black.
                        If String.IsNullOrEmpty(PosS.Color) Then
                            B = New O2S.Components.PDF4NET.Graphics.PDFBrush(New O2S.Components.PDF4NET.Graphics.PDFRgbColor(0, 0, 0))
                        Else
                            Dim c1 = System.Drawing.ColorTranslator.FromHtml(PosS.Color)
                            Dim c2 As New O2S.Components.PDF4NET.Graphics.PDFRgbColor(c1)
                            B = New O2S.Components.PDF4NET.Graphics.PDFBrush(c2)
                        End If
                        ' Fields left empty after substitution are not drawn at all.
                        If s = Nothing Then Continue For

                        If s = "" Then Continue For

                        c.DrawTextBox(s, tf, B, PosS.Print.X, PosS.Print.Y, PosS.Print.W, PosS.Print.H, opt)
                        F.Dispose()
                    Catch ex As Exception

                    End Try
                End If
            Next

        End If
        If System.IO.Directory.Exists(Folder) = False Then
            System.IO.Directory.CreateDirectory(Folder)
        End If
        ' The preview file name is the current time to the second, so each preview normally
        ' gets a new file. CmdSave reuses this name in the patient folder.
        FileName = System.IO.Path.Combine(Folder, Now.ToString("yyyyMMddHHmmss") & ".pdf")
        Doc.Save(FileName)
        Doc.Dispose()
        Return FileName
    End Function

    ''' <summary>A field's text with its placeholders filled; "" for a field not to be drawn.</summary>
    Public Function FillText(s As String, II As IINInfo) As String
        If KI IsNot Nothing Then
            ' The patient number and name are printed only when "no patient
            ' name" is unchecked and the base setting PamphletName is off;
            ' otherwise the whole field is blanked, not just the placeholder.
            ' The honorific from CmbKeisyo is appended to the name.
            If s.IndexOf("#KNO#") > -1 Or s.IndexOf("KMEI") > -1 Then
                If NoKanjya = False And
                    BS.PamphletName = False Then
                    If KI Is Nothing Then
                        ReplaceText(s, "#KNO#", "")
                        ReplaceText(s, "#KMEI#", "")
                    Else
                        ReplaceText(s, "#KNO#", KI.KaruteNo)
                        ReplaceText(s, "#KMEI#", KI.KanjyaMei & Keisyo)
                    End If
                Else
                    s = ""
                End If
            End If
        Else
            ReplaceText(s, "#KNO#", "")
            ReplaceText(s, "#KMEI#", "")
        End If
        ReplaceText(s, "#IMEI#", II.Name)
        ReplaceText(s, "#IJ1#", II.J1)
        ReplaceText(s, "#IJ2#", II.J2)
        ReplaceText(s, "#ITEL#", II.TEL)
        ReplaceText(s, "#IMAIL#", II.Mail)
        ReplaceText(s, "#IURL#", II.URL)
        ReplaceText(s, "#IOTHER1#", II.Other1)
        ReplaceText(s, "#IOTHER2#", II.Other2)

        ' When the base setting PamphletSakuseibi is on, any field containing
        ' #TODAY# or #DATE# is dropped entirely rather than left with the
        ' placeholder.
        If s.IndexOf("#TODAY#") > -1 Then
            If BS.PamphletSakuseibi = False Then
                ReplaceText(s, "#TODAY#", Today.ToString("yyyy/MM/dd"))
            Else
                s = ""
            End If
        End If
        If s.IndexOf("#DATE#") > -1 Then
            If BS.PamphletSakuseibi = False Then
                ' An empty date box drops the #DATE# field, so the date clear
                ' button removes the date line from the page.
                If DateText = "" Then
                    s = ""
                Else
                    ReplaceText(s, "#DATE#", DateText)
                End If
            Else
                s = ""
            End If
        End If

        ReplaceText(s, "#TITLE#", Title)
        ReplaceText(s, "#TITLE1#", T1Title)
        ReplaceText(s, "#TEXT1#", T1Text)
        ReplaceText(s, "#TITLE2#", T2Title)
        ReplaceText(s, "#TEXT2#", T2Text)
        Return s
    End Function

    ''' <summary>
    ''' Replaces every occurrence of dis in s. A null or empty s is left as it is.
    ''' </summary>
    Private Sub ReplaceText(ByRef s As String, ByVal dis As String, ByVal tar As String)
        If String.IsNullOrEmpty(s) = True Then Exit Sub
        If s.IndexOf(dis) > -1 Then
            s = Replace(s, dis, tar)
        End If
    End Sub

    ''' <summary>
    ''' Copies the preview PDF into the patient's PDF folder with a JPG thumbnail and an
    ''' ImageInfomation .xml beside it; returns the .xml's path, "" when the folder can't be made.
    ''' </summary>
    Public Function Save(PdfFile As String) As String
        Dim fn As String = System.IO.Path.GetFileName(PdfFile)
        Dim fno As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & fn)
        Dim x1 As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & System.IO.Path.GetFileNameWithoutExtension(fn) & ".xml")
        Dim i1 As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & System.IO.Path.GetFileNameWithoutExtension(fn) & ".jpg")
        If NFil.FileExt(System.IO.Path.GetDirectoryName(fno)) = False Then
            Try
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(fno))
            Catch ex As Exception
                Return ""
            End Try
        End If
        Dim II As New ImageInfomation
        II.ExeID = ExeIDEnum.Letter
        II.ID = fn
        ' The record date is today's date with the time removed, not the date in the date box.
        II.ImageDate = CDate(Today.ToString("yyyy/MM/dd"))
        II.ImageType = ImageTypeEnum.PDF
        II.SourceFile = fn
        II.KNo = KI.KaruteNo
        Try
            ' A failed copy or thumbnail render is ignored, and the .xml record is still written
            ' afterwards.
            System.IO.File.Copy(PdfFile, fno, True)
            Dim pr As New Bytescout.PDFRenderer.RasterRenderer("demo@company.example", "YOUR-BYTESCOUT-REGISTRATION-KEY")
            pr.LoadDocumentFromFile(fno)
            pr.Save(i1, Bytescout.PDFRenderer.RasterImageFormat.JPG, 0, -1, 500)
        Catch ex As Exception
        End Try
        GlobalRegistry.NXmlClass.SaveXmlClass(x1, II, GetType(ImageInfomation), False, gr)
        Try
            ' The files are also copied to the data folder from GetAGDataFolder only when the
            ' registry value AG_MYPAGE is 1 and the clinic is not a light edition. Failures there
            ' never stop the save.
            If gr.regkey.GetValue("AG_MYPAGE", 0) = 1 Then
                Dim II1 As IINInfo = gr.GetIinInfo
                If II1.LightFlg = False Then
                    Dim fnd As String = Functions.GetAGDataFolder(gr, KI.KaruteNo)

                    If fnd <> "" Then
                        ' In that folder the .xml is overwritten but an existing PDF is kept.
                        NFil.FileCopy(x1, NFil.GetFullPath(fnd, System.IO.Path.GetFileName(x1)), True)
                        NFil.FileCopy(fno, NFil.GetFullPath(fnd, System.IO.Path.GetFileName(fno)), False)
                        Try
                            Dim pr As New Bytescout.PDFRenderer.RasterRenderer("demo@company.example", "YOUR-BYTESCOUT-REGISTRATION-KEY")
                            pr.LoadDocumentFromFile(fno)
                            pr.Save(NFil.GetFullPath(fnd, System.IO.Path.GetFileName(i1)), Bytescout.PDFRenderer.RasterImageFormat.JPG, 0, -1, 750)
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        Return x1
    End Function

    ''' <summary>
    ''' DE.exe's arguments after a save: reload (/r) patient (/k), each saved record's .xml path
    ''' as its own /x argument, in save order.
    ''' </summary>
    Public Shared Function DEArguments(KaruteNo As String, sXInfo As List(Of String)) As String
        Dim CmdL As String = "/r /k " & KaruteNo
        Dim fN As String
        For Each fN In sXInfo
            CmdL &= " /x """ & fN & """"
        Next
        Return CmdL
    End Function
End Class
