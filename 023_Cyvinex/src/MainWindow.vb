' Edits one patient's dated clinical records, where each record holds dropdown fields, a grid of
' numbered check boxes, diagnosis text and a drawing canvas. Each record is stored as an XML file
' in the patient's Clinical folder, and the canvas is stored as a JPEG in the CP folder. The
' constructor checks settings, the license and the command line, then fills the dropdowns from
' master XML lists. MakeList caches every saved record in PL and their dates in KL. OpenData
' copies the current record OI into the controls, and DataSave copies the controls back and writes
' both files. DataChange marks unsaved edits, and calendar, date-list and copy-previous navigation
' go through CheckAndSave before OI is replaced. Preview fills a PDF layout (NowPP) from the
' controls and OI.Chk; that PDF feeds the viewer, printing and the patient's PDF folder.
Imports System.ComponentModel
Imports System.Windows.Threading
Imports System.IO
Imports Cyvinex.Functions
Imports Cyvinex.PrintFunctions
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports O2S.Components.PDF4NET.Graphics.Shapes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Animation
Public Class MainWindow
    Dim gr As New GlobalRegistry(False, True, False, False)
    ''' <summary>
    ''' Taken from gr when the field is initialised; the constructor exits the program if it is
    ''' Nothing, so later code can use it freely.
    ''' </summary>
    Dim BS As BaseSettingInfo = gr.BS
    Dim UI As New UIHelper(gr, BS)
    ''' <summary>
    ''' Patient number from the -c command-line argument; every folder path in this window is built
    ''' from it or from KI.KaruteNo.
    ''' </summary>
    Dim KNo As String
    Dim WinOpe As WindowOperation
    ''' <summary>
    ''' Date of the record to open; set by -d, by the calendar or by deletion, and defaulted to
    ''' today in the constructor when still Nothing.
    ''' </summary>
    Dim Shinryobi As Date = Nothing
    ''' <summary>
    ''' Every record that could be read from the patient's Clinical folder, refilled by MakeList
    ''' after each save or delete.
    ''' </summary>
    Dim PL As New List(Of OrthoItem)
    Dim OI As OrthoItem
    Dim KI As KanjyaItem
    ''' <summary>
    ''' Dates of the records in PL, newest first, handed to the calendar and date-list dialogs and
    ''' checked to refuse moving a record onto a date that already has one.
    ''' </summary>
    Dim KL As New List(Of Date)
    ''' <summary>
    ''' Original date of a record whose date was changed but not yet saved; when it is not Nothing,
    ''' DataSave deletes that date's files after writing the new ones.
    ''' </summary>
    Dim OldDate As Date
    ''' <summary>
    ''' Paths of the XML descriptions written by CmdPDFSave, passed as /x arguments when the window
    ''' closes in plus mode.
    ''' </summary>
    Public sXInfo As New List(Of String)
    Public TpNewFlg As Boolean = False
    Dim TpAllNewFlg As Boolean = False
    ''' <summary>
    ''' Set by the -p argument; only then does closing the window try to start the companion
    ''' executable.
    ''' </summary>
    Dim PlusMode As Boolean = False
    Dim IInfo As IINInfo
    ''' <summary>
    ''' Dirty flag. Control events and date changes set it; OpenData, DataSave and CmdDelete clear
    ''' it. CheckAndSave asks to save only when it is True.
    ''' </summary>
    Dim DataChange As Boolean
    ''' <summary>
    ''' Currently chosen print layout. It is loaded in OpenData from the record's own layout file or
    ''' the default one, or picked in WinLayout; Preview does nothing while it is Nothing.
    ''' </summary>
    Dim NowPP As OrthoPrint
    ''' <summary>
    ''' One-shot timer started after a layout change; its tick stops it and rebuilds the preview.
    ''' </summary>
    Friend WithEvents Tim As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Rebuilds PL and KL from disk. Files that fail to load come back as Nothing and are skipped.
    ''' A record with no Chk list or Diagnosis gets empty ones, so later code never has to test them
    ''' for Nothing.
    ''' </summary>
    Public Sub MakeList()
        Dim DI As New System.IO.DirectoryInfo(IO.Path.Combine(gr.GetPatientFolder(KNo), "Clinical"))
        PL.Clear()
        If DI.Exists Then
            Dim TmpInfo() As System.IO.FileInfo = DI.GetFiles("ORTHO*.xml")
            For i As Integer = 0 To TmpInfo.Length - 1
                Dim TmpOI As OrthoItem = GlobalRegistry.NXmlClass.LoadXmlClass(TmpInfo(i).FullName, GetType(OrthoItem))
                If Not TmpOI Is Nothing Then
                    If TmpOI.Chk Is Nothing Then TmpOI.Chk = New List(Of OrthoClinicalItem)
                    If TmpOI.Diagnosis Is Nothing Then TmpOI.Diagnosis = New OrthoDiagnosisItem
                    PL.Add(TmpOI)
                End If
            Next
        End If
        ' KL is rebuilt from PL sorted by Kensabi descending, so its first entry is always the
        ' newest saved date.
        KL.Clear()
        Dim SortList = From c In PL Order By c.Kensabi Descending
        For Each cc In SortList
            KL.Add(cc.Kensabi)
        Next
    End Sub
    ''' <summary>
    ''' Startup in a fixed order: settings, license, command line and patient must all be valid, or
    ''' the process exits with a message. After that the patient folders and dropdown lists are
    ''' prepared, the record for the requested date is loaded or created, and it is shown.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        WinOpe = New WindowOperation(Me, "Ortho")
        IC.PenWidthAdjust = 3
        IC.TextFontLockMode = True
        IC.Owner = Me
        ' Delay between a layout change and the automatic preview rebuild in Tim_Tick.
        Tim.Interval = TimeSpan.FromSeconds(0.5)

        ' The first four checks show a message and end the process with Environment.Exit, so the
        ' window never appears without settings, a license, a patient number or a registered
        ' patient.
        If BS Is Nothing Then
            MessageBox.Show("初期設定を読めませんでした。" & vbCrLf & "初期設定が終わっていないかデータフォルダにアクセスできません")
            Environment.Exit(0)
        End If
        If gr.CheckLicense(IInfo) = False Then
            MessageBox.Show("ライセンス登録を行ってください")
            Environment.Exit(0)
        End If
        ' Argument 0 is the program path, so scanning starts at 1. For example, "-c 123 -d
        ' 2024/05/10 -p" sets KNo to 123, sets Shinryobi through CDate, and turns PlusMode on.
        Dim args() As String = Environment.GetCommandLineArgs()
        If args.Length > 1 Then
            For i As Integer = 1 To args.Length - 1
                ' Lowercasing first makes "-C" and "/C" match as well; -c and -d take the
                ' following argument as their value only when one exists.
                Select Case StrConv(args(i), VbStrConv.Lowercase)
                    Case "-c", "/c"
                        If args.Length > (i + 1) Then
                            KNo = args(i + 1)
                        End If
                    Case "-d", "/d"
                        If args.Length > (i + 1) Then
                            Shinryobi = CDate(args(i + 1))
                        End If
                    Case "-p", "/p"
                        PlusMode = True
                End Select
            Next
        End If
        If KNo = "" Then
            MessageBox.Show("患者が指定されていません")
            Environment.Exit(0)
        End If
        ' The patient is treated as unregistered when the loaded item has an empty name.
        KI = gr.GetKanjya(KNo, False)
        If KI.KanjyaMei = "" Then
            MessageBox.Show("この患者は登録されていません")
            Environment.Exit(0)
        End If
        ' The CP folder holds canvas JPEGs and the Clinical folder holds record XML. A failure to
        ' create them is ignored here and only shows up later when a file is written.
        If NFol.FolderExt(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "CP")) = False Then
            Try
                Directory.CreateDirectory(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "CP"))
            Catch ex As Exception

            End Try
        End If
        If NFol.FolderExt(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "Clinical")) = False Then
            Try
                Directory.CreateDirectory(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "Clinical"))
            Catch ex As Exception

            End Try
        End If
        ' Header text is patient number, name and sex, followed by the age and birth date only
        ' when a birth date is set.
        tKanjya.Text = KI.KaruteNo & " " & KI.KanjyaMei & " " & KI.SexName & " "
        If KI.Tanjyobi <> Nothing Then
            tKanjya.Text &= KI.Nenrei & "才(" & KI.Tanjyobi.ToString("yyyy/MM/dd") & ")"
        End If
        ' The staff line shows both names when both are set, otherwise whichever one exists, or
        ' nothing.
        If KI.TantoIshi <> "" And KI.TantoEiseishi <> "" Then
            tTanto.Text = "担当Dr:" & KI.TantoIshi & " / 担当DH:" & KI.TantoEiseishi
        ElseIf KI.TantoIshi <> "" Then
            tTanto.Text = "担当Dr:" & KI.TantoIshi
        ElseIf KI.TantoEiseishi <> "" Then
            tTanto.Text = "担当DH:" & KI.TantoEiseishi
        Else
            tTanto.Text = ""
        End If
        Call SetTantoCmb(BS, CmbIshi, 0, True)
        Dim BList As New List(Of BikoMasterItem)
        ' Each dropdown gets a blank first item so a field can be cleared; a missing or unreadable
        ' master file leaves only that blank entry.
        CmbSochi.Items.Add("")
        If NFil.FileExt(gr.GetBaseFolder(), "Master\OrthoSochiMeisyo.xml") = True Then
            BList = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\OrthoSochiMeisyo.xml"), GetType(List(Of BikoMasterItem)))
        Else
            BList = Nothing
        End If
        If BList IsNot Nothing Then
            For Each a In BList
                CmbSochi.Items.Add(a.Meisyo)
            Next
        End If
        CmbStage.Items.Add("")
        If NFil.FileExt(gr.GetBaseFolder(), "Master\OrthoStageMeisyo.xml") = True Then
            BList = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\OrthoStageMeisyo.xml"), GetType(List(Of BikoMasterItem)))
        Else
            BList = Nothing
        End If
        If BList IsNot Nothing Then
            For Each a In BList
                CmbStage.Items.Add(a.Meisyo)
            Next
        End If
        CmbComment.Items.Add("")
        If NFil.FileExt(gr.GetBaseFolder(), "Master\OrthoComment.xml") = True Then
            BList = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\OrthoComment.xml"), GetType(List(Of BikoMasterItem)))
        Else
            BList = Nothing
        End If
        If BList IsNot Nothing Then
            For Each a In BList
                CmbComment.Items.Add(a.Meisyo)
            Next
        End If

        ' Both step dropdowns share one master list, and the wire pair below does the same.
        CmbStep1.Items.Add("")
        CmbStep2.Items.Add("")
        If NFil.FileExt(gr.GetBaseFolder(), "Master\OrthoStepMeisyo.xml") = True Then
            BList = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\OrthoStepMeisyo.xml"), GetType(List(Of BikoMasterItem)))
        Else
            BList = Nothing
        End If
        If BList IsNot Nothing Then
            For Each a In BList
                CmbStep1.Items.Add(a.Meisyo)
                CmbStep2.Items.Add(a.Meisyo)
            Next
        End If

        CmbWire1.Items.Add("")
        CmbWire2.Items.Add("")
        If NFil.FileExt(gr.GetBaseFolder(), "Master\OrthoWireMeisyo.xml") = True Then
            BList = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\OrthoWireMeisyo.xml"), GetType(List(Of BikoMasterItem)))
        Else
            BList = Nothing
        End If
        If BList IsNot Nothing Then
            For Each a In BList
                CmbWire1.Items.Add(a.Meisyo)
                CmbWire2.Items.Add(a.Meisyo)
            Next
        End If

        ' Preset texts offered by the drawing canvas; without a master file a single placeholder
        ' prompt is added so the list is never empty.
        If NFil.FileExt(gr.GetBaseFolder(), "Master\OrthoText.xml") = True Then
            BList = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\OrthoText.xml"), GetType(List(Of BikoMasterItem)))
        Else
            BList = Nothing
        End If
        If BList IsNot Nothing Then
            For Each a In BList
                IC.TextList.Add(a.Meisyo)
            Next
        Else
            IC.TextList.Add("入力してください")
        End If
        ' PL and KL must be filled before the record lookup and the dialogs that read KL.
        MakeList()
        If Shinryobi = Nothing Then Shinryobi = Today
        ' Record files are named by date, so a date given as day 10 of month 5 maps to
        ' Clinical\Ortho plus yyyyMMdd plus .xml; an unreadable file falls back to a blank record
        ' for that date.
        Dim Jyusin As String = IO.Path.Combine(gr.GetPatientFolder(KNo), "Clinical\Ortho" & Shinryobi.ToString("yyyyMMdd") & ".xml")
        If NFil.FileExt(Jyusin) = True Then
            OI = GlobalRegistry.NXmlClass.LoadXmlClass(Jyusin, GetType(OrthoItem))
            If OI Is Nothing Then
                SetNewData()
            Else
                If OI.Chk Is Nothing Then OI.Chk = New List(Of OrthoClinicalItem)
                If OI.Diagnosis Is Nothing Then OI.Diagnosis = New OrthoDiagnosisItem
            End If
        Else
            SetNewData()
        End If
        ' Errors while filling the controls are swallowed so the window still opens; OpenData may
        ' still end the process when no default layout is set.
        Try
            Call OpenData()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Starts an empty record for Shinryobi with non-null Chk and Diagnosis, the same guarantee
    ''' MakeList gives loaded records.
    ''' </summary>
    Private Sub SetNewData()
        OI = New OrthoItem
        OI.Kensabi = Shinryobi
        OI.KNo = KI.KaruteNo
        OI.Chk = New List(Of OrthoClinicalItem)
        OI.Diagnosis = New OrthoDiagnosisItem
    End Sub
    ''' <summary>
    ''' Copies OI into every control, resolves the print layout, prepares the canvas, and finally
    ''' clears the dirty flag and any pending date move, because a freshly shown record has no
    ''' unsaved changes.
    ''' </summary>
    Private Sub OpenData()
        tDate.Text = OI.Kensabi.ToString("yyyy/MM/dd")

        CmbIshi.Text = OI.TantoIshi
        CmbSochi.Text = OI.Sochi
        CmbStage.Text = OI.Stage
        CmbStep1.Text = OI.Step1
        CmbWire1.Text = OI.Wire1
        CmbStep2.Text = OI.Step2
        CmbWire2.Text = OI.Wire2
        CmbComment.Text = OI.Biko
        Dim PPFname As String = ""
        ' The layout saved with the record wins over the default from the base settings; with
        ' neither, the program cannot print and exits.
        If OI.PrintXML <> "" Then
            PPFname = NFil.GetFullPath(gr.BaseFolder, "Master\Ortho\" & OI.PrintXML)
        ElseIf BS.PrintXMLOrtho <> "" Then
            PPFname = NFil.GetFullPath(gr.BaseFolder, "Master\Ortho\" & BS.PrintXMLOrtho)
        Else
            MessageBox.Show("各種設定-印刷設定より、標準印刷レイアウトを選択してください", "確認")
            Environment.Exit(0)
        End If
        ' If the layout file is missing or fails to load, NowPP keeps whatever layout it held
        ' before.
        If NFil.FileExt(PPFname) = True Then
            Dim fi As New System.IO.FileInfo(PPFname)
            NowPP = GlobalRegistry.NXmlClass.LoadXmlClass(fi.FullName, GetType(OrthoPrint))
            If NowPP IsNot Nothing Then
                NowPP.FileName = fi.FullName
                ' The template PDF and JPEG sit beside the layout XML with the same base name,
                ' e.g. A.xml gives A.pdf and A.jpg.
                NowPP.PDFPath = NFil.GetFullPath(fi.Directory.FullName, System.IO.Path.GetFileNameWithoutExtension(fi.Name) & ".pdf")
                NowPP.JpegName = NFil.GetFullPath(fi.Directory.FullName, System.IO.Path.GetFileNameWithoutExtension(fi.Name) & ".jpg")
                NowPP.PPXMLFile = fi.Name
            End If
        End If
        Dim obj As Object
        Dim CBox As CheckBox
        Dim CI As OrthoClinicalItem
        ' Every CheckBox in GrdPlan is tied to a key read from its name; a key with no stored
        ' entry shows unchecked.
        For Each obj In GrdPlan.Children
            If TypeOf obj Is CheckBox Then
                CBox = obj
                ' Characters 2 and 3 of the name form the key, so a box named C05 has key 5; a
                ' shorter or non-numeric name throws here.
                Dim Key As Integer = CInt(CBox.Name.Substring(1, 2))
                CI = (From c In OI.Chk Where c.Key = Key).FirstOrDefault
                If CI Is Nothing Then
                    CBox.IsChecked = False
                Else
                    CBox.IsChecked = CI.Value
                End If
            End If
        Next
        With OI.Diagnosis
            tChiryo.Text = .Chiryo
            ChkGeka.IsChecked = .Geka
            tGenin.Text = .Genin
            tGensyo.Text = .Gensyo
            tKikan.Text = .Kikan
            ChkKyosei.IsChecked = .Kyosei
            RbSyogaiYes.IsChecked = .Syogai
        End With
        ' A layout with ImageIndex 0 has no drawing area, so the canvas and its tool buttons are
        ' hidden.
        If NowPP IsNot Nothing AndAlso NowPP.ImageIndex > 0 Then
            ' The saved canvas JPEG is reused only when it was drawn for the same image index as
            ' the current layout. Otherwise, or when the file is missing or unreadable, the
            ' default background for that index is shown.
            If NowPP.ImageIndex = OI.PrintIndex Then
                Dim bImg As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "CP\Ortho" & OI.Kensabi.ToString("yyyyMMdd") & ".jpg")
                If NFil.FileExt(bImg) = True Then
                    Dim bi3 As New BitmapImage()
                    If Functions.ReadBitmapImageFromStream(bi3, bImg) = False Then
                        Call SetDefaultImage(NowPP.ImageIndex)
                    Else
                        IC.Source = bi3
                    End If
                Else
                    Call SetDefaultImage(NowPP.ImageIndex)
                End If
            Else
                Call SetDefaultImage(NowPP.ImageIndex)
            End If
            Call ChangeVisible(Visibility.Visible)
        Else
            Call ChangeVisible(Visibility.Collapsed)
        End If
        ' Each opened record starts in freehand ink mode with the matching button icon, the same
        ' state SetDefaultImage leaves.
        IC.Mode = InkCanvasEditingMode.Ink
        CType(CmdEdit.Content, Image).Source = Me.FindResource("EditFreeline")
        DataChange = False
        OldDate = Nothing
    End Sub
    ''' <summary>
    ''' Index 1 and 2 pick the built-in backgrounds BImg1 and BImg2; any other index leaves the
    ''' canvas source unchanged but still resets the editing mode.
    ''' </summary>
    Private Sub SetDefaultImage(ByVal PrintIndex As Integer)
        Select Case PrintIndex
            Case 1
                IC.Source = Me.FindResource("BImg1")
            Case 2
                IC.Source = Me.FindResource("BImg2")
            Case Else
        End Select
        IC.Mode = InkCanvasEditingMode.Ink
        CType(CmdEdit.Content, Image).Source = Me.FindResource("EditFreeline")
    End Sub
    ''' <summary>
    ''' Copies the controls back into OI and writes its XML, then the canvas JPEG. Returns False
    ''' only when the XML write fails, in which case no file is deleted and the flags stay as they
    ''' were.
    ''' </summary>
    Private Function DataSave() As Boolean
        OI.TantoIshi = CmbIshi.Text
        OI.Sochi = CmbSochi.Text
        OI.Stage = CmbStage.Text
        OI.Step1 = CmbStep1.Text
        OI.Wire1 = CmbWire1.Text
        OI.Step2 = CmbStep2.Text
        OI.Wire2 = CmbWire2.Text
        OI.Biko = CmbComment.Text
        ' The patient number is normalised through gr before saving.
        OI.KNo = gr.GetPatientNo(KNo)
        Dim obj As Object
        Dim CBox As CheckBox
        Dim CI As OrthoClinicalItem
        Dim IF_Flag As Boolean
        For Each obj In GrdPlan.Children
            If TypeOf obj Is CheckBox Then
                CBox = obj
                ' Same key rule as OpenData. An existing entry is updated, and an entry is added
                ' only for a key not yet in OI.Chk, so each key appears at most once.
                Dim Key As Integer = CInt(CBox.Name.Substring(1, 2))
                IF_Flag = False
                For Each CI In OI.Chk
                    If CI.Key = Key Then
                        IF_Flag = True
                        CI.Value = CBox.IsChecked.Value
                        Exit For
                    End If
                Next
                If IF_Flag = False Then
                    OI.Chk.Add(New OrthoClinicalItem(Key, CBox.IsChecked.Value))
                End If
            End If
        Next
        With OI.Diagnosis
            .Chiryo = tChiryo.Text
            .Geka = ChkGeka.IsChecked.Value
            .Genin = tGenin.Text
            .Gensyo = tGensyo.Text
            .Kikan = tKikan.Text
            .Kyosei = ChkKyosei.IsChecked.Value
            .Syogai = RbSyogaiYes.IsChecked.Value
        End With
        ' Storing the layout file and image index lets OpenData later pick the same layout and
        ' decide whether the saved JPEG still fits it.
        If NowPP IsNot Nothing Then
            OI.PrintXML = NowPP.PPXMLFile
            OI.PrintIndex = NowPP.ImageIndex
        End If
        ' The file name comes from OI.Kensabi, so a record whose date was changed is written under
        ' its new date.
        Dim rBool As Boolean = GlobalRegistry.NXmlClass.SaveXmlClass(System.IO.Path.Combine(gr.GetPatientFolder(KNo), "Clinical\Ortho" & OI.Kensabi.ToString("yyyyMMdd") & ".xml"), OI, GetType(OrthoItem), False, Nothing)
        If rBool = False Then
            Return False
        Else
            ' The old date's XML and JPEG are removed only after the new XML was written
            ' successfully, so a failed save never loses the existing data.
            If OldDate <> Nothing Then
                NFil.FileDelete(System.IO.Path.Combine(gr.GetPatientFolder(KNo), "Clinical\Ortho" & OldDate.ToString("yyyyMMdd") & ".xml"))
                NFil.FileDelete(System.IO.Path.Combine(gr.GetPatientFolder(KNo), "CP\Ortho" & OldDate.ToString("yyyyMMdd") & ".jpg"))
                gr.SetLog("Ortho", KI.KaruteNo, KI.KanjyaMei, OldDate.ToString("yyyyMMdd") & "のデータを移動の為、削除しました", 0, Nothing, "")
            End If
            ' The canvas is saved on every successful save, even when it is hidden for the current
            ' layout.
            Dim PicFile As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "CP\Ortho" & OI.Kensabi.ToString("yyyyMMdd") & ".jpg")
            IC.Save(PicFile)
            gr.SetLog("Ortho", KI.KaruteNo, KI.KanjyaMei, OI.Kensabi & "のデータを保存しました", 0, Nothing, "")
            DataChange = False
            OldDate = Nothing
            ' Refreshes PL and KL so later navigation sees the record just written.
            MakeList()
            Return True
        End If
    End Function

    ''' <summary>
    ''' Any dropdown change counts as an unsaved edit, including changes made by OpenData itself,
    ''' which is why OpenData clears DataChange at its end.
    ''' </summary>
    Private Sub Cmb_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbIshi.SelectionChanged, CmbSochi.SelectionChanged, CmbStage.SelectionChanged, CmbStep1.SelectionChanged, CmbStep2.SelectionChanged, CmbWire1.SelectionChanged, CmbWire2.SelectionChanged
        DataChange = True
    End Sub

    Private Sub Cmb_TextInput(ByVal sender As Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles CmbIshi.TextInput, CmbSochi.TextInput, CmbStage.TextInput, CmbStep1.TextInput, CmbStep2.TextInput, CmbWire1.TextInput, CmbWire2.TextInput
        DataChange = True
    End Sub

    ''' <summary>
    ''' Closing is cancelled when the user cancels the save prompt or the save fails. Otherwise, in
    ''' plus mode, the companion executable beside this program may be started, and the window
    ''' position is stored.
    ''' </summary>
    Private Sub MainWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If CheckAndSave() = False Then
            e.Cancel = True
        Else
            If PlusMode = True Then
                Dim CheckFlg As Boolean
                CheckFlg = CheckTPProcess()
                If CheckFlg = True Then
                    Dim BaseFolder As String
                    BaseFolder = System.IO.Path.GetDirectoryName(System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName)
                    ' Without new PDFs only "/r /k <patient>" is passed. Each PDF saved in this
                    ' session adds /x with its quoted XML path, e.g. two saves give /r /k 123 /x
                    ' "a.xml" /x "b.xml".
                    If TpAllNewFlg = True Then
                        System.Diagnostics.Process.Start(System.IO.Path.Combine(BaseFolder, "DE.exe"), "/r /k " & KI.KaruteNo)
                    Else
                        If TpNewFlg = True Then
                            If sXInfo.Count = 0 Then
                                System.Diagnostics.Process.Start(System.IO.Path.Combine(BaseFolder, "DE.exe"), "/r /k " & KI.KaruteNo)
                            Else
                                Dim Line As String = "/r /k " & KI.KaruteNo
                                For Each a In sXInfo
                                    Line &= " /x " & Chr(34) & a & Chr(34)
                                Next
                                System.Diagnostics.Process.Start(System.IO.Path.Combine(BaseFolder, "DE.exe"), Line)
                            End If
                        End If
                    End If
                End If
            End If
            ' Runs only when the close goes ahead, so a cancelled close does not store the
            ' position.
            WinOpe.SaveWindowPosition()
        End If
    End Sub

    ''' <summary>
    ''' Unsaved edits are settled before OI is replaced. A chosen date with a saved record opens
    ''' that record; any other date starts a blank record for it.
    ''' </summary>
    Private Sub CmdCal_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdCal.Click
        ' KL is assigned before the save prompt, so it reflects the list as it was before a
        ' possible save rebuilds it.
        UI.SelectedList = KL
        If CheckAndSave() = True Then
            UI.Owner = Me
            UI.SelectedDate = tDate.Text
            If UI.ShowCalendar() = True Then
                OI = (From c In PL Where c.Kensabi = UI.SelectedDate).FirstOrDefault
                If OI Is Nothing Then
                    Shinryobi = UI.SelectedDate
                    SetNewData()
                End If
                Call OpenData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick one of the saved dates from a list dialog, after settling unsaved edits.
    ''' </summary>
    Private Sub CmdData_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdData.Click
        If KL.Count = 0 Then
            MessageBox.Show("保存済みデータはありません")
            Exit Sub
        End If
        If CheckAndSave() = True Then
            Dim cc As New WinDateSelect
            cc.Owner = Me
            For Each a In KL
                cc.Add(a)
            Next
            If cc.ShowDialog = True Then
                OI = (From c In PL Where c.Kensabi = cc.SelectedDate).FirstOrDefault
                If OI Is Nothing Then
                    Shinryobi = UI.SelectedDate
                    SetNewData()
                End If
                OpenData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Explicit save; the confirmation animation uses the BG and BD resources and the value 500.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdSave.Click
        If DataSave() = True Then
            UI.ShowSave(Me.FindResource("BG"), Me.FindResource("BD"), Me, 500)
        Else
            MessageBox.Show("保存に失敗しました")
        End If
    End Sub

    ''' <summary>
    ''' Copy-previous: fills the displayed date with the contents of the most recent earlier record,
    ''' but only when no record exists yet for the displayed date.
    ''' </summary>
    Private Sub CmdRef_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdRef.Click
        If KL.Count = 0 Then
            MessageBox.Show("保存済みデータはありません")
            Exit Sub
        End If
        If CheckAndSave() = True Then
            MakeList()
            ' MakeList runs first because CheckAndSave may just have saved the displayed date,
            ' which must then count as existing.
            Dim TmpOI As OrthoItem = (From c In PL Where c.Kensabi = tDate.Text Order By c.Kensabi Descending).FirstOrDefault
            If TmpOI IsNot Nothing Then
                MessageBox.Show("検査データが既に存在します")
                Exit Sub
            End If
            ' Comparing with tDate.Text relies on the text converting to a date; with no earlier
            ' record nothing happens.
            Dim TmpOI2 As OrthoItem = (From c In PL Where c.Kensabi < tDate.Text Order By c.Kensabi Descending).FirstOrDefault
            If TmpOI2 IsNot Nothing Then
                Dim OIFile As String = NFil.GetFullPath(gr.GetPatientFolder(KNo), "Clinical\Ortho" & TmpOI2.Kensabi.ToString("yyyyMMdd") & ".xml")
                ' Reloading from disk gives a separate object, so editing it does not change the
                ' cached copy in PL.
                OI = GlobalRegistry.NXmlClass.LoadXmlClass(OIFile, GetType(OrthoItem))
                If OI.Chk Is Nothing Then OI.Chk = New List(Of OrthoClinicalItem)
                If OI.Diagnosis Is Nothing Then OI.Diagnosis = New OrthoDiagnosisItem
                ' Restamping the copy with the displayed date and setting DataChange makes the
                ' next save write it as a new record for that date.
                OI.Kensabi = tDate.Text
                Call OpenData()
                DataChange = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the current record to another date that has no saved record. Files are not renamed
    ''' here; DataSave writes under the new date and then removes the old ones.
    ''' </summary>
    Private Sub CmdDateChange_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdDateChange.Click
        UI.SelectedList = KL
        UI.Owner = Me
        UI.SelectedDate = tDate.Text
        If UI.ShowCalendar() = True Then
            If (From c In KL Where c = UI.SelectedDate).FirstOrDefault = Nothing Then
                ' Only the first original date is kept. Moving a record from A to B and then to C
                ' still leaves OldDate at A, so the file saved under A is the one removed.
                If OldDate = Nothing Then OldDate = tDate.Text
                tDate.Text = UI.SelectedDate
                OI.Kensabi = UI.SelectedDate
                DataChange = True
            Else
                MessageBox.Show("検査データが既に存在します")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes both files of the displayed date, logs it, and then shows today's record, or a new
    ''' one, with no unsaved changes.
    ''' </summary>
    Private Sub CmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdDelete.Click
        If MessageBox.Show("削除してもよろしいですか", "", MessageBoxButton.YesNo) <> MessageBoxResult.No Then
            NFil.FileDelete(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "CP\Ortho" & OI.Kensabi.ToString("yyyyMMdd") & ".jpg"))
            NFil.FileDelete(System.IO.Path.Combine(gr.GetPatientFolder(KNo), "Clinical\Ortho" & OI.Kensabi.ToString("yyyyMMdd") & ".xml"))
            gr.SetLog("Ortho", KI.KaruteNo, KI.KanjyaMei, OI.Kensabi.ToString("yyyyMMdd") & "のデータを削除しました", 0, Nothing, "")
            MakeList()
            Shinryobi = Today
            OI = (From c In PL Where c.Kensabi = Shinryobi).FirstOrDefault
            If OI Is Nothing Then
                SetNewData()
            End If
            Call OpenData()
            DataChange = False
        End If
    End Sub
    ''' <summary>
    ''' Pushes a nested dispatcher frame and queues a Background-priority callback that ends it.
    ''' Work already queued at higher priority, such as rendering, runs before control returns.
    ''' </summary>
    Private Sub DoEvents()
        Try
            Dim frame As New DispatcherFrame()

            Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New DispatcherOperationCallback(AddressOf ExitFrames), frame)

            Dispatcher.PushFrame(frame)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Setting Continue to False makes Dispatcher.PushFrame in DoEvents return.
    ''' </summary>
    Private Function ExitFrames(ByVal f As Object) As Object

        CType(f, DispatcherFrame).Continue = False

        Return Nothing

    End Function

    ''' <summary>
    ''' Without a layout the user must choose one first, or printing is abandoned. A closed preview
    ''' panel is opened so a current PDF is loaded before the print dialog appears.
    ''' </summary>
    Private Sub CmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdPrint.Click
        If NowPP Is Nothing Then
            Dim gWin As New WinLayout(gr, BS, GetType(OrthoPrint), "Ortho")
            gWin.Owner = Me
            If gWin.ShowDialog = True Then
                NowPP = gWin.SelectedItem
                Call Preview()
            Else
                Exit Sub
            End If
        End If

        If DockPic.ActualWidth = 30 Then
            Call PreviewWindow()
        End If
        Dim PrinterSet As New PrinterSetting

        ' The printer is switched for this print and restored in Finally, even when printing
        ' throws.
        PrinterSet.SetTPPrinter()
        Try
            PdfV.PrintWithDialog()
        Finally
            PrinterSet.SetDefPrinter()
        End Try
    End Sub

    Private Sub CmdClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    Private Sub CmdPicWinOpen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdPicWinOpen.Click
        Call PreviewWindow()
    End Sub
    ''' <summary>
    ''' A panel width of exactly 30 is treated as closed. The "sbs" storyboard runs and the PDF is
    ''' rebuilt; any other width runs "sbe" without rebuilding.
    ''' </summary>
    Private Sub PreviewWindow()
        If DockPic.ActualWidth = 30 Then
            CType(Me.FindResource("sbs"), Storyboard).Begin()
            Call Preview()
        Else
            CType(Me.FindResource("sbe"), Storyboard).Begin()
        End If
    End Sub
    ''' <summary>
    ''' Each click moves the canvas mode one step. Select goes to Ink and Ink goes to GestureOnly.
    ''' From GestureOnly only TextMode is set. None goes to EraseByPoint, and any other mode goes to
    ''' Select. The icon is updated to match.
    ''' </summary>
    Private Sub CmdEdit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdEdit.Click
        Dim Pic As Image = CmdEdit.Content
        If IC.Mode = InkCanvasEditingMode.Select Then
            IC.Mode = InkCanvasEditingMode.Ink
            Pic.Source = Me.FindResource("EditFreeline")
        ElseIf IC.Mode = InkCanvasEditingMode.Ink Then
            IC.Mode = InkCanvasEditingMode.GestureOnly
            Pic.Source = Me.FindResource("EditGesture")
        ElseIf IC.Mode = InkCanvasEditingMode.GestureOnly Then
            IC.TextMode = True
            Pic.Source = Me.FindResource("EditText")
        ElseIf IC.Mode = InkCanvasEditingMode.None Then
            IC.Mode = InkCanvasEditingMode.EraseByPoint
            Pic.Source = Me.FindResource("EditErase")
        Else
            IC.Mode = InkCanvasEditingMode.Select
            Pic.Source = Me.FindResource("EditSelect")
        End If
    End Sub

    ''' <summary>
    ''' Pen width cycles 1, 2, 3, 1; any other width restarts at 1.
    ''' </summary>
    Private Sub CmdLine_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdLine.Click
        Dim Pic As Image = CmdLine.Content
        Dim PenWidth As Integer = IC.PenWidth
        Select Case PenWidth
            Case 1
                IC.PenWidth = 2
                Pic.Source = Me.FindResource("Line2")
            Case 2
                IC.PenWidth = 3
                Pic.Source = Me.FindResource("Line3")
            Case 3
                IC.PenWidth = 1
                Pic.Source = Me.FindResource("Line1")
            Case Else
                IC.PenWidth = 1
                Pic.Source = Me.FindResource("Line1")
        End Select
    End Sub

    ''' <summary>
    ''' Text size cycles 15, 25, 35, 15; any other size restarts at 15.
    ''' </summary>
    Private Sub CmdFontSize_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdFontSize.Click
        Dim Pic As Image = CmdFontSize.Content
        Dim FontSize As Integer = IC.TextFontSize
        Select Case FontSize
            Case 15
                IC.TextFontSize = 25
                Pic.Source = Me.FindResource("TextM")
            Case 25
                IC.TextFontSize = 35
                Pic.Source = Me.FindResource("TextL")
            Case 35
                IC.TextFontSize = 15
                Pic.Source = Me.FindResource("TextS")
            Case Else
                IC.TextFontSize = 15
                Pic.Source = Me.FindResource("TextS")
        End Select
    End Sub

    ''' <summary>
    ''' Black switches to red and any other colour to black, so the pen is always one of the two.
    ''' </summary>
    Private Sub CmdColor_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdColor.Click
        Dim Pic As Image = CmdColor.Content
        Dim PenColor As System.Windows.Media.Color = IC.PenColor
        If PenColor = Windows.Media.Colors.Black Then
            IC.PenColor = Windows.Media.Colors.Red
            Pic.Source = Me.FindResource("CRed")
        Else
            IC.PenColor = Windows.Media.Colors.Black
            Pic.Source = Me.FindResource("CBlack")
        End If
    End Sub

    Private Sub CmdICDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdICDelete.Click
        IC.DeleteElements()
    End Sub
    ''' <summary>
    ''' Age in whole years plus leftover months, used for the #AGE# placeholder.
    ''' </summary>
    Private Class AgeItem
        Public Year As Integer
        Public Month As Integer
    End Class
    ''' <summary>
    ''' DateDiff with DateInterval.Year only counts calendar years, so a year is subtracted when
    ''' this year's birthday is still ahead. For a birth on the 20th of month 5 and today the 10th
    ''' of month 3 with a year difference of 14, the result is Year 13 and Month 3-5-1+12 = 9. A
    ''' birth date of Nothing gives 0 and 0.
    ''' </summary>
    Private Function GetAge2(ByVal Birth As Date) As AgeItem
        Dim Ret As New AgeItem
        If Birth <> Nothing Then
            If Birth.Month = Today.Month Then
                If Today.Day >= Birth.Day Then
                    Ret.Year = DateDiff(DateInterval.Year, Birth, Today)
                    Ret.Month = 0
                Else
                    Ret.Year = DateDiff(DateInterval.Year, Birth, Today) - 1
                    Ret.Month = 11
                End If
            ElseIf Today.Month > Birth.Month Then
                Ret.Year = DateDiff(DateInterval.Year, Birth, Today)
                If Today.Day >= Birth.Day Then
                    Ret.Month = Today.Month - Birth.Month
                Else
                    Ret.Month = Today.Month - Birth.Month - 1
                End If
            Else
                Ret.Year = DateDiff(DateInterval.Year, Birth, Today) - 1
                If Today.Day >= Birth.Day Then
                    Ret.Month = Today.Month - Birth.Month + 12
                Else
                    Ret.Month = Today.Month - Birth.Month - 1 + 12
                End If
            End If
        Else
            Ret.Year = 0
            Ret.Month = 0
        End If
        Return Ret
    End Function

    ''' <summary>
    ''' Builds the preview PDF from the first page of the layout's template, the canvas image and
    ''' each layout text item with its placeholders filled in. The file is written to the user's
    ''' Documents folder and loaded into the viewer; any failure outside the per-item loop shows one
    ''' error message.
    ''' </summary>
    Private Sub Preview()
        Try
            Dim NowEx As OrthoPrint = NowPP

            If NowEx IsNot Nothing Then
                Dim doc As New PDFDocument

                doc.SerialNumber = "YOUR_PDF4NET_SERIAL_NUMBER"
                Dim SrcFile As O2S.Components.PDF4NET.PDFFile.PDFFile = Nothing
                SrcFile = O2S.Components.PDF4NET.PDFFile.PDFFile.FromFile(NowEx.PDFPath)
                doc.Pages.Add(SrcFile.ExtractPage(0))
                Dim PageCanvas As PDFCanvas = doc.Pages(0).Canvas
                ' The canvas image is drawn only while the canvas is visible and the layout
                ' defines a picture rectangle, scaled to fit it with aspect ratio kept.
                If (IC.Visibility = Windows.Visibility.Visible And NowEx.Pic IsNot Nothing) Then
                    Dim img As New PDFImage(IC.GetImage)
                    PageCanvas.DrawImage(img, NowEx.Pic.X, NowEx.Pic.Y, NowEx.Pic.W, NowEx.Pic.H, 0, PDFKeepAspectRatio.All)
                End If
                ' One options object is reused for all items; SetAlign and KeepWhiteSpaces are set
                ' again for each item before drawing.
                Dim fto As New PDFTextFormatOptions
                fto.BreakLongWords = True
                Dim IinData As IINInfo = gr.GetIinInfo
                If Not NowPP.Others Is Nothing Then
                    For i As Integer = 0 To NowPP.Others.Count - 1
                        ' Each text item has its own Try, so one item that fails to format or draw
                        ' is skipped without stopping the others.
                        Try
                            Dim s As String = NowPP.Others(i).StringFormat
                            If KI IsNot Nothing Then
                                Call ReplaceText(s, "#KNO#", KI.KaruteNo)
                                Call ReplaceText(s, "#KMEI#", KI.KanjyaMei)
                                Call ReplaceText(s, "#JYUSYO#", KI.J1 & KI.J2 & KI.J3 & KI.J4)
                                If s.IndexOf("#AGE#") > -1 Then
                                    Dim t2 As AgeItem = GetAge2(KI.Tanjyobi)
                                    Call ReplaceText(s, "#AGE#", t2.Year & "年" & t2.Month & "ヶ月")
                                End If
                            Else
                                Call ReplaceText(s, "#KNO#", "")
                                Call ReplaceText(s, "#KMEI#", "")
                                Call ReplaceText(s, "#JYUSYO#", "")
                                Call ReplaceText(s, "#AGE#", "")
                            End If
                            Call ReplaceText(s, "#IMEI#", IinData.Name)
                            Call ReplaceText(s, "#IJ1#", IinData.J1)
                            Call ReplaceText(s, "#IJ2#", IinData.J2)
                            Call ReplaceText(s, "#ITEL#", IinData.TEL)
                            Call ReplaceText(s, "#IMAIL#", IinData.Mail)
                            Call ReplaceText(s, "#IURL#", IinData.URL)
                            Call ReplaceText(s, "#IOTHER1#", IinData.Other1)
                            Call ReplaceText(s, "#IOTHER2#", IinData.Other2)
                            ' Date, birth date and sex are only read when their placeholder is
                            ' present, so #BIRTH# and #SEX# need KI even though the patient block
                            ' above tests it.
                            If s.IndexOf("#DATE#") > -1 Then Call ReplaceText(s, "#DATE#", CDate(tDate.Text).ToString("yyyy年M月d日"))
                            If s.IndexOf("#BIRTH#") > -1 Then Call ReplaceText(s, "#BIRTH#", KI.Tanjyobi.ToString("yyyy年M月d日") & "　生")
                            If s.IndexOf("#SEX#") > -1 Then Call ReplaceText(s, "#SEX#", KI.SexName)
                            Call ReplaceText(s, "#COMMENT#", CmbComment.Text)
                            ' For steps and wires, an empty dropdown blanks the whole item text
                            ' rather than only the placeholder, so a label written around it
                            ' disappears too.
                            If s.IndexOf("#STEP1#") > -1 Then
                                If CmbStep1.Text = "" Then
                                    s = ""
                                Else
                                    Call ReplaceText(s, "#STEP1#", CmbStep1.Text)
                                End If
                            End If
                            If s.IndexOf("#STEP2#") > -1 Then
                                If CmbStep2.Text = "" Then
                                    s = ""
                                Else
                                    Call ReplaceText(s, "#STEP2#", CmbStep2.Text)
                                End If
                            End If
                            If s.IndexOf("#WIRE1#") > -1 Then
                                If CmbWire1.Text = "" Then
                                    s = ""
                                Else
                                    Call ReplaceText(s, "#WIRE1#", CmbWire1.Text)
                                End If
                            End If
                            If s.IndexOf("#WIRE2#") > -1 Then
                                If CmbWire2.Text = "" Then
                                    s = ""
                                Else
                                    Call ReplaceText(s, "#WIRE2#", CmbWire2.Text)
                                End If
                            End If
                            Call ReplaceText(s, "#STAGE#", CmbStage.Text)
                            Call ReplaceText(s, "#TANTO1#", CmbIshi.Text)
                            Call ReplaceText(s, "#SOCHI#", CmbSochi.Text)
                            Call ReplaceText(s, "#GENIN#", tGenin.Text)
                            Call ReplaceText(s, "#CHIRYO#", tChiryo.Text)
                            Call ReplaceText(s, "#GENSYO#", tGensyo.Text)
                            Call ReplaceText(s, "#KIKAN#", tKikan.Text)
                            ' #GEKA# and #KYOSEI# replace the entire text with a fixed phrase when
                            ' checked, or with nothing when unchecked; any other words in that
                            ' item are dropped.
                            If s.IndexOf("#GEKA#") > -1 Then
                                If ChkGeka.IsChecked = True Then
                                    s = "要します"
                                Else
                                    s = ""
                                End If
                            End If
                            If s.IndexOf("#KYOSEI#") > -1 Then
                                If ChkKyosei.IsChecked = True Then
                                    s = "要します"
                                Else
                                    s = ""
                                End If
                            End If
                            If s.IndexOf("#SYOGAI#") > -1 Then
                                If RbSyogaiYes.IsChecked = True Then
                                    Call ReplaceText(s, "#SYOGAI#", "該当します。")
                                Else
                                    Call ReplaceText(s, "#SYOGAI#", "該当しません。")
                                End If
                            End If


                            ' Check-box placeholders use the key without padding: the box named
                            ' C05 fills #C5#. Values come from OI.Chk rather than the box itself,
                            ' so edits appear only after DataSave has copied them.
                            Dim obj As Object
                            Dim CBox As CheckBox
                            For Each obj In GrdPlan.Children
                                If TypeOf obj Is CheckBox Then
                                    CBox = obj
                                    Dim ClinKey As Integer = CInt(CBox.Name.Substring(1, 2))
                                    If s.IndexOf("#C" & ClinKey & "#") > -1 Then
                                        Dim CI As OrthoClinicalItem = (From c In OI.Chk Where c.Key = ClinKey).FirstOrDefault
                                        If CI Is Nothing Then
                                            Call ReplaceText(s, "#C" & ClinKey & "#", "□")
                                        Else
                                            If CI.Value = True Then
                                                Call ReplaceText(s, "#C" & ClinKey & "#", "☑")
                                            Else
                                                Call ReplaceText(s, "#C" & ClinKey & "#", "□")
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                            ' The font is created from the item's family and size and released at
                            ' End Using, including when Continue For skips the item.
                            Using cf As System.Drawing.Font = New System.Drawing.Font(NowPP.Others(i).FontFamily, NowPP.Others(i).FontSize)
                            Dim ff As TrueTypeFont = New TrueTypeFont(cf, True, True)
                            fto = SetAlign(NowPP.Others(i).Position, fto)
                            fto.KeepWhiteSpaces = True
                            Dim TextBrush As PDFBrush
                            ' The colour is parsed as an HTML colour string, e.g. "#FF0000" gives
                            ' red; an empty value gives black.
                            If Not String.IsNullOrEmpty(NowPP.Others(i).Color) Then
                                Dim c As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(NowPP.Others(i).Color)
                                Dim RgbColor As New PDFRgbColor(c)
                                ' create a brush from the color
                                TextBrush = New PDFBrush(RgbColor)
                            Else
                                TextBrush = New PDFBrush(New PDFRgbColor(0, 0, 0))
                            End If
                            ' Items whose text ended up empty, for example through the blanking
                            ' rules above, are not drawn.
                            If s = Nothing Then Continue For
                            If s = "" Then Continue For
                            PageCanvas.DrawTextBox(s, ff, TextBrush, NowPP.Others(i).Print.X, NowPP.Others(i).Print.Y, NowPP.Others(i).Print.W, NowPP.Others(i).Print.H, fto)
                            End Using
                        Catch ex As Exception

                        End Try
                    Next
                End If
                Dim FolderN As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Tatsujin6\Ortho")
                If Directory.Exists(FolderN) = False Then
                    Directory.CreateDirectory(FolderN)
                End If
                ' Each preview gets a new file named by the current time to the second, e.g.
                ' 20240510143005.pdf.
                FolderN = IO.Path.Combine(FolderN, Now.ToString("yyyyMMddHHmmss") & ".pdf")
                doc.Save(FolderN)
                PdfV.LoadFile(FolderN)
                doc.Dispose()
            End If
        Catch ex As Exception
            MessageBox.Show("エラーが発生し、印刷プレビューを作成できませんでした")
        End Try
    End Sub
    ''' <summary>
    ''' Replaces every occurrence of dis in s with tar. An empty or Nothing s is left untouched,
    ''' which keeps blanked items from being refilled.
    ''' </summary>
    Private Sub ReplaceText(ByRef s As String, ByVal dis As String, ByVal tar As String)
        If Not String.IsNullOrEmpty(s) Then
            If s.IndexOf(dis) > -1 Then
                s = Replace(s, dis, tar)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Files the PDF shown in the viewer into the patient's PDF folder with a JPEG rendering and an
    ''' XML description. The window is disabled meanwhile and re-enabled on every exit path.
    ''' </summary>
    Private Sub CmdPDFSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdPDFSave.Click
        Me.IsEnabled = False
        If PdfV.FileName <> "" Then
            If KI IsNot Nothing Then
                Dim FName As String = IO.Path.GetFileName(PdfV.FileName)
                Dim SFName As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & FName)
                Dim ImgXML As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & System.IO.Path.GetFileNameWithoutExtension(FName) & ".xml")
                Dim ImgerImg As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & System.IO.Path.GetFileNameWithoutExtension(FName) & ".jpg")
                ' The PDF folder is created on demand; if that fails or the copy fails, nothing is
                ' recorded.
                If NFil.FileExt(IO.Path.GetDirectoryName(SFName)) = False Then
                    Try
                        Directory.CreateDirectory(IO.Path.GetDirectoryName(SFName))
                    Catch ex As Exception
                        MessageBox.Show("フォルダを作成できませんでした")
                        Me.IsEnabled = True
                        Exit Sub
                    End Try
                End If
                ' The description is dated today, not the record date, and uses the PDF file name
                ' as both its ID and its source.
                Dim LI As New ImageInfomation
                LI.ExeID = ExeIDEnum.Zairyo_PDF
                LI.ID = FName
                LI.ImageDate = CDate(Today.ToString("yyyy/MM/dd"))
                LI.ImageType = ImageTypeEnum.zDocuments
                LI.SourceFile = FName
                LI.KNo = KI.KaruteNo
                Try
                    System.IO.File.Copy(PdfV.FileName, SFName, True)
                Catch ex As Exception
                    MessageBox.Show("ファイルをコピーできませんでした")
                    Me.IsEnabled = True
                    Exit Sub
                End Try
                ' A failed JPEG rendering is ignored, so the PDF and its description are still
                ' recorded.
                Try
                    Dim rr As New Bytescout.PDFRenderer.RasterRenderer("YOUR_REGISTRATION_NAME", "YOUR_REGISTRATION_KEY")
                    rr.LoadDocumentFromFile(SFName)
                    rr.Save(ImgerImg, Bytescout.PDFRenderer.RasterImageFormat.JPEG, 0, -1, 500)
                Catch ex As Exception

                End Try
                GlobalRegistry.NXmlClass.SaveXmlClass(ImgXML, LI, GetType(ImageInfomation), False, gr)
                ' Recording the XML path and setting TpNewFlg makes the close handler pass this
                ' file to the companion executable in plus mode.
                sXInfo.Add(ImgXML)
                TpNewFlg = True
                UI.ShowSave(Me.FindResource("BG"), Me.FindResource("BD"), Me, 500)
            End If
        End If
        Me.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Returns True when the caller may discard the current state: nothing changed, the user chose
    ''' No, or the save succeeded. Returns False on Cancel or on a failed save.
    ''' </summary>
    Private Function CheckAndSave() As Boolean
        If DataChange = False Then
            Return True
        Else
            Dim rr As MessageBoxResult = MessageBox.Show("保存しますか", "", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
            Select Case rr
                Case Windows.MessageBoxResult.Cancel
                    Return False
                Case Windows.MessageBoxResult.Yes
                    If DataSave() = False Then
                        Return False
                    Else
                        Return True
                    End If
                Case Windows.MessageBoxResult.No
                    Return True
                Case Else
                    Return True
            End Select

        End If

    End Function

    Private Sub CmdCClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdCClose.Click
        GrdC.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub CmdDClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdDClose.Click
        GrdD.Visibility = Windows.Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Applies a newly chosen layout. Index 0 hides the canvas. A layout using the record's stored
    ''' image index keeps the current drawing, and any other index resets to the default background.
    ''' The preview is then rebuilt after the timer delay.
    ''' </summary>
    Private Sub CmdLayout_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdLayout.Click
        Dim gWin As New WinLayout(gr, BS, GetType(OrthoPrint), "Ortho")
        gWin.Owner = Me
        If gWin.ShowDialog = True Then
            NowPP = gWin.SelectedItem
            If NowPP.ImageIndex = 0 Then
                Call ChangeVisible(Visibility.Collapsed)
            Else
                If NowPP.ImageIndex = OI.PrintIndex Then
                    Call ChangeVisible(Visibility.Visible)
                Else
                    Call SetDefaultImage(NowPP.ImageIndex)
                    Call ChangeVisible(Visibility.Visible)
                End If
            End If
            Tim.Start()
        End If
    End Sub
    ''' <summary>
    ''' The canvas and its tool buttons are always shown or hidden together; Preview checks this
    ''' visibility before drawing the canvas.
    ''' </summary>
    Private Sub ChangeVisible(ByVal Bool As Visibility)
        IC.Visibility = Bool
        CmdEdit.Visibility = Bool
        CmdLine.Visibility = Bool
        CmdColor.Visibility = Bool
        CmdFontSize.Visibility = Bool
        CmdICDelete.Visibility = Bool
    End Sub
    ''' <summary>
    ''' On screens wider than 1599 device pixels the preview panel starts open at width 950 and is
    ''' filled at once.
    ''' </summary>
    Private Sub MainWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Call WinOpe.LoadWindowPosition()
        If WpfScreen.GetScreenFrom(Me).DeviceBounds.Width > 1599 Then
            DockPic.Width = 950
            Call Preview()
        End If
    End Sub

    ''' <summary>
    ''' Saves first so check-box values reach OI.Chk and then rebuilds the preview, even when the
    ''' save fails.
    ''' </summary>
    Private Sub CmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdRefresh.Click
        If NowPP IsNot Nothing Then
            DataSave()
            Call Preview()
        End If
    End Sub

    Private Sub CmdPlan_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdPlan.Click
        GrdC.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub CmdDiagnosis_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdDiagnosis.Click
        GrdD.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' Stopping first makes each Start produce exactly one preview rebuild.
    ''' </summary>
    Private Sub Tim_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tim.Tick
        Tim.Stop()
        If NowPP IsNot Nothing Then
            Call Preview()
        End If
    End Sub
End Class
