' Edits one dated record per patient, stored as an XML file per date in the patient's Clinical
' folder, with a matching sketch image in the CP folder. The constructor reads the patient and
' date from the command line, fills the combos from master lists and loads or creates the record.
' OpenData pushes the record into the controls, and DataSave writes it back. MakeList keeps PL and
' KL in step with the disk and runs again after every save and delete. Edits set DataChange, and
' CheckAndSave guards every navigation and the close. Preview fills the chosen layout's PDF
' template for printing, for saving into the patient's PDF folder and, in PlusMode, for handing on
' to DE.exe on close.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.PDFFile
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Shapes
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports Bytescout.PDFRenderer
Imports System.Windows.Threading

Partial Public Class MainWindow

  ''' <summary>
  ''' Created first in the constructor; supplies the folders, patient lookup, license check and log
  ''' writing that the rest of the window uses.
  ''' </summary>
  Dim gr As GlobalRegistry
  Dim BS As BaseSettingInfo
  Dim UI As UIHelper
  ''' <summary>
  ''' Patient number from the -c argument. The process ends when it is missing, so every later
  ''' method can rely on it being set.
  ''' </summary>
  Dim KNo As String
  Dim WinOpe As WindowOperation
  ''' <summary>
  ''' Date from the -d argument, or Today when none is given. It is also the date that SetNewData
  ''' gives a new record.
  ''' </summary>
  Dim Shinryobi As Date = Nothing
  ''' <summary>
  ''' Every record that MakeList loaded from the Clinical folder. Navigation looks dates up here, so
  ''' it must be rebuilt after the disk changes.
  ''' </summary>
  Dim PL As New List(Of OrthoItem)
  Dim OI As OrthoItem
  Dim KI As KanjyaItem
  ''' <summary>
  ''' Dates of PL, newest first. The calendar and the date-select dialog use them to mark or offer
  ''' the saved dates.
  ''' </summary>
  Dim KL As New List(Of Date)
  ''' <summary>
  ''' The date the open record had before the first date change; Nothing means no move is pending.
  ''' DataSave and OpenData clear it.
  ''' </summary>
  Dim OldDate As Date


  ''' <summary>
  ''' Paths of the info XML files written by CmdPDFSave_Click. On close they are passed to DE.exe,
  ''' each after a /x switch.
  ''' </summary>
  Public sXInfo As New List(Of String)
  Public TpNewFlg As Boolean = False
  ''' <summary>
  ''' Set by every successful DataSave. On close it takes precedence over TpNewFlg and launches
  ''' DE.exe without any /x list.
  ''' </summary>
  Dim TpAllNewFlg As Boolean = False

  ''' <summary>
  ''' Set by -p. DE.exe is started on close only in this mode.
  ''' </summary>
  Dim PlusMode As Boolean = False
  Dim IInfo As IINInfo
  ''' <summary>
  ''' True once any control has been edited since the last load or save. CheckAndSave reads it
  ''' together with IC.DataChange.
  ''' </summary>
  Dim DataChange As Boolean
  ''' <summary>
  ''' Stays Nothing until a layout file is read in OpenData or picked through WinLayout. Preview
  ''' does nothing without it, and CmdPrint asks for one.
  ''' </summary>
  Dim NowPP As OrthoPrint  ' Printing layout.
  ''' <summary>
  ''' One-shot delay before Preview after a layout change; Tim_Tick stops it first, so each Start
  ''' yields one preview.
  ''' </summary>
  Friend WithEvents Tim As New System.Windows.Threading.DispatcherTimer


  ''' <summary>
  ''' Rebuilds PL and KL from the ORTHO*.xml files. A file that loads as Nothing is skipped. Missing
  ''' Chk and Diagnosis parts are replaced with empty ones, so later loops over them never meet
  ''' Nothing. Without a Clinical folder both lists end up empty.
  ''' </summary>
  Sub MakeList()
    Dim ClinicalDir As System.IO.DirectoryInfo
    ClinicalDir = New System.IO.DirectoryInfo(System.IO.Path.Combine(gr.GetPatientFolder(KNo), "Clinical"))
    PL.Clear()

    If ClinicalDir.Exists Then
      Dim ff As System.IO.FileInfo()
      ff = ClinicalDir.GetFiles("ORTHO*.xml")
      For Each f In ff
        Dim PI As OrthoItem
        PI = CType(GlobalRegistry.NXmlClass.LoadXmlClass(f.FullName, GetType(OrthoItem)), OrthoItem)
        If PI IsNot Nothing Then
          If PI.Chk Is Nothing Then PI.Chk = New List(Of OrthoClinicalItem)
          If PI.Diagnosis Is Nothing Then PI.Diagnosis = New OrthoDiagnosisItem
          PL.Add(PI)
        End If
      Next
    End If
    ' KL is cleared and refilled rather than replaced, so callers holding this same list object,
    ' such as UI.SelectedList, see the new dates.
    KL.Clear()
    Dim SortedList = PL.OrderByDescending(Function(c) c.Kensabi)
    For Each p In SortedList
      KL.Add(p.Kensabi)
    Next
  End Sub
  ''' <summary>
  ''' The order matters: settings and license checks end the process before anything is shown. The
  ''' patient must exist before folders and header text are built. The combos are filled before
  ''' OpenData sets their text, and MakeList runs before the record is loaded.
  ''' </summary>
  Public Sub New()
    gr = New GlobalRegistry(False, True, False, False)
    BS = gr.BS
    UI = New UIHelper(gr, BS)
    ' この呼び出しはデザイナーで必要です。
    InitializeComponent()
    WinOpe = New WindowOperation(Me, "Ortho")

    ' Canvas settings are applied before any image or mode is set by OpenData.
    IC.PenWidthAdjust = 3
    IC.TextFontLockMode = True
    IC.Owner = Me
    Tim.Interval = TimeSpan.FromSeconds(0.5)
    ' Text typed anywhere in the record (comment, diagnosis) and ticks of the checklist and the
    ' diagnosis mark it changed, as the combos do; OpenData clears the mark after filling them.
    MainGrid.AddHandler(Primitives.TextBoxBase.TextChangedEvent, New TextChangedEventHandler(Sub() DataChange = True))
    MainGrid.AddHandler(Primitives.ToggleButton.CheckedEvent, New RoutedEventHandler(Sub() DataChange = True))
    MainGrid.AddHandler(Primitives.ToggleButton.UncheckedEvent, New RoutedEventHandler(Sub() DataChange = True))


    ' Missing base settings, a failed license check, a missing patient number or an unknown
    ' patient each end the whole process after a message.
    If BS Is Nothing Then
      MessageBox.Show("初期設定を読めませんでした。" & vbCrLf &
                      "初期設定が終わっていないかデータフォルダにアクセスできません") : System.Environment.Exit(0)
    End If

    If gr.CheckLicense(IInfo) = False Then
      MessageBox.Show("ライセンス登録を行ってください") : System.Environment.Exit(0)
    End If

    Dim arg As String = ""

    'コマンドライン引数を配列で取得する
    Dim cmds As String() = Environment.GetCommandLineArgs()

    ' Each argument is lowercased before matching, so "-C" works like "-c". The value after -c or
    ' -d is read unchanged and is then also checked as an argument. It matches no case unless it
    ' is itself a switch. Example: "-C 1234 -p" gives KNo "1234" and PlusMode True.
    If cmds.Length > 1 Then
      For i As Integer = 1 To cmds.Length - 1
        arg = StrConv(cmds(i), VbStrConv.Lowercase)

        '引数で場合分けする
        Select Case arg
          Case "-c", "/c"
            '-cか/cが指定された時
            If cmds.Length > i + 1 Then
              KNo = cmds(i + 1)
            End If
          Case "-d", "/d"
            If cmds.Length > i + 1 Then
              ' CDate raises an exception for text that is not a date, and the constructor does
              ' not catch it here.
              Shinryobi = CDate(cmds(i + 1))
            End If
          Case "-p", "/p"
            PlusMode = True
          Case Else
        End Select
      Next
    End If

    ' KNo is Nothing when -c was absent, and in Visual Basic Nothing compares equal to "", so both
    ' cases stop here.
    If KNo = "" Then
      MessageBox.Show("患者が指定されていません") : System.Environment.Exit(0)
    End If
    KI = gr.GetKanjya(KNo, False)
    ' A patient whose name comes back empty is treated as not registered.
    If KI.KanjyaMei = "" Then
      MessageBox.Show("この患者は登録されていません") : System.Environment.Exit(0)
    End If

    ' CP holds the sketch images and Clinical holds the record XML, as DataSave shows. Failure to
    ' create either folder is ignored here.
    If Not NFol.FolderExt(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "CP")) Then
      Try
        System.IO.Directory.CreateDirectory(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "CP"))
      Catch ex As Exception

      End Try
    End If
    If Not NFol.FolderExt(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "Clinical")) Then
      Try
        System.IO.Directory.CreateDirectory(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "Clinical"))
      Catch ex As Exception

      End Try
    End If

        ' Age and birth date are appended only when a birth date is set.
        tKanjya.Text = KI.KaruteNo & " " & KI.KanjyaMei & " " & KI.SexName & " "
    If Not KI.Tanjyobi = Nothing Then
      With tKanjya
        .Text &= KI.Nenrei & "才(" & KI.Tanjyobi.ToString("yyyy/MM/dd") & ")"
      End With
    End If

    ' Four cases: both staff names, only the doctor, only the hygienist, or neither, which clears
    ' the line.
    If KI.TantoIshi <> "" And KI.TantoEiseishi <> "" Then
      tTanto.Text = "担当Dr:" & KI.TantoIshi & " / 担当DH:" & KI.TantoEiseishi
    ElseIf KI.TantoIshi <> "" Then
      tTanto.Text = "担当Dr:" & KI.TantoIshi
    ElseIf KI.TantoEiseishi <> "" Then
      tTanto.Text = "担当DH:" & KI.TantoEiseishi
    Else
      tTanto.Text = ""
    End If
    Functions.SetTantoCmb(BS, CmbIshi, TantosyaEnum.Dr, True)


    'コメント設定

    Dim BL As List(Of BikoMasterItem)
    Dim B As BikoMasterItem

    BL = New List(Of BikoMasterItem)

    ' Each combo starts with an empty item so a blank choice stays possible. When its master file
    ' is missing, the blank is its only item.
    CmbSochi.Items.Add("")
    If NFil.FileExt(gr.GetBaseFolder(), "Master\OrthoSochiMeisyo.xml") Then
      BL = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\OrthoSochiMeisyo.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
    Else
      BL = Nothing
    End If
    If BL IsNot Nothing Then
      For Each B In BL
        CmbSochi.Items.Add(B.Meisyo)
      Next
    End If


    CmbStage.Items.Add("")
    If NFil.FileExt(gr.GetBaseFolder(), "Master\OrthoStageMeisyo.xml") Then
      BL = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\OrthoStageMeisyo.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
    Else
      BL = Nothing
    End If
    If BL IsNot Nothing Then
      For Each B In BL
        CmbStage.Items.Add(B.Meisyo)
      Next
    End If
    CmbComment.Items.Add("")
    If NFil.FileExt(gr.GetBaseFolder(), "Master\OrthoComment.xml") Then
      BL = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\OrthoComment.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
    Else
      BL = Nothing
    End If
    If BL IsNot Nothing Then
      For Each B In BL
        CmbComment.Items.Add(B.Meisyo)
      Next
    End If
    ' One step list feeds both step combos, and below one wire list feeds both wire combos.
    CmbStep1.Items.Add("")
    CmbStep2.Items.Add("")
    If NFil.FileExt(gr.GetBaseFolder(), "Master\OrthoStepMeisyo.xml") Then
      BL = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\OrthoStepMeisyo.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
    Else
      BL = Nothing
    End If
    If BL IsNot Nothing Then
      For Each B In BL
        CmbStep1.Items.Add(B.Meisyo)
        CmbStep2.Items.Add(B.Meisyo)
      Next
    End If


    CmbWire1.Items.Add("")
    CmbWire2.Items.Add("")
    If NFil.FileExt(gr.GetBaseFolder(), "Master\OrthoWireMeisyo.xml") Then
      BL = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\OrthoWireMeisyo.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
    Else
      BL = Nothing
    End If
    If BL IsNot Nothing Then
      For Each B In BL
        CmbWire1.Items.Add(B.Meisyo)
        CmbWire2.Items.Add(B.Meisyo)
      Next
    End If

    ' These texts go to IC.TextList. Without the master file a single default prompt is added, so
    ' the list is never empty.
    If NFil.FileExt(gr.GetBaseFolder(), "Master\OrthoText.xml") Then
      BL = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder(), "Master\OrthoText.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
    Else
      BL = Nothing
    End If
    If BL IsNot Nothing Then
      For Each B In BL
        IC.TextList.Add(B.Meisyo)
      Next
    Else
      IC.TextList.Add("入力してください")
    End If


    MakeList()

    ' The record file name uses the date in yyyyMMdd form, so each date has at most one record and
    ' saving the same date overwrites it.
    If Shinryobi = Nothing Then Shinryobi = Today

    Dim fn As String = IO.Path.Combine(gr.GetPatientFolder(KNo), "Clinical\Ortho" & Shinryobi.ToString("yyyyMMdd") & ".xml")

    ' A file that exists but fails to load is treated like a missing one, and a fresh record is
    ' started.
    If NFil.FileExt(fn) Then
      OI = CType(GlobalRegistry.NXmlClass.LoadXmlClass(fn, GetType(OrthoItem)), OrthoItem)
      If OI Is Nothing Then
        SetNewData()
      Else
        If OI.Chk Is Nothing Then OI.Chk = New List(Of OrthoClinicalItem)
        If OI.Diagnosis Is Nothing Then OI.Diagnosis = New OrthoDiagnosisItem
      End If

    Else
      SetNewData()
    End If
    ' Errors while filling the controls are ignored at start-up; the window opens with whatever
    ' was filled.
    Try
      OpenData()
    Catch ex As Exception

    End Try

  End Sub
  ''' <summary>
  ''' Starts an unsaved record dated Shinryobi with empty checklist and diagnosis. PL and the disk
  ''' are untouched until DataSave runs.
  ''' </summary>
  Private Sub SetNewData()
    OI = New OrthoItem
    OI.Kensabi = Shinryobi
    OI.KNo = KI.KaruteNo
    OI.Chk = New List(Of OrthoClinicalItem)
    OI.Diagnosis = New OrthoDiagnosisItem
  End Sub
  ''' <summary>
  ''' Shows OI in every control, resolves the print layout and the canvas image, then clears the
  ''' change marks. It must run after OI is assigned, and the controls need their items already
  ''' loaded.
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
    Dim fn As String = ""

    ' Layout choice order: the layout stored in the record, then the default in the base settings.
    ' With neither, the process ends.
    If Not OI.PrintXML = "" Then
      fn = NFil.GetFullPath(gr.BaseFolder, "Master\Ortho\" & OI.PrintXML)
    ElseIf Not BS.PrintXMLOrtho = "" Then
      fn = NFil.GetFullPath(gr.BaseFolder, "Master\Ortho\" & BS.PrintXMLOrtho)
    Else
      MessageBox.Show("各種設定-印刷設定より、標準印刷レイアウトを選択してください", "確認") : System.Environment.Exit(0)
    End If

    ' When the layout file is missing, NowPP keeps its previous value. When the file fails to
    ' load, NowPP becomes Nothing.
    If NFil.FileExt(fn) Then
      'レイアウト用印刷ファイルを読み込む
      Dim XFI As New IO.FileInfo(fn)
      NowPP = CType(GlobalRegistry.NXmlClass.LoadXmlClass(XFI.FullName, GetType(OrthoPrint)), OrthoPrint)
      If NowPP IsNot Nothing Then
        NowPP.FileName = XFI.FullName
        ' The template PDF and preview JPEG sit beside the layout XML with the same base name.
        ' Example: layout "A.xml" gives "A.pdf" and "A.jpg" in that folder.
        NowPP.PDFPath = NFil.GetFullPath(XFI.Directory.FullName, System.IO.Path.GetFileNameWithoutExtension(XFI.Name) & ".pdf")
        NowPP.JpegName = NFil.GetFullPath(XFI.Directory.FullName, System.IO.Path.GetFileNameWithoutExtension(XFI.Name) & ".jpg")
        NowPP.PPXMLFile = XFI.Name
      End If
    End If

    ' Each checkbox directly inside GrdPlan carries its key in characters two and three of its
    ' name. Example: "C07" gives key 7. A name without two digits there throws. A key absent from
    ' OI.Chk shows unchecked.
    For Each o In GrdPlan.Children
      If TypeOf o Is CheckBox Then
        Dim cb = CType(o, CheckBox)
        Dim T As Integer = CType(cb.Name.Substring(1, 2), Integer)
        Dim cc = (From c In OI.Chk Where c.Key = T).FirstOrDefault
        If cc Is Nothing Then
          cb.IsChecked = False
        Else
          cb.IsChecked = cc.Value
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


    ' The canvas and its tools appear only for a layout with an image index above zero. The saved
    ' sketch is reused only when the record was saved with that same index and its CP image reads
    ' back. Otherwise the default background for the index is shown.
    If NowPP IsNot Nothing AndAlso NowPP.ImageIndex > 0 Then
      If NowPP.ImageIndex = OI.PrintIndex Then
        Dim ImgFN As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "CP\Ortho" & OI.Kensabi.ToString("yyyyMMdd") & ".jpg")
        If NFil.FileExt(ImgFN) Then
          Dim bi As New BitmapImage

          If Not Functions.ReadBitmapImageFromStream(bi, ImgFN) Then
            SetDefaultImage(NowPP.ImageIndex)
          Else
            IC.Source = bi
          End If
        Else
          SetDefaultImage(NowPP.ImageIndex)
        End If
      Else
        SetDefaultImage(NowPP.ImageIndex)
      End If
      ChangeVisible(Visibility.Visible)
    Else
      ChangeVisible(Visibility.Collapsed)
    End If

    ' Every opened record starts in ink mode with the matching button icon.
    IC.Mode = System.Windows.Controls.InkCanvasEditingMode.Ink
    Dim Gazou As Image = CType(CmdEdit.Content, Image)
    Gazou.Source = CType(FindResource("EditFreeline"), ImageSource)
    ' Filling the combos, text boxes and checkboxes above fires the handlers that set DataChange,
    ' so the marks are cleared only after all of it.
    DataChange = False
    IC.DataChange = False
    ' Opening any record drops a pending date move.
    OldDate = Nothing

  End Sub

  ''' <summary>
  ''' Only indexes 1 and 2 have a background; any other value leaves IC.Source as it was but still
  ''' resets the editing mode.
  ''' </summary>
  Private Sub SetDefaultImage(ByVal PrintIndex As Integer)
    Select Case PrintIndex
      Case 1
        IC.Source = CType(FindResource("BImg1"), BitmapImage)
      Case 2
        IC.Source = CType(FindResource("BImg2"), BitmapImage)
    End Select
    IC.Mode = System.Windows.Controls.InkCanvasEditingMode.Ink
    Dim Gazou As Image = CType(CmdEdit.Content, Image)
    Gazou.Source = CType(FindResource("EditFreeline"), ImageSource)
  End Sub

  ''' <summary>
  ''' Copies the controls into OI, writes the XML and, only after that succeeds, deletes a moved
  ''' record's old files. It then writes the canvas image, logs, clears the change marks and
  ''' rebuilds the lists. Returns False only when the XML write fails.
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

    OI.KNo = gr.GetPatientNo(KNo)

    ' Checklist keys are updated in place or appended. Keys are never removed, so a record keeps
    ' entries for checkboxes no longer on the form.
    For Each o In GrdPlan.Children
      If TypeOf o Is CheckBox Then
        Dim cb = CType(o, CheckBox)
        Dim T As Integer = CType(cb.Name.Substring(1, 2), Integer)
        Dim FF As Boolean = False
        For Each cc In OI.Chk
          If cc.Key = T Then
            FF = True
            cc.Value = cb.IsChecked
            Exit For
          End If
        Next
        If FF = False Then
          OI.Chk.Add(New OrthoClinicalItem(T, cb.IsChecked))
        End If
      End If
    Next

    With OI.Diagnosis
      .Chiryo = tChiryo.Text
      .Geka = ChkGeka.IsChecked
      .Genin = tGenin.Text
      .Gensyo = tGensyo.Text
      .Kikan = tKikan.Text
      .Kyosei = ChkKyosei.IsChecked
      .Syogai = RbSyogaiYes.IsChecked
    End With
    ' Storing the layout file and image index lets OpenData reopen the same layout and tell
    ' whether the saved sketch fits it.
    If NowPP IsNot Nothing Then
      OI.PrintXML = NowPP.PPXMLFile
      OI.PrintIndex = NowPP.ImageIndex
    End If


    Dim XFI As String = System.IO.Path.Combine(gr.GetPatientFolder(KNo), "Clinical\Ortho" & OI.Kensabi.ToString("yyyyMMdd") & ".xml")

    ' A failed write returns at once, so the old date's files and the image stay as they were.
    If GlobalRegistry.NXmlClass.SaveXmlClass(XFI, OI, GetType(OrthoItem), False, Nothing) = False Then
      Return False
    Else
      If OldDate <> Nothing Then
        NFil.FileDelete(System.IO.Path.Combine(gr.GetPatientFolder(KNo), "Clinical\Ortho" & OldDate.ToString("yyyyMMdd") & ".xml"))
        NFil.FileDelete(System.IO.Path.Combine(gr.GetPatientFolder(KNo), "CP\Ortho" & OldDate.ToString("yyyyMMdd") & ".jpg"))
        gr.SetLog("Ortho", KI.KaruteNo, KI.KanjyaMei, OldDate.ToString("yyyyMMdd") & "のデータを移動の為、削除しました", 0, Date.MinValue, "")
      End If
      ' The canvas is written on every save, even when only text changed, under the record's
      ' current date.
      Dim FNI As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "CP\Ortho" & OI.Kensabi.ToString("yyyyMMdd") & ".jpg")
      IC.Save(FNI)
      gr.SetLog("Ortho", KI.KaruteNo, KI.KanjyaMei, OI.Kensabi & "のデータを保存しました", 0, Date.MinValue, "")
      DataChange = False
      IC.DataChange = False
      ' DE shows the patient's pictures anew on close, the sketch among them.
      TpAllNewFlg = True
      ' MakeList here makes the just-saved date appear in PL and KL for the calendar and the
      ' selection dialog.
      OldDate = Nothing
      MakeList()
      Return True
    End If
  End Function

  ''' <summary>
  ''' Picking from a combo counts as an edit; the typed text itself is caught by the TextInput
  ''' handler below.
  ''' </summary>
  Private Sub Cmb_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbIshi.SelectionChanged, CmbSochi.SelectionChanged, CmbStage.SelectionChanged, CmbStep1.SelectionChanged, CmbWire1.SelectionChanged, CmbStep2.SelectionChanged, CmbWire2.SelectionChanged
    DataChange = True
  End Sub
  Private Sub Cmb_TextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles CmbIshi.TextInput, CmbSochi.TextInput, CmbStage.TextInput, CmbStep1.TextInput, CmbStep2.TextInput, CmbWire1.TextInput, CmbWire2.TextInput
    DataChange = True
  End Sub
  ''' <summary>
  ''' Cancelling or a failed save in CheckAndSave keeps the window open. In that case DE.exe is not
  ''' started and the window position is not stored.
  ''' </summary>
  Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

    If CheckAndSave() = False Then
      e.Cancel = True : Exit Sub
    End If
    ' DE.exe is looked for in the folder of the running program, and only when
    ' Functions.CheckTPProcess returns True.
    If PlusMode = True AndAlso Functions.CheckTPProcess() Then
      Dim DEPath As String = Path.GetDirectoryName(System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName)
      If TpAllNewFlg = True Then
        Process.Start(System.IO.Path.Combine(DEPath, "DE.exe"), "/r /k " & KI.KaruteNo)
      ElseIf TpNewFlg = True Then
        If sXInfo.Count = 0 Then
          Process.Start(System.IO.Path.Combine(DEPath, "DE.exe"), "/r /k " & KI.KaruteNo)
        Else
          ' Example: after two PDF saves the arguments read /r /k, the patient number, then /x
          ' "first.xml" /x "second.xml", each path quoted.
          Dim StartInfo As String = "/r /k " & KI.KaruteNo
          For Each s In sXInfo
            StartInfo &= " /x """ & s & """"
          Next
          Process.Start(System.IO.Path.Combine(DEPath, "DE.exe"), StartInfo)
        End If
      End If
    End If
    WinOpe.SaveWindowPosition()

  End Sub
  ''' <summary>
  ''' KL is handed to the calendar before CheckAndSave, because a save refills that same list
  ''' object. A picked date with a record opens the PL copy; any other date starts a new unsaved
  ''' record.
  ''' </summary>
  Private Sub CmdCal_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal.Click
    UI.SelectedList = KL
    If CheckAndSave() = False Then Exit Sub
    UI.Owner = Me
    UI.SelectedDate = CDate(tDate.Text)
    If UI.ShowCalendar Then
      OI = (From o In PL Where o.Kensabi = UI.SelectedDate).FirstOrDefault
      If OI Is Nothing Then
        Shinryobi = UI.SelectedDate
        SetNewData()
      End If
      OpenData()
    End If
  End Sub
  ''' <summary>
  ''' Lists only saved dates. The chosen one is looked up in PL, falling back to a new record for
  ''' that date.
  ''' </summary>
  Private Sub CmdData_Click(sender As Object, e As RoutedEventArgs) Handles CmdData.Click

    If KL.Count = 0 Then
      MessageBox.Show("保存済みデータはありません") : Exit Sub
    End If

    If CheckAndSave() = False Then Exit Sub
    Dim WDS As New WinDateSelect
    WDS.Owner = Me
    For Each d In KL
      WDS.Add(d)
    Next
    Dim s = WDS.ShowDialog
    If s = True Then
      OI = (From o In PL Where o.Kensabi = CDate(WDS.SelectedDate)).FirstOrDefault
      If OI Is Nothing Then
        Shinryobi = WDS.SelectedDate
        SetNewData()
      End If
      OpenData()
    End If
  End Sub

  ''' <summary>
  ''' DataSave's result decides between the save confirmation and the failure message.
  ''' </summary>
  Private Sub CmdSave_Click(sender As Object, e As RoutedEventArgs) Handles CmdSave.Click
    If DataSave() Then
      UI.ShowSave(CType(FindResource("BG"), Brush), CType(FindResource("BD"), Brush), Me, 500)
    Else
      MessageBox.Show("保存に失敗しました")
    End If
  End Sub

  ''' <summary>
  ''' Copies the newest record dated before the displayed date onto the displayed date, unsaved and
  ''' marked changed. It refuses when the displayed date already has a saved record and does nothing
  ''' when no earlier record exists.
  ''' </summary>
  Private Sub CmdRef_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdRef.Click
    If KL.Count = 0 Then
      MessageBox.Show("保存済みデータはありません") : Exit Sub
    End If
    If CheckAndSave() = False Then Exit Sub

    MakeList()
    Dim OOI As OrthoItem = (From p In PL Where p.Kensabi = CDate(tDate.Text) Order By p.Kensabi Descending).FirstOrDefault
    If OOI IsNot Nothing Then
      MessageBox.Show("検査データが既に存在します") : Exit Sub
    End If
    OOI = (From p In PL Where p.Kensabi < CDate(tDate.Text) Order By p.Kensabi Descending).FirstOrDefault
    If OOI IsNot Nothing Then
      Dim XFI As String = NFil.GetFullPath(gr.GetPatientFolder(KNo), "Clinical\Ortho" & OOI.Kensabi.ToString("yyyyMMdd") & ".xml")
      ' The earlier record is read again from its file rather than taken from PL, so the PL object
      ' for that date stays unchanged.
      OI = CType(GlobalRegistry.NXmlClass.LoadXmlClass(XFI, GetType(OrthoItem)), OrthoItem)
      If OI.Chk Is Nothing Then OI.Chk = New List(Of OrthoClinicalItem)
      If OI.Diagnosis Is Nothing Then OI.Diagnosis = New OrthoDiagnosisItem
      ' Because OpenData looks up the sketch by this new date, the earlier date's image is not
      ' carried over; the default background is shown instead.
      OI.Kensabi = CDate(tDate.Text)
      OpenData()
      DataChange = True
    End If
  End Sub

  ''' <summary>
  ''' Moves the open record to another date that has no saved record. Nothing is written until the
  ''' next save.
  ''' </summary>
  Private Sub CmdDateChange_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CmdDateChange.Click
    Dim OOI As Date
    UI.SelectedList = KL
    UI.Owner = Me
    UI.SelectedDate = CDate(tDate.Text)
    If UI.ShowCalendar Then
      ' KL holds only saved dates, so an unsaved date can be chosen here; OI.Kensabi and tDate are
      ' both updated.
      OOI = (From p In KL Where p = UI.SelectedDate).FirstOrDefault
      If OOI = Nothing Then
        ' Remembering the old date lets DataSave delete the old date's files once the record is
        ' saved under the new one; after several changes that is the first date.
        If OldDate = Nothing Then OldDate = CDate(tDate.Text)
        tDate.Text = UI.SelectedDate
        OI.Kensabi = UI.SelectedDate
        DataChange = True
      Else
        MessageBox.Show("検査データが既に存在します")
      End If
    End If
  End Sub

  ''' <summary>
  ''' Deletes the displayed date's image and XML without asking about unsaved edits. It then opens
  ''' today's record, or a new one when today has none.
  ''' </summary>
  Private Sub CmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdDelete.Click
    If MessageBox.Show("削除してもよろしいですか", "", MessageBoxButton.YesNo) = Windows.MessageBoxResult.No Then Exit Sub
    Dim FNI As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "CP\Ortho" & OI.Kensabi.ToString("yyyyMMdd") & ".jpg")
    NFil.FileDelete(FNI)
    Dim XFI As String = System.IO.Path.Combine(gr.GetPatientFolder(KNo), "Clinical\Ortho" & OI.Kensabi.ToString("yyyyMMdd") & ".xml")
    NFil.FileDelete(XFI)
    gr.SetLog("Ortho", KI.KaruteNo, KI.KanjyaMei, OI.Kensabi.ToString("yyyyMMdd") & "のデータを削除しました", 0, Date.MinValue, "")
    MakeList()
    Shinryobi = Today
    OI = (From o In PL Where o.Kensabi = Shinryobi).FirstOrDefault
    If OI Is Nothing Then
      SetNewData()
    End If
    OpenData()
    DataChange = False

  End Sub
  ''' <summary>
  ''' Runs the dispatcher's pending work. The nested frame is ended by ExitFrames, queued at
  ''' Background priority, so any work of higher priority is processed first.
  ''' </summary>
  Private Sub DoEvents()
    Try
      Dim frame As New DispatcherFrame()
      Dispatcher.CurrentDispatcher.BeginInvoke( _
        System.Windows.Threading.DispatcherPriority.Background, _
        New DispatcherOperationCallback(AddressOf ExitFrames), frame)
      Call Dispatcher.PushFrame(frame)
    Catch ex As Exception
    End Try
  End Sub
  Private Function ExitFrames(ByVal f As Object) As Object
    CType(f, DispatcherFrame).Continue = False
    Return Nothing
  End Function


  ''' <summary>
  ''' Without a layout the user is asked to pick one, and cancelling stops printing. A collapsed
  ''' preview panel is opened, which also renders the preview before the print dialog.
  ''' </summary>
  Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click

    If NowPP Is Nothing Then
      Dim W1 As New WinLayout(gr, BS, GetType(OrthoPrint), "Ortho")
      W1.Owner = Me
      If W1.ShowDialog = True Then
        NowPP = CType(W1.SelectedItem, OrthoPrint)
        Preview()
      Else
        Exit Sub
      End If
    End If

    If DockPic.ActualWidth = 30 Then PreviewWindow()

    ''プリンターをTPにする
    Dim ps As New PrinterSetting
    ' The printer is switched for the dialog and switched back in Finally, even when printing
    ' throws.
    ps.SetTPPrinter()
    Try
      PdfV.PrintWithDialog()
    Finally
      ps.SetDefPrinter()
    End Try


  End Sub

  Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
    Me.Close()
  End Sub

  Private Sub CmdPicWinOpen_Click(sender As Object, e As RoutedEventArgs) Handles CmdPicWinOpen.Click
    PreviewWindow()
  End Sub
  ''' <summary>
  ''' A panel width of exactly 30 counts as collapsed. Opening plays "sbs" and regenerates the
  ''' preview; otherwise "sbe" plays.
  ''' </summary>
  Private Sub PreviewWindow()
    If DockPic.ActualWidth = 30 Then
      Dim boardStoryBoard As Storyboard = CType(FindResource("sbs"), Storyboard)
      boardStoryBoard.Begin()
      Preview()
    Else
      Dim boardStoryBoard As Storyboard = CType(FindResource("sbe"), Storyboard)
      boardStoryBoard.Begin()
    End If
  End Sub
  ''' <summary>
  ''' Each click moves on: Ink to GestureOnly, then text mode, then from None to EraseByPoint, and
  ''' any other mode to Select and back to Ink. From GestureOnly it sets IC.TextMode instead of
  ''' Mode. Each step also swaps the button icon.
  ''' </summary>
  Private Sub CmdEdit_Click(sender As Object, e As RoutedEventArgs) Handles CmdEdit.Click
    Dim Gazou As Image = CType(CmdEdit.Content, Image)
    If IC.Mode = System.Windows.Controls.InkCanvasEditingMode.Select Then
      IC.Mode = System.Windows.Controls.InkCanvasEditingMode.Ink
      Gazou.Source = CType(FindResource("EditFreeline"), ImageSource)
    ElseIf IC.Mode = System.Windows.Controls.InkCanvasEditingMode.Ink Then
      IC.Mode = System.Windows.Controls.InkCanvasEditingMode.GestureOnly
      Gazou.Source = CType(FindResource("EditGesture"), ImageSource)
    ElseIf IC.Mode = System.Windows.Controls.InkCanvasEditingMode.GestureOnly Then
      IC.TextMode = True
      Gazou.Source = CType(FindResource("EditText"), ImageSource)
    ElseIf IC.Mode = System.Windows.Controls.InkCanvasEditingMode.None Then
      IC.Mode = System.Windows.Controls.InkCanvasEditingMode.EraseByPoint
      Gazou.Source = CType(FindResource("EditErase"), ImageSource)
    Else
      IC.Mode = System.Windows.Controls.InkCanvasEditingMode.Select
      Gazou.Source = CType(FindResource("EditSelect"), ImageSource)
    End If
  End Sub
  ''' <summary>
  ''' Pen width cycles 1, 2, 3 and back to 1; any other width resets to 1.
  ''' </summary>
  Private Sub CmdLine_Click(sender As Object, e As RoutedEventArgs) Handles CmdLine.Click
    Dim cl As Image = CType(CmdLine.Content, Image)
    Select Case IC.PenWidth
      Case 1
        IC.PenWidth = 2
        cl.Source = CType(FindResource("Line2"), ImageSource)
      Case 2
        IC.PenWidth = 3
        cl.Source = CType(FindResource("Line3"), ImageSource)
      Case 3
        IC.PenWidth = 1
        cl.Source = CType(FindResource("Line1"), ImageSource)
      Case Else
        IC.PenWidth = 1
        cl.Source = CType(FindResource("Line1"), ImageSource)
    End Select

  End Sub
  ''' <summary>
  ''' Text size cycles 15, 25, 35 and back to 15; any other size resets to 15.
  ''' </summary>
  Private Sub CmdFontSize_Click(sender As Object, e As RoutedEventArgs) Handles CmdFontSize.Click
    Dim cs As Image = CType(CmdFontSize.Content, Image)
    Select Case IC.TextFontSize
      Case 15
        IC.TextFontSize = 25
        cs.Source = CType(FindResource("TextM"), ImageSource)
      Case 25
        IC.TextFontSize = 35
        cs.Source = CType(FindResource("TextL"), ImageSource)
      Case 35
        IC.TextFontSize = 15
        cs.Source = CType(FindResource("TextS"), ImageSource)
      Case Else
        IC.TextFontSize = 15
        cs.Source = CType(FindResource("TextS"), ImageSource)
    End Select
  End Sub

  ''' <summary>
  ''' Any colour other than black switches to black, so the pen toggles between black and red.
  ''' </summary>
  Private Sub CmdColor_Click(sender As Object, e As RoutedEventArgs) Handles CmdColor.Click
    Dim cs As Image = CType(CmdColor.Content, Image)
    If IC.PenColor = Colors.Black Then
      IC.PenColor = Colors.Red
      cs.Source = CType(FindResource("CRed"), ImageSource)
    Else
      IC.PenColor = Colors.Black
      cs.Source = CType(FindResource("CBlack"), ImageSource)
    End If

  End Sub
  Private Sub CmdICDelete_Click(sender As Object, e As RoutedEventArgs) Handles CmdICDelete.Click
    IC.DeleteElements()
  End Sub
 

  ''' <summary>
  ''' Builds a one-page PDF from page one of the layout's template. It adds the sketch when the
  ''' canvas is visible and each layout text entry after placeholder filling. The result is saved
  ''' under a time-stamped name and loaded into PdfV. Any error outside a single text entry shows a
  ''' message, and no preview is made.
  ''' </summary>
  Private Sub Preview()

    Try

      Dim y = NowPP
      If y Is Nothing Then Exit Sub

      Dim d As New PDFDocument
      d.SerialNumber = "YOUR_PDF4NET_SERIAL_NUMBER"
      Dim f1 As O2S.Components.PDF4NET.PDFFile.PDFFile = O2S.Components.PDF4NET.PDFFile.PDFFile.FromFile(y.PDFPath)
      d.Pages.Add(f1.ExtractPage(0))

      Dim pg = d.Pages(0)
      Dim sm As Single = 28.348572

      Dim c As PDFCanvas = pg.Canvas

      ' The sketch is scaled to fit inside the layout's picture box, keeping its aspect ratio.
      If IC.Visibility = Visibility.Visible And Not y.Pic Is Nothing Then
        Dim aa As New PDFImage(CType(IC.GetImage, System.Drawing.Bitmap))
        c.DrawImage(aa, CDbl(y.Pic.X), CDbl(y.Pic.Y), CDbl(y.Pic.W), CDbl(y.Pic.H), 0, O2S.Components.PDF4NET.Graphics.Shapes.PDFKeepAspectRatio.ScaleInside)
      End If

      Dim FO = New PDFTextFormatOptions
      FO.BreakLongWords = True

      Dim II As IINInfo = gr.GetIinInfo

      ' Each entry's format string is filled from the current controls, the patient and the
      ' clinic. An entry that fails is skipped without stopping the others.
      If y.Others IsNot Nothing Then
        For Each p In y.Others
          Dim s As String = p.StringFormat
          Try
            If KI IsNot Nothing Then
              ReplaceText(s, "#KNO#", KI.KaruteNo)
              ReplaceText(s, "#KMEI#", KI.KanjyaMei)
              ReplaceText(s, "#JYUSYO#", KI.J1 & KI.J2 & KI.J3 & KI.J4)
              ' The age is worked out only when the token is present, as years and months.
              If s.IndexOf("#AGE#") > -1 Then
                Dim Age As AgeItem = GetAge2(KI.Tanjyobi)
                ReplaceText(s, "#AGE#", Age.Year & "年" & Age.Month & "ヶ月")
              End If
            Else
              ReplaceText(s, "#KNO#", "")
              ReplaceText(s, "#KMEI#", "")
              ReplaceText(s, "#JYUSYO#", "")
              ReplaceText(s, "#AGE#", "")
            End If


            ReplaceText(s, "#IMEI#", II.Name)
            ReplaceText(s, "#IJ1#", II.J1)
            ReplaceText(s, "#IJ2#", II.J2)
            ReplaceText(s, "#ITEL#", II.TEL)
            ReplaceText(s, "#IMAIL#", II.Mail)
            ReplaceText(s, "#IURL#", II.URL)
            ReplaceText(s, "#IOTHER1#", II.Other1)
            ReplaceText(s, "#IOTHER2#", II.Other2)

            If s.IndexOf("#DATE#") > -1 Then
              ReplaceText(s, "#DATE#", CDate(tDate.Text).ToString("yyyy年M月d日"))
            End If
            If s.IndexOf("#BIRTH#") > -1 Then
              ReplaceText(s, "#BIRTH#", KI.Tanjyobi.ToString("yyyy年M月d日") & "　生")
            End If
            If s.IndexOf("#SEX#") > -1 Then
              ReplaceText(s, "#SEX#", KI.SexName)
            End If

            ReplaceText(s, "#COMMENT#", CmbComment.Text)

            ' An empty step or wire combo blanks the whole entry, so any label text around the
            ' token is not printed either.
            If s.IndexOf("#STEP1#") > -1 Then
              If CmbStep1.Text = "" Then
                s = ""
              Else
                ReplaceText(s, "#STEP1#", CmbStep1.Text)
              End If
            End If

            If s.IndexOf("#STEP2#") > -1 Then
              If CmbStep2.Text = "" Then
                s = ""
              Else
                ReplaceText(s, "#STEP2#", CmbStep2.Text)
              End If
            End If
            If s.IndexOf("#WIRE1#") > -1 Then
              If CmbWire1.Text = "" Then
                s = ""
              Else
                ReplaceText(s, "#WIRE1#", CmbWire1.Text)
              End If
            End If
            If s.IndexOf("#WIRE2#") > -1 Then
              If CmbWire2.Text = "" Then
                s = ""
              Else
                ReplaceText(s, "#WIRE2#", CmbWire2.Text)
              End If
            End If


                        ReplaceText(s, "#STAGE#", CmbStage.Text)

            ReplaceText(s, "#TANTO1#", CmbIshi.Text)
            ReplaceText(s, "#SOCHI#", CmbSochi.Text)
            ReplaceText(s, "#GENIN#", tGenin.Text)
            ReplaceText(s, "#CHIRYO#", tChiryo.Text)
            ReplaceText(s, "#GENSYO#", tGensyo.Text)
            ReplaceText(s, "#KIKAN#", tKikan.Text)

            ' The #GEKA# and #KYOSEI# tokens replace the entire entry with a fixed phrase or
            ' nothing, dropping any other text in it.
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
                ReplaceText(s, "#SYOGAI#", "該当します。")
              Else
                ReplaceText(s, "#SYOGAI#", "該当しません。")
              End If
            End If

            ' Checkbox tokens take the key without a leading zero. Example: checkbox "C05" fills
            ' "#C5#". The mark comes from OI.Chk, the state at the last save or load, not from the
            ' box on screen.
            For Each o In GrdPlan.Children
              If TypeOf o Is CheckBox Then
                Dim cb = CType(o, CheckBox)
                Dim T As Integer = CType(cb.Name.Substring(1, 2), Integer)
                If s.IndexOf("#C" & T & "#") > -1 Then
                  Dim cc = (From ci In OI.Chk Where ci.Key = T).FirstOrDefault
                  If cc Is Nothing Then
                    ReplaceText(s, "#C" & T & "#", "□")
                  Else
                    If cc.Value Then
                      ReplaceText(s, "#C" & T & "#", "☑")
                    Else
                      ReplaceText(s, "#C" & T & "#", "□")
                    End If
                  End If
                End If
              End If
            Next

            ' Alignment is set again for each entry on the shared options. An empty colour gives
            ' black; otherwise an HTML colour such as "#FF0000" or a colour name is parsed.
            Using fnt As New System.Drawing.Font(p.FontFamily, CType(p.FontSize, Single))
            Dim fn As New TrueTypeFont(fnt, True, True)
            FO = PrintFunctions.SetAlign(p.Position, FO)

            FO.KeepWhiteSpaces = True

            Dim fc As PDFBrush
            If String.IsNullOrEmpty(p.Color) Then
              fc = New PDFBrush(New PDFRgbColor(0, 0, 0))
            Else
              Dim col = System.Drawing.ColorTranslator.FromHtml(p.Color)
              Dim d2 = New PDFRgbColor(col)
              fc = New PDFBrush(d2)
            End If

            ' Entries that end up empty draw nothing.
            If s = Nothing Then Continue For
            If s = "" Then Continue For
            c.DrawTextBox(s, fn, fc, CDbl(p.Print.X), CDbl(p.Print.Y), CDbl(p.Print.W), CDbl(p.Print.H), FO)
            End Using
          Catch ex As Exception

          End Try
        Next
      End If

      ' The output folder under the user's Documents folder is created when missing. The file name
      ' is the current time down to the second.
      Dim FN1 As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Tatsujin6\Ortho")
      If Not System.IO.Directory.Exists(FN1) Then
        System.IO.Directory.CreateDirectory(FN1)
      End If
      FN1 = IO.Path.Combine(FN1, Now.ToString("yyyyMMddHHmmss") & ".pdf")
      d.Save(FN1)

      ' The viewer loads the saved file, so PdfV.FileName later names the PDF that
      ' CmdPDFSave_Click copies.
      PdfV.LoadFile(FN1)
      d.Dispose()
    Catch ex As Exception
      MessageBox.Show("エラーが発生し、印刷プレビューを作成できませんでした")
    End Try
  End Sub

  ''' <summary>
  ''' Replaces every occurrence of the token, case-sensitively; an empty or Nothing string is left
  ''' as it is.
  ''' </summary>
  Private Sub ReplaceText(ByRef s As String, dis As String, tar As String)
    If String.IsNullOrEmpty(s) = False AndAlso s.IndexOf(dis) > -1 Then
      s = Replace(s, dis, tar, 1, -1, CompareMethod.Binary)
    End If
  End Sub

  ''' <summary>
  ''' Copies the PDF shown in PdfV into the patient's PDF folder under the same name, renders a JPEG
  ''' beside it and writes an info XML. It then queues that XML for DE.exe. The window is disabled
  ''' meanwhile and enabled again on each exit path.
  ''' </summary>
  Private Sub CmdPDFSave_Click(sender As Object, e As RoutedEventArgs) Handles CmdPDFSave.Click
    Me.IsEnabled = False
    If Not PdfV.FileName = "" AndAlso Not KI Is Nothing Then
      Dim FN As String = System.IO.Path.GetFileName(PdfV.FileName)
      Dim ImgFN As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & FN)
      Dim XMLFN As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & IO.Path.GetFileNameWithoutExtension(FN) & ".xml")
      Dim JGPFN As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & IO.Path.GetFileNameWithoutExtension(FN) & ".jpg")
      If Not NFil.FileExt(System.IO.Path.GetDirectoryName(ImgFN)) Then
        Try
          System.IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(ImgFN))
        Catch ex As Exception
          MessageBox.Show("フォルダを作成できませんでした")
          Me.IsEnabled = True
          Exit Sub
        End Try
      End If

      Dim II As New ImageInfomation
      II.ExeID = ExeIDEnum.Ortho
      II.ID = FN
      ' The image date is today with no time part, produced by a round trip through text.
      II.ImageDate = CDate(Today.ToString("yyyy/MM/dd"))
      II.ImageType = ImageTypeEnum.PDF
      II.SourceFile = FN
      II.KNo = KI.KaruteNo

      ' A failed copy or render is ignored; the info XML is still written and queued.
      Try
        IO.File.Copy(PdfV.FileName, ImgFN, True)

        Dim rr As RasterRenderer = New RasterRenderer("YOUR_REGISTRATION_NAME", "YOUR_REGISTRATION_KEY")
        rr.LoadDocumentFromFile(ImgFN)
        rr.Save(JGPFN, RasterImageFormat.JPEG, 0, -1, 500)

      Catch ex As Exception

      End Try

      GlobalRegistry.NXmlClass.SaveXmlClass(XMLFN, II, GetType(ImageInfomation), False, gr)
      sXInfo.Add(XMLFN)

      TpNewFlg = True

      UI.ShowSave(CType(FindResource("BG"), Brush), CType(FindResource("BD"), Brush), Me, 500)
    End If
    Me.IsEnabled = True
  End Sub

  ''' <summary>
  ''' Returns True when the caller may go on: nothing changed, the user chose No, or the save
  ''' succeeded. Returns False on Cancel or a failed save. Example: Yes followed by a failed XML
  ''' write returns False, which keeps the window open on close.
  ''' </summary>
  Private Function CheckAndSave() As Boolean
    If DataChange Or IC.DataChange Then
      Select Case (MessageBox.Show("保存しますか", "", MessageBoxButton.YesNoCancel, MessageBoxImage.Question))
        Case Windows.MessageBoxResult.Yes
          Return DataSave()
        Case Windows.MessageBoxResult.No
          Return True
        Case Windows.MessageBoxResult.Cancel
          Return False
        Case Else
          Return True
      End Select
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Closing the checklist or diagnosis panel only hides it; the values stay in the controls.
  ''' </summary>
  Private Sub CmdCClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdCClose.Click
    GrdC.Visibility = Visibility.Collapsed
  End Sub
  Private Sub CmdDClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdDClose.Click
    GrdD.Visibility = Visibility.Collapsed
  End Sub

  ''' <summary>
  ''' Picks another layout for the open record. Index 0 hides the canvas. An index other than the
  ''' record's saved one loads that index's default background. Tim then triggers a fresh preview.
  ''' </summary>
  Private Sub CmdLayout_Click(sender As Object, e As RoutedEventArgs) Handles CmdLayout.Click
    Dim W1 As New WinLayout(gr, BS, GetType(OrthoPrint), "Ortho")
    W1.Owner = Me
    If W1.ShowDialog = True Then
      NowPP = CType(W1.SelectedItem, OrthoPrint)
      ' When the new layout uses the same image index as the record, the current drawing is kept.
      If NowPP.ImageIndex = 0 Then
        ChangeVisible(Visibility.Collapsed)
      Else
        ' OI.PrintIndex changes only on save, so this compares with the layout the record was last
        ' saved with.
        If NowPP.ImageIndex = OI.PrintIndex Then
          ChangeVisible(Visibility.Visible)
        Else
          SetDefaultImage(NowPP.ImageIndex)
          ChangeVisible(Visibility.Visible)
        End If
      End If
      Tim.Start()

    End If
  End Sub

  ''' <summary>
  ''' The canvas and its tool buttons always share visibility. Preview draws the sketch only while
  ''' the canvas is visible, so hiding it also drops the sketch from the PDF.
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
  ''' On screens wider than 1599 pixels the preview panel opens at 950 and renders at once. Narrower
  ''' screens keep it collapsed until asked.
  ''' </summary>
  Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    WinOpe.LoadWindowPosition()
    If WpfScreen.GetScreenFrom(Me).Bounds.Width > 1599 Then
      DockPic.Width = 950
      Preview()
    End If
  End Sub

  ''' <summary>
  ''' Saves without asking, ignoring the result, so the checkbox marks in the preview match the
  ''' screen before it is rebuilt.
  ''' </summary>
  Private Sub CmdRefresh_Click(sender As Object, e As RoutedEventArgs) Handles CmdRefresh.Click
    If NowPP Is Nothing Then Exit Sub
    DataSave()
    Preview()
  End Sub

  ''' <summary>
  ''' The checklist and diagnosis panels are shown over the form and hidden by their own close
  ''' buttons.
  ''' </summary>
  Private Sub CmdPlan_Click(sender As Object, e As RoutedEventArgs) Handles CmdPlan.Click
    GrdC.Visibility = Windows.Visibility.Visible
  End Sub

  Private Sub CmdDiagnosis_Click(sender As Object, e As RoutedEventArgs) Handles CmdDiagnosis.Click
    GrdD.Visibility = Windows.Visibility.Visible
  End Sub

  ''' <summary>
  ''' Stopping first makes this a single deferred preview; with no layout nothing is rendered.
  ''' </summary>
  Private Sub Tim_Tick(sender As Object, e As EventArgs) Handles Tim.Tick
    Tim.Stop()
    If NowPP Is Nothing Then Exit Sub
    Preview()
  End Sub
End Class
