' Builds a one-page medication information sheet as a PDF and shows it in the window's viewer. The
' constructor reads command-line switches and loads the patient, the master XML files and a print
' layout, which is an XML description paired with a template PDF of the same base name. It may
' also fill the medicine rows from an import file. Preview copies the template's first page, draws
' the layout's lines, rectangles and text cells with #...# placeholders filled from patient,
' clinic, date and row values, and saves a timestamped file that the viewer loads. Save copies
' that file, a JPEG render and an XML record into the patient's folder; closing deletes the
' previews, stores the layout paths in the registry and, in plus mode, may start DE.exe with the
' saved records.
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Forms
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports O2S.Components.PDF4NET.Graphics.Patterns
Imports O2S.Components.PDF4NET.Graphics.Shapes
Imports O2S.Components.PDF4NET.Layout
Imports System.Windows
Imports System.Windows.Controls

Imports System.IO
Imports Microsoft.WindowsAPICodePack.Shell

Class MainWindow
    ''' <summary>
    ''' Pairs a source PDF path with the JPEG path that ThumbnailWorker saves the shell thumbnail
    ''' to.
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
    ''' <summary>
    ''' Patient chosen with the -c switch. It stays Nothing without that switch, and Contents and
    ''' CmdSave_Click branch on that.
    ''' </summary>
    Private KI As KanjyaItem
    ''' <summary>
    ''' BS and UI are field initializers that read gr, so they run in declaration order before the
    ''' constructor body; BS is checked for Nothing only later, in the constructor.
    ''' </summary>
    Public Property gr As New GlobalRegistry(False, True, False, False)
    Private BS As BaseSettingInfo = gr.BS
    Private UI As New UIHelper(gr, BS)
    Private WinOpe As WindowOperation
    ''' <summary>
    ''' Remarks master list. It is Nothing when MedicineBiko.xml is absent, and it is handed to the
    ''' remarks dialog as is.
    ''' </summary>
    Private BikoM As List(Of BikoMasterItem)
    Private SetM As List(Of MedicineSet)
    Public Property m As MedicineMaster
    Private KNo As String = ""
    ''' <summary>
    ''' Set by -p. Only in this mode does closing consider starting DE.exe.
    ''' </summary>
    Private PlusMode As Boolean = False
    Private OldB As Button
    ''' <summary>
    ''' Active layout. Preview returns without drawing while it is Nothing, and Print does nothing.
    ''' </summary>
    Private PP As MedicinePrint
    ''' <summary>
    ''' Drawn into cells whose format contains #PIC#. When IIN.png is absent it is Nothing and those
    ''' cells stay blank.
    ''' </summary>
    Private IinLogo As PDFImage
    Private iinfo As IINInfo
    ''' <summary>
    ''' When true, the constructor fills rows from DirectFile, or from the default ini path, and
    ''' previews at once.
    ''' </summary>
    Private DirectMode As Boolean = False
    Private DirectFile As String = ""
    ''' <summary>
    ''' Record XML paths saved in this session. Closing passes each one to DE.exe as a quoted /x
    ''' argument.
    ''' </summary>
    Public sXInfo As New List(Of String)
    ''' <summary>
    ''' Set after a successful save so that closing starts DE.exe with the saved records.
    ''' </summary>
    Public TpNewFlg As Boolean = False
    Private TpAllNewFlg As Boolean = False
    Public Sub New()

        InitializeComponent()

        ' Window position is stored under "Medicine". It is restored on Loaded and saved on
        ' Closing.
        WinOpe = New WindowOperation(Me, "Medicine")
        InitializeComponent()
        ' The list is given this window and six empty rows. Set_Click and the import fill these
        ' rows, and Preview reads them by index.
        Lst.MWindow = Me

        For n As Integer = 0 To 5
            Lst.Add()
        Next

        ' Missing base settings or a missing license end the process before any master file is
        ' read.
        If BS Is Nothing Then
            MessageBox.Show("初期設定を読めませんでした。" & vbCrLf & _
                            "初期設定が終わっていないかデータフォルダにアクセスできません")
            Environment.Exit(0)
        End If
        If Not gr.CheckLicense(Nothing) Then
            MessageBox.Show("ライセンス登録を行ってください")
            Environment.Exit(0)
        End If

        ' Switches match case-insensitively with either - or /. A value switch takes the next
        ' argument only when one exists; for example "-c 123 -p" sets KNo to 123 and turns on
        ' PlusMode. The value argument is then visited again but matches no case.
        Dim ary As String() = Environment.GetCommandLineArgs()
        Dim Rsvd As Date
        If ary.Length > 1 Then
            Dim GK As String = ""
            For i As Integer = 1 To ary.Length - 1
                Select Case StrConv(ary(i), VbStrConv.Lowercase)
                    Case "-c", "/c"
                        If ary.Length > i + 1 Then
                            KNo = ary(i + 1)
                        End If
                    Case "-d", "/d"
                        If ary.Length > i + 1 Then
                            ' The text is converted implicitly to Date, so a value that is not a
                            ' date raises an exception here.
                            Rsvd = ary(i + 1)
                        End If
                    Case "-i", "/i"
                        If ary.Length > i + 1 Then
                            GK = ary(i + 1)
                        End If
                    Case "-p", "/p"
                        PlusMode = True
                    Case "-o", "/o"
                        DirectMode = True
                    Case "-f", "/f"
                        If ary.Length > i + 1 Then
                            DirectFile = ary(i + 1)
                        End If
                End Select
            Next
        End If
        ' A registry setting for the electronic chart forces direct mode, whether or not -o was
        ' given.
        If gr.regkey.GetValue("KARTE", 0) = KarteEnum.電子 Then
            DirectMode = True
        End If
        ' An unset Date equals the default value, so without -d the displayed date becomes today.
        If Rsvd = Nothing Then
            Rsvd = Today
        End If
        If KNo <> "" Then
            ' A patient number with no stored name counts as unregistered and exits the program.
            KI = gr.GetKanjya(KNo, False)
            If KI.KanjyaMei = "" Then
                MessageBox.Show("この患者は登録されていません")
                Environment.Exit(0)
            End If
            tKanjya.Text = KI.KaruteNo & " " & KI.KanjyaMei & " " & KI.SexName & " "
            If KI.Tanjyobi <> Nothing Then
                tKanjya.Text &= KI.Nenrei & "才(" & KI.Tanjyobi.ToString("yyyy/MM/dd") & ")"
            End If
            ' The staff line shows both the doctor and the hygienist, or whichever one is set, and
            ' is cleared when neither is set.
            If KI.TantoIshi <> "" And KI.TantoEiseishi <> "" Then
                tTanto.Text = "担当Dr:" & KI.TantoIshi & " / 担当DH:" & KI.TantoEiseishi
            ElseIf KI.TantoIshi <> "" Then
                tTanto.Text = "担当Dr:" & KI.TantoIshi
            ElseIf KI.TantoEiseishi <> "" Then
                tTanto.Text = "担当DH:" & KI.TantoEiseishi
            Else
                tTanto.Text = ""
            End If
        Else
            ' Hidden keeps the panel's layout space, unlike Collapsed.
            spKanjya.Visibility = Visibility.Hidden
        End If

        tDate.Text = Rsvd.ToString("yyyy/MM/dd")

        ' The remarks master is optional. The first entry flagged with DFlg pre-fills the remarks
        ' box.
        If NFil.FileExt(gr.GetBaseFolder, "Master\MedicineBiko.xml") Then
            BikoM = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\MedicineBiko.xml"), GetType(List(Of BikoMasterItem)))
        Else
            BikoM = Nothing
        End If
        Dim b As BikoMasterItem = Nothing
        If BikoM IsNot Nothing Then
            b = BikoM.Where(Function(c) c.DFlg = True).FirstOrDefault
        End If
        If b IsNot Nothing Then
            tBiko.Text = b.Biko
        End If

        ' The medicine master is required, because set buttons and the import resolve items from
        ' it.
        m = GlobalRegistry.NXmlClass.LoadXmlClass(IO.Path.Combine(gr.GetBaseFolder, "Master\MedicineMaster.xml"), GetType(MedicineMaster))
        If m Is Nothing Then
            MessageBox.Show("薬マスタを作成して下さい。")
            Environment.Exit(0)
        End If

        ' Each saved set becomes a button whose Tag holds the set; Set_Click reads it back from
        ' there.
        SetM = GlobalRegistry.NXmlClass.LoadXmlClass(IO.Path.Combine(gr.GetBaseFolder, "Master\MedicineSet.xml"), GetType(List(Of MedicineSet)))
        If SetM IsNot Nothing Then
            For Each s As MedicineSet In SetM
                Dim b1 As New Button
                b1.Height = 25
                b1.Template = DirectCast(FindResource("LstTemplate"), ControlTemplate)
                b1.DataContext = s.Meisyo
                b1.Tag = s
                AddHandler b1.Click, AddressOf Set_Click
                SetLst.Children.Add(b1)
            Next
        End If

        ' The layout last used, stored in the registry on closing, is tried first. If either of
        ' its files is missing, the first XML file in MedicineLayout that has a PDF of the same
        ' base name is used, for example A4.xml with A4.pdf.
        Dim PXml As String = Functions.GetRegData("MEDICINE_DEF_XML", "")
        Dim PPdf As String = Functions.GetRegData("MEDICINE_DEF_PDF", "")
        If NFil.FileExt(PXml) = False Or NFil.FileExt(PPdf) = False Then
            Dim dir As New DirectoryInfo(NFil.GetFullPath(gr.GetBaseFolder, "Master\MedicineLayout"))
            If dir.Exists Then
                For Each fi As FileInfo In dir.GetFiles("*.xml")
                    If NFil.FileExt(fi.Directory.FullName, Replace(fi.Name, fi.Extension, "") & ".pdf") Then
                        PXml = fi.FullName
                        PPdf = NFil.GetFullPath(fi.Directory.FullName, Replace(fi.Name, fi.Extension, "") & ".pdf")
                        Exit For
                    End If
                Next
            End If
        End If

        ' Titles come from MedicineTitle.xml, with a single default title as the fallback. The
        ' first title is selected.
        Dim kslist As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\MedicineTitle.xml"), GetType(List(Of BikoMasterItem)))
        If kslist IsNot Nothing Then
            For Each k As BikoMasterItem In kslist
                CmbTitle.Items.Add(k.Meisyo)
            Next
        Else
            CmbTitle.Items.Add("お薬について")
        End If
        ' PP is still Nothing at this point, so any Preview raised by this selection draws
        ' nothing.
        CmbTitle.SelectedIndex = 0

        If NFil.FileExt(gr.GetBaseFolder, "Master\IIN.png") Then
            IinLogo = New PDFImage(NFil.GetFullPath(gr.GetBaseFolder, "Master\IIN.png"))
        End If
        iinfo = gr.GetIinInfo


        ' The layout XML does not carry the template path, so PDFPath is set from the paired PDF.
        ' If the XML does not load, PP stays Nothing and previews do nothing.
        If NFil.FileExt(PXml) And NFil.FileExt(PPdf) Then
            PP = GlobalRegistry.NXmlClass.LoadXmlClass(PXml, GetType(MedicinePrint))
            If PP IsNot Nothing Then
                PP.PDFPath = PPdf
            End If
        Else
            MessageBox.Show("レイアウトがありません。")
            Environment.Exit(0)
        End If

        ' Without -f the default ini path is used. In a -f path, %COMMON_APPLICATION_DATA% is
        ' expanded to the common application data folder.
        If DirectMode Then
            Dim f As String = DirectFile
            If f = "" Then
                f = "C:\YJTTemp.ini"
            Else
                f = Replace(f, "%COMMON_APPLICATION_DATA%", System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData))
            End If
            Dim rc As Integer = 0
            If NFil.FileExt(f) Then
                ' Imported records fill rows in order from row 0, and rc counts them. A preview is
                ' made only when at least one record was read.
                For Each r In MedicineImport.Read(f, m)
                    Lst.SetItem(Lst.Items(rc), r.Item)
                    ' Dosage and quantity from the import replace the row's text only when the
                    ' record supplies them.
                    If r.Yoryo IsNot Nothing Then Lst.Items(rc).tYoryo.Text = r.Yoryo
                    If r.Syohoryo IsNot Nothing Then Lst.Items(rc).tSyohoryo.Text = r.Syohoryo
                    rc += 1
                Next
                If rc > 0 Then
                    Preview()
                End If
            End If
        End If



    End Sub

    ''' <summary>
    ''' Each item ID in the set goes into the first row that has no item. IDs missing from the
    ''' master are skipped, and an item is dropped when no row is empty. For example, with row 0
    ''' filled and set IDs {3, 7}, item 3 goes to row 1 and item 7 to row 2.
    ''' </summary>
    Private Sub Set_Click(sender As Object, e As RoutedEventArgs)
        Dim b As Button = sender
        Dim s As MedicineSet = b.Tag
        OldB = b
        For Each i As Integer In s.Items
            For Each nei As NEList.NEListItem In Lst.Items
                If nei.Item Is Nothing Then
                    Dim y1 As MedicineMasterItem = m.Items.Where(Function(c) c.ID = i).FirstOrDefault
                    If y1 IsNot Nothing Then
                        Lst.SetItem(nei, y1)
                        Exit For
                    End If
                End If
            Next
        Next
        Preview()
    End Sub

    ''' <summary>
    ''' The remarks text is replaced only when the dialog returns True. A Nothing result counts as
    ''' false.
    ''' </summary>
    Private Sub CmdBiko_Click(sender As Object, e As RoutedEventArgs) Handles CmdBiko.Click
        Dim b As New WinBikoSelect
        b.BM = BikoM
        b.Owner = Me
        Dim w As Boolean? = b.ShowDialog
        If w Then
            tBiko.Text = b.BikoString
        End If

    End Sub

    ''' <summary>
    ''' Each preview is a new file named to the second, so two previews within one second use the
    ''' same name. A failure to create the folder is shown, and the save that follows then fails
    ''' into the generic error below.
    ''' </summary>
    Public Sub Preview()
        If PP IsNot Nothing Then
            Try
                Dim filename As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Tatsujin6\Medicine", Now.ToString("yyyyMMddHHmmss") & ".pdf")
                Dim FileFolder As String = IO.Path.GetDirectoryName(filename)
                If Not NFol.FolderExt(FileFolder) Then
                    Try
                        Directory.CreateDirectory(FileFolder)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message.ToString())
                    End Try
                End If

                ' Only the template's first page is used, as the background of the one-page
                ' output.
                Dim pdfFileToOpen As O2S.Components.PDF4NET.PDFFile.PDFFile = O2S.Components.PDF4NET.PDFFile.PDFFile.FromFile(PP.PDFPath)
                Dim document As New PDFDocument()
                document.SerialNumber = "YOUR-PDF4NET-SERIAL-NUMBER"
                document.Pages.Add(pdfFileToOpen.ExtractPage(0))
                Dim page1 As PDFPage = document.Pages(0)
                Dim g As PDFCanvas = page1.Canvas
                Dim tfo As New PDFTextFormatOptions
                ' Long words are broken so that text wraps inside each cell box.
                tfo.BreakLongWords = True

                ' Lines are drawn first, then rectangles, then text, so text paints over the
                ' shapes. Colors are HTML color strings.
                If PP.Lines IsNot Nothing Then
                    For Each l As PrintLine In PP.Lines
                        Dim c As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(l.LineColor)
                        Dim pcol As New PDFRgbColor(c)
                        Dim lp As New PDFPen(pcol, l.PenWidth)
                        g.DrawLine(lp, l.x1, l.y1, l.x2, l.y2)
                    Next
                End If
                If PP.Rectanges IsNot Nothing Then
                    For Each l As PrintRectanges In PP.Rectanges
                        Dim c As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(l.LineColor)
                        Dim pcol As New PDFRgbColor(c)
                        Dim lp As New PDFPen(pcol, l.PenWidth)
                        ' The fill is drawn before the outline so the border stays visible.
                        If l.Fill Then
                            Dim cf As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(l.FillColor)
                            Dim fp As New PDFBrush(New PDFRgbColor(cf))
                            g.DrawRectangle(fp, l.Print.X, l.Print.Y, l.Print.W, l.Print.H)
                        End If
                        g.DrawRectangle(lp, l.Print.X, l.Print.Y, l.Print.W, l.Print.H)
                    Next
                End If

                If PP.Contents IsNot Nothing Then
                    ' Row n is drawn at vertical offset ContentsY(n) using the layout's per-row
                    ' cells. A row with an empty name is skipped and leaves a gap.
                    For n As Integer = 0 To PP.Count - 1
                        If Lst.Items(n) IsNot Nothing Then
                            If Lst.Items(n).tMeisyo.Text <> "" Then
                                Contents(PP.ContentsY(n), Lst.Items(n), PP.Contents, g, tfo)
                            End If
                        End If
                    Next
                End If
                ' Cells outside the rows are drawn once, with no offset and no row.
                If PP.Others IsNot Nothing Then
                    Contents(0, Nothing, PP.Others, g, tfo)
                End If
                ' Any exception in building or saving ends with one generic message, and the
                ' viewer keeps its previous file.
                document.Save(filename)
                PdfV.LoadFile(filename)
            Catch ex As Exception
                MessageBox.Show("エラーが発生し、印刷プレビューを作成できませんでした")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Draws each cell of blist on g. #PIC# cells get the clinic logo at the cell's own position,
    ''' without BaseY. #MEDI_IMAGE# cells get Master\Medicine\&lt;ID&gt;.jpg shifted by BaseY. Any
    ''' other cell is text with its placeholders filled in.
    ''' </summary>
    Private Sub Contents(ByVal BaseY As Integer, ByVal Nei As NEList.NEListItem, ByVal blist As List(Of BikoPositionItem), ByRef g As PDFCanvas, ByRef tfo As PDFTextFormatOptions)


        If blist IsNot Nothing Then
            For Each b As BikoPositionItem In blist

                Dim s As String = b.StringFormat
                If InStr(b.StringFormat, "#PIC#") > 0 Then
                    If IinLogo IsNot Nothing Then
                        g.DrawImage(IinLogo, b.Print.X, b.Print.Y, b.Print.W, b.Print.H, 0.0, PDFKeepAspectRatio.Clip)
                    End If
                ElseIf InStr(b.StringFormat, "#MEDI_IMAGE#") > 0 Then
                    If Nei.Item IsNot Nothing Then
                        If NFil.FileExt(gr.GetBaseFolder, "Master\Medicine\" & Nei.Item.ID & ".jpg") Then
                            Dim iImage As New PDFImage(NFil.GetFullPath(gr.GetBaseFolder, "Master\Medicine\" & Nei.Item.ID & ".jpg"))
                            g.DrawImage(iImage, b.Print.X, b.Print.Y + BaseY, b.Print.W, b.Print.H, 0.0, PDFKeepAspectRatio.Clip)
                        End If
                    End If
                Else

                    If KI IsNot Nothing Then

                        ' When the MedicineName setting is on, a cell that contains the patient
                        ' tokens is blanked completely instead of being filled.
                        If Not String.IsNullOrEmpty(s) AndAlso (s.IndexOf("#KNO#") > -1 Or s.IndexOf("KMEI") > -1) Then
                            If BS.MedicineName = False Then
                                If KI Is Nothing Then
                                    ReplaceText(s, "#KNO#", "")
                                    ReplaceText(s, "#KMEI#", "")
                                Else
                                    ReplaceText(s, "#KNO#", KI.KaruteNo)
                                    ReplaceText(s, "#KMEI#", KI.KanjyaMei)
                                End If
                            Else
                                s = ""
                            End If
                        End If
                    Else
                        ReplaceText(s, "#KNO#", "")
                        ReplaceText(s, "#KMEI#", "")
                    End If
                    ' Clinic, remarks and title tokens are filled for every text cell, with or
                    ' without a row.
                    ReplaceText(s, "#IMEI#", iinfo.Name)
                    ReplaceText(s, "#IJ1#", iinfo.J1)
                    ReplaceText(s, "#IJ2#", iinfo.J2)
                    ReplaceText(s, "#ITEL#", iinfo.TEL)
                    ReplaceText(s, "#IMAIL#", iinfo.Mail)
                    ReplaceText(s, "#IURL#", iinfo.URL)
                    ReplaceText(s, "#IOTHER1#", iinfo.Other1)
                    ReplaceText(s, "#IOTHER2#", iinfo.Other2)
                    ReplaceText(s, "#BIKO#", tBiko.Text)
                    ReplaceText(s, "#TITLE#", CmbTitle.SelectedItem)
                    ' With the MedicineSakuseibi setting on, #TODAY# and #DATE# cells are blanked.
                    ' An empty date field also blanks #DATE# cells.
                    If s.IndexOf("#TODAY#") > -1 Then

                        If BS.MedicineSakuseibi = False Then
                            ReplaceText(s, "#TODAY#", Today.ToString("yyyy/MM/dd"))
                        Else
                            s = ""
                        End If
                    End If
                    If s.IndexOf("#DATE#") > -1 Then

                        If BS.MedicineSakuseibi = False Then
                            If tDate.Text = "" Then
                                s = ""
                            Else
                                ReplaceText(s, "#DATE#", tDate.Text)
                            End If
                        Else
                            s = ""
                        End If
                    End If

                    ' sc holds the color of the last medicine remark found in the cell. For
                    ' example, a cell "#MEDI_BIKO1# #MEDI_BIKO2#" takes Biko2Color.
                    Dim sc As String = ""
                    If Nei IsNot Nothing AndAlso Nei.Item IsNot Nothing Then
                        ReplaceText(s, "#MEDI_MEISYO#", Nei.tMeisyo.Text)
                        ReplaceText(s, "#MEDI_SYOHORYO#", Nei.tSyohoryo.Text & Nei.tSyohoryoTani.Text)
                        ReplaceText(s, "#MEDI_YORYO#", Nei.tYoryo.Text & Nei.tYoryoTani.Text)
                        ReplaceText(s, "#MEDI_YOHO#", Nei.tYoho.Text)

                        If Not String.IsNullOrEmpty(s) AndAlso s.IndexOf("#MEDI_BIKO1#") > -1 Then
                            sc = Nei.Item.Biko1Color
                            ReplaceText(s, "#MEDI_BIKO1#", Nei.Item.Biko1)
                        End If

                        If Not String.IsNullOrEmpty(s) AndAlso s.IndexOf("#MEDI_BIKO2#") > -1 Then
                            sc = Nei.Item.Biko2Color
                            ReplaceText(s, "#MEDI_BIKO2#", Nei.Item.Biko2)
                        End If

                        If Not String.IsNullOrEmpty(s) AndAlso s.IndexOf("#MEDI_BIKO3#") > -1 Then
                            sc = Nei.Item.Biko3Color
                            ReplaceText(s, "#MEDI_BIKO3#", Nei.Item.Biko3)
                        End If

                    End If

                    ' Empty text draws nothing. Otherwise the cell's font is used, with sc
                    ' overriding the cell's own color when it is set.
                    If s <> "" Then
                        'ポジション

                        Dim tf As New System.Drawing.Font(b.FontFamily, b.FontSize)
                        Dim pf As New TrueTypeFont(tf, True, True)
                        ' tfo is shared by all cells. SetAlign leaves the alignment unchanged for
                        ' an unmatched position, so such a cell keeps the previous cell's
                        ' alignment.
                        tfo = SetAlign(b.Position, tfo)
                        Dim spc As System.Drawing.Color
                        If sc = "" Then
                            spc = System.Drawing.ColorTranslator.FromHtml(b.Color)
                        Else
                            spc = System.Drawing.ColorTranslator.FromHtml(sc)
                        End If
                        Dim pbr As New PDFBrush(New PDFRgbColor(spc))

                        g.DrawTextBox(s, pf, pbr, b.Print.X, b.Print.Y + BaseY, b.Print.W, b.Print.H, tfo)
                        tf.Dispose()

                    End If
                End If

            Next
        End If

    End Sub
    ''' <summary>
    ''' Replaces every occurrence of dis in s. It leaves s untouched when s is empty or does not
    ''' contain dis.
    ''' </summary>
    Private Sub ReplaceText(ByRef s As String, ByVal dis As String, ByVal tar As String)
        If Not String.IsNullOrEmpty(s) AndAlso s.IndexOf(dis) > -1 Then
            s = Replace(s, dis, tar)
        End If
    End Sub

    ''' <summary>
    ''' A layout chosen in the dialog becomes PP and is previewed at once. It is also the layout
    ''' that closing stores in the registry.
    ''' </summary>
    Private Sub CmdLayout_Click(sender As Object, e As RoutedEventArgs) Handles CmdLayout.Click
        Dim l As New WinLayout(gr, BS, GetType(MedicinePrint), "MedicineLayout")
        l.Owner = Me
        Dim lw As Boolean? = l.ShowDialog
        If lw Then
            PP = l.SelectedItem
            Preview()
        End If
    End Sub


    ''' <summary>
    ''' Sets the alignment on the given options object and returns that same object. A position not
    ''' listed here leaves the alignment as it was.
    ''' </summary>
    Private Function SetAlign(ByVal bp As LayoutPosition, tfo As PDFTextFormatOptions) As PDFTextFormatOptions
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


    Private Sub CmdRefesh_Click(sender As Object, e As RoutedEventArgs) Handles CmdRefesh.Click
        Preview()
    End Sub

    ''' <summary>
    ''' Every file in the preview folder is deleted, and files that cannot be deleted are skipped.
    ''' Any other exception skips the remaining steps, including saving the window position.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            Dim COMP_DIR As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Tatsujin6\Medicine")
            Dim di As New DirectoryInfo(COMP_DIR)
            If di.Exists Then
                For Each f As FileInfo In di.GetFiles()
                    Try
                        f.Delete()
                    Catch ex As Exception

                    End Try
                Next
            End If

            If PP IsNot Nothing Then
                ' The XML path is derived from the PDF path, with the same folder and base name,
                ' so ...\A4.pdf stores ...\A4.xml. This is the pair the constructor looks for
                ' first.
                Functions.SetRegData("MEDICINE_DEF_XML", NFil.GetFullPath(Path.GetDirectoryName(PP.PDFPath), Path.GetFileNameWithoutExtension(PP.PDFPath) & ".xml"), Microsoft.Win32.RegistryValueKind.[String])
                Functions.SetRegData("MEDICINE_DEF_PDF", PP.PDFPath, Microsoft.Win32.RegistryValueKind.[String])
            End If
            PdfV.Close()

            ' DE.exe is started only in plus mode and when CheckTPProcess passes. After saves it
            ' receives "/r /k <KaruteNo>" plus one quoted /x per record, for example: /r /k 123 /x
            ' "a.xml" /x "b.xml".
            If PlusMode Then
                If Functions.CheckTPProcess Then
                    Dim AppDir As String = System.IO.Path.GetDirectoryName(System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName)

                    If TpAllNewFlg Then
                        Process.Start(System.IO.Path.Combine(AppDir, "DE.exe"), "/r " & "/k " & KI.KaruteNo)

                    ElseIf TpNewFlg Then


                        If sXInfo.Count = 0 Then
                            Process.Start(System.IO.Path.Combine(AppDir, "DE.exe"), "/r " & "/k " & KI.KaruteNo)
                        Else
                            Dim p As String = "/r " & "/k " & KI.KaruteNo
                            For Each pt As String In sXInfo
                                p &= " /x " & ControlChars.Quote & pt & ControlChars.Quote
                            Next

                            Process.Start(System.IO.Path.Combine(AppDir, "DE.exe"), p)
                        End If

                    End If

                End If

            End If
            WinOpe.SaveWindowPosition()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The window is disabled during the save and re-enabled on every exit path. Nothing is saved
    ''' without a previewed file and a patient.
    ''' </summary>
    Private Sub CmdSave_Click(sender As Object, e As RoutedEventArgs) Handles CmdSave.Click

        Me.IsEnabled = False
        If PdfV.FileName <> "" AndAlso KI IsNot Nothing Then
            Dim pdfName As String = Path.GetFileName(PdfV.FileName)
            ' The PDF, the record XML and the JPEG share the preview's base name inside the
            ' patient's PDF folder.
            Dim ph As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & pdfName)
            Dim pf As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & Path.GetFileNameWithoutExtension(pdfName) & ".xml")
            Dim iph As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & Path.GetFileNameWithoutExtension(pdfName) & ".jpg")

            If NFil.FileExt(Path.GetDirectoryName(ph)) = False Then
                Try
                    Directory.CreateDirectory(Path.GetDirectoryName(ph))
                Catch ex As Exception
                    MessageBox.Show("フォルダを作成できませんでした")
                    Me.IsEnabled = True
                    Exit Sub
                End Try

            End If

            ' The record ties the stored PDF to the patient, today's date and this program's type.
            Dim Info As New ImageInfomation
            Info.ExeID = ExeIDEnum.Medicine
            Info.PDFType = PDFTypeEnum.Medicine
            Info.ID = pdfName
            Info.ImageDate = Today.ToString("yyyy/MM/dd")
            Info.ImageType = ImageTypeEnum.PDF
            Info.SourceFile = pdfName
            Info.KNo = KI.KaruteNo

            Try
                ' The copy overwrites an existing file. A copy failure stops the save; render
                ' failures are ignored, and the record XML below is still written.
                File.Copy(PdfV.FileName, ph, True)
            Catch ex As Exception
                MessageBox.Show("ファイルをコピーできませんでした")
                Me.IsEnabled = True
                Exit Sub
            End Try
            Try
                Dim ren As Bytescout.PDFRenderer.RasterRenderer
                ren = New Bytescout.PDFRenderer.RasterRenderer("YOUR_BYTESCOUT_REGISTRATION_NAME", "YOUR_BYTESCOUT_REGISTRATION_KEY")
                ren.LoadDocumentFromFile(ph)
                ren.Save(iph, Bytescout.PDFRenderer.RasterImageFormat.JPEG, 0, -1, 500)
            Catch ex As Exception
            End Try

            GlobalRegistry.NXmlClass.SaveXmlClass(pf, Info, GetType(ImageInfomation), False, gr)

            Try
                ' The extra copy runs only when the AG_MYPAGE registry value is 1 and the clinic
                ' is not in light mode. The record XML is copied with overwrite on and the PDF
                ' with overwrite off, and a JPEG is rendered into that folder. Failures here are
                ' ignored.
                If gr.regkey.GetValue("AG_MYPAGE", 0) = 1 AndAlso iinfo.LightFlg = False Then
                    Dim AGFloder As String = Functions.GetAGDataFolder(gr, KI.KaruteNo)
                    If AGFloder <> "" Then
                        Call NFil.FileCopy(pf, NFil.GetFullPath(AGFloder, Path.GetFileName(pf)), True)
                        Call NFil.FileCopy(ph, NFil.GetFullPath(AGFloder, Path.GetFileName(ph)), False)

                        Try
                            Dim ren As Bytescout.PDFRenderer.RasterRenderer
                            ren = New Bytescout.PDFRenderer.RasterRenderer("YOUR_BYTESCOUT_REGISTRATION_NAME", "YOUR_BYTESCOUT_REGISTRATION_KEY")
                            ren.LoadDocumentFromFile(ph)
                            ren.Save(NFil.GetFullPath(AGFloder, Path.GetFileName(iph)), Bytescout.PDFRenderer.RasterImageFormat.JPEG, 0, -1, 750)
                        Catch ex As Exception
                        End Try
                    End If
                End If
            Catch ex As Exception

            End Try


            ' The record is queued even if the extra copy failed, and TpNewFlg makes closing hand
            ' it to DE.exe.
            sXInfo.Add(pf)
            TpNewFlg = True
            UI.ShowSave(FindResource("BG"), FindResource("BD"), Me, 500)
        End If
        Me.IsEnabled = True


    End Sub


    ''' <summary>
    ''' The calendar starts from the current field only when that text parses as a date. A confirmed
    ''' pick is written back as yyyy/MM/dd.
    ''' </summary>
    Private Sub CmdCal_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal.Click
        UI.Owner = Me
        If Not String.IsNullOrEmpty(tDate.Text) And IsDate(tDate.Text) = True Then
            UI.SelectedDate = tDate.Text
        End If
        If UI.ShowCalendar() Then
            tDate.Text = UI.SelectedDate.ToString("yyyy/MM/dd")
        End If

    End Sub
    ''' <summary>
    ''' Clearing the date takes effect at the next preview, where #DATE# cells are blanked.
    ''' </summary>
    Private Sub CmdDateClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdDateClear.Click
        tDate.Text = ""
    End Sub
    ''' <summary>
    ''' The printer is switched for this print and restored in Finally, even when printing throws.
    ''' </summary>
    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click

        If PP IsNot Nothing Then
            Dim pr As New PrinterSetting
            pr.SetTPPrinter()

            Try
                PdfV.PrintWithDialog()
            Finally
                pr.SetDefPrinter()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Saves the shell's extra-large thumbnail of the PDF as a JPEG. Any failure, such as having no
    ''' thumbnail, is ignored.
    ''' </summary>
    Private Sub ThumbnailWorker(ByVal parm As MainWindow.ThreadParm)
        Try
            Dim file As ShellFile
            file = ShellFile.FromFilePath(parm.pdffile)
            Dim thumb As System.Drawing.Bitmap = file.Thumbnail.ExtraLargeBitmap
            thumb.Save(parm.imgfile, System.Drawing.Imaging.ImageFormat.Jpeg)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A new title is drawn through #TITLE# at the next Preview, which runs here.
    ''' </summary>
    Private Sub CmbTitle_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CmbTitle.SelectionChanged
        Preview()
    End Sub


    ''' <summary>
    ''' Restores the position that MainWindow_Closing saves.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        WinOpe.LoadWindowPosition()
    End Sub
End Class
