' Runs a WPF dialog that creates, edits and deletes one patient record (KanjyaItem). It also
' produces patient QR codes and a printable PDF sheet. Loaded fills the category toggle buttons
' from an XML master and calls OpenData, which copies KI into the controls and clones it as the
' change baseline. CheckData compares the form against that baseline, CheckAndSave asks whether to
' save, and DataSave validates the form and writes through GlobalRegistry. Closing, new-patient
' and patient-list actions each go through CheckAndSave first, so pending edits are written,
' discarded or the action is cancelled. External executables render one QR format and report
' upload results back through registry values.
Imports Microsoft.Win32
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Imaging
Imports System.IO.Path
Imports System.Windows.Media
Imports Spire.Pdf
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Xml
Imports System.Text
Imports ThoughtWorks.QRCode.Codec
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics.Fonts
Imports O2S.Components.PDF4NET.PDFFile

''' <summary>
''' KI is the record being edited and is bound as the window's DataContext. TempKI is the baseline
''' for change detection. BaseKI is the copy restored when edits are discarded.
''' </summary>
Public Class WinKanjya
    ''保存するかどうかの判定--------------------
    Public Property KI As KanjyaItem
    ''' <summary>
    ''' Cloned in OpenData. CheckData compares KI and the controls against it, and a successful
    ''' DataSave renews it.
    ''' </summary>
    Public Property TempKI As KanjyaItem
    ''' <summary>
    ''' Cloned on Loaded and renewed after each save. CheckAndSave puts it back into KI when edits
    ''' are discarded. A successful delete sets it to Nothing, so MainWindow_Closing clears KI.
    ''' </summary>
    Public Property BaseKI As KanjyaItem
    ''' <summary>
    ''' Interview data edited through WinMonshin. Nothing means the interview stored on KI is passed
    ''' to the dialog instead.
    ''' </summary>
    Public Property MI As MonshinItem
    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public UI As UIHelper
    Public Property WindowMode As Boolean = False
    Public Property ChangeKaruteFlg As Boolean = False
    ''' <summary>
    ''' Karte number as opened. DataSave compares the entered number with it to detect a renumbering
    ''' and move the patient folder.
    ''' </summary>
    Private CheckKaruteNo As String

    ''' <summary>
    ''' Set when the interview dialog returns True. It forces CheckAndSave and DataSave to treat the
    ''' record as changed even when CheckData finds no difference.
    ''' </summary>
    Public Property ChangeMonshinFlg As Boolean = False
    ''' <summary>
    ''' When set by the caller, the karte number box is made read-only after OpenData on Loaded.
    ''' </summary>
    Public Property PatientLockFlg As Boolean = False
    ''' <summary>
    ''' Set by a DataSave that actually wrote the record. It makes MainWindow_Closing return
    ''' DialogResult True.
    ''' </summary>
    Private SaveFlg As Boolean = False
    ''' <summary>
    ''' Hides the patient list button and its separator so no other patient can be opened from this
    ''' window. Nothing in this class shows them again.
    ''' </summary>
    Public Sub KanjyaLockMode()
        LList.Visibility = Visibility.Collapsed
        CmdList.Visibility = Visibility.Collapsed
    End Sub
    ''' <summary>
    ''' Builds its own GlobalRegistry and settings. The other constructor reuses the caller's
    ''' instances instead.
    ''' </summary>
    Public Sub New()
        ' この呼び出しは、デザイナで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        gr = New GlobalRegistry(False, True, False, False)
        BS = gr.BS
        UI = New UIHelper(gr, BS)
        Call LoadSetting()
    End Sub
    ''' <summary>
    ''' Sets the EUDC fallback font, fills the staff combos and hides the DentalPass controls
    ''' unless DP_USE is set. Any error in the font part is ignored and the default font stays.
    ''' </summary>
    Private Sub LoadSetting()
        Try
            Dim DataFolder As String = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
            ''-----EUDC対応----
            Dim FontTheme As List(Of String) = New List(Of String)
            Using sbmkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Cyvinex\DE")
                If Not sbmkey Is Nothing Then
                    Dim GaijiPath As String = sbmkey.GetValue("GAIJI", "")
                    If GaijiPath <> "" Then
                        If System.IO.File.Exists(GaijiPath) Then
                            ' Only a file named EUDC.TTE is used. The family string becomes
                            ' "Meiryo,<folder>/#EUDC", so characters Meiryo lacks fall back to the
                            ' EUDC family in that folder.
                            If Path.GetFileName(GaijiPath) = "EUDC.TTE" Then
                                Dim EUDCPath = System.IO.Path.Combine(Path.GetDirectoryName(GaijiPath),
                            "#EUDC")
                                EUDCPath = EUDCPath.Replace("\", "/")
                                FontTheme.Add("Meiryo")
                                FontTheme.Add(EUDCPath)
                                Me.Resources("GlobalFont") = New FontFamily(String.Join(",",
                                FontTheme.ToArray()))
                            End If
                        End If
                    End If
                End If
            End Using
        Catch ex As Exception
        End Try
        ' Only staff with Muko False are listed. Dr entries go to CmbIshi and Dh entries to
        ' CmbEiseishi, each by name; OpenData later selects by matching that name text.
        If BS IsNot Nothing AndAlso Not BS.Tantosya Is Nothing Then
            For Each Tan As TantosyaItem In BS.Tantosya
                If Tan.Muko = False Then
                    If Tan.Kbn = TantosyaEnum.Dr Then
                        CmbIshi.Items.Add(Tan.Meisyo)
                    ElseIf Tan.Kbn = TantosyaEnum.Dh Then
                        CmbEiseishi.Items.Add(Tan.Meisyo)
                    End If
                End If
            Next
        End If
        ' A missing DP_USE value reads as 0, so the upload and print buttons stay hidden unless
        ' the registry enables them.
        If gr.regkey.GetValue("DP_USE", 0) = 0 Then
            LinDP.Visibility = Windows.Visibility.Collapsed
            LinDP2.Visibility = Windows.Visibility.Collapsed
            CmdDentalPass.Visibility = Windows.Visibility.Collapsed
            CmdDentalPassPrint.Visibility = Visibility.Collapsed
        End If
    End Sub
    ''' <summary>
    ''' Shares the caller's GlobalRegistry and settings rather than creating new ones.
    ''' </summary>
    Public Sub New(gr As GlobalRegistry, BS As BaseSettingInfo)
        ' この呼び出しは、デザイナで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.gr = gr
        Me.BS = BS
        UI = New UIHelper(gr, BS)
        Call LoadSetting()
    End Sub
    ''' <summary>
    ''' Every close path, the title-bar button included, runs CheckAndSave. A Cancel answer or a
    ''' failed save keeps the window open.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If Not CheckAndSave() Then
            e.Cancel = True
        Else
            ' data is saved.
            If SaveFlg Then
                Me.DialogResult = True
            Else
                ' BaseKI is Nothing only after a successful delete. KI is cleared so the caller
                ' receives no patient, while DialogResult True still reports a change.
                If BaseKI Is Nothing Then
                    KI = Nothing
                    Me.DialogResult = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' DataSave may return True without writing when nothing changed. Clearing ChangeMonshinFlg
    ''' before Close keeps the Closing check from prompting again for the interview.
    ''' </summary>
    Private Sub CmdSave_Click(sender As Object, e As RoutedEventArgs) Handles CmdSave.Click
        If DataSave() Then
            UI.ShowSave(CType(FindResource("BG"), Brush), CType(FindResource("BD"), Brush), Me, 500)
            ChangeMonshinFlg = False
            Me.Close()
        End If
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Proposes the next karte number. Numeric folder names under BaseFolder that directly contain
    ''' at least one file are collected and sorted, and the largest plus one is formatted by
    ''' GetPatientNo. Example: folders 7, 12 and an empty 30 give 13; no qualifying folders give 1.
    ''' </summary>
    Private Sub CmdNewNo_Click(sender As Object, e As RoutedEventArgs) Handles CmdNewNo.Click
        Dim di As New System.IO.DirectoryInfo(gr.BaseFolder)
        Dim LName As New List(Of Long)
        For Each dir As System.IO.DirectoryInfo In di.GetDirectories()
            If IsNumeric(dir.Name) Then
                If dir.GetFiles.Count > 0 Then
                    LName.Add(dir.Name)
                End If
            End If
        Next
        LName.Sort()
        Dim nname As Long
        If LName.Count = 0 Then
            nname = 1
        Else
            nname = LName(LName.Count - 1) + 1
        End If
        tKarute.Text = gr.GetPatientNo(nname)
    End Sub
    ''' <summary>
    ''' For a new patient, a blank KanjyaItem and MonshinItem are created with the default
    ''' ShishikiSave string and today's date as birth date. This happens before the BaseKI clone is
    ''' taken.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        If KI Is Nothing Then
            KI = New KanjyaItem
            MI = New MonshinItem
            KI.ShishikiSave = "00000000001111111700111111170011111117001111111700"
            KI.Tanjyobi = Now().Date
        End If
        BaseKI = KI.Clone
        ''--区分
        Dim BMList As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.BaseFolder, "Master\KanjyaKbn.xml"), GetType(List(Of BikoMasterItem)))
        If BMList IsNot Nothing Then
            For Each bki As BikoMasterItem In BMList
                Dim Btn As New System.Windows.Controls.Primitives.ToggleButton()
                Btn.FocusVisualStyle = Nothing
                Btn.Tag = bki.Meisyo
                Btn.Width = 140
                Btn.Height = 30
                Btn.DataContext = bki
                Btn.Template = FindResource("ButtonTemplate5")
                Btn.Margin = New Thickness(0, 0, 19, 10)
                KbnPanel.Children.Add(Btn)
            Next
        End If
        OpenData()
        ' Applied after OpenData because OpenData sets IsReadOnly from whether KaruteNo is empty.
        If PatientLockFlg Then
            tKarute.IsReadOnly = True
        End If
    End Sub
    ''' <summary>
    ''' Loads KI into the form and resets the change baseline. It runs on Loaded, from CmdList_Click
    ''' for a newly picked patient and from PatientNew for a blank one.
    ''' </summary>
    Private Sub OpenData()
        ' backup data
        TempKI = KI.Clone
        Me.DataContext = KI
        CheckKaruteNo = KI.KaruteNo
        ' Any Sex value other than 1 shows as female, including 0 on a new record.
        If KI.Sex = 1 Then
            RbMale.IsChecked = True
        Else
            RbFemale.IsChecked = True
        End If
        ChkKoketsuatsu.IsChecked = KI.KoketsuatsuFlg
        ChkShinzo.IsChecked = KI.ShinzoFlg
        ChkKanzo.IsChecked = KI.KanzoFlg
        ChkTonyobyo.IsChecked = KI.TonyobyoFlg
        ChkKitsuen.IsChecked = KI.KitsuenFlg
        ChkZensoku.IsChecked = KI.ZensokuFlg
        ChkYotyuiyaku.IsChecked = KI.YotyuiyakuFlg
        ChkKarute.IsChecked = KI.KaruteNotReNewFlg
        ChkKotsu.IsChecked = KI.KotsuFlg
        Try
            ''--区分
            For Each btnt As ToggleButton In KbnPanel.Children
                btnt.IsChecked = False
            Next
            If Not KI.KanjyaKbn Is Nothing Then
                For Each S As String In KI.KanjyaKbn
                    For Each btnt As ToggleButton In KbnPanel.Children
                        If btnt.Tag = S Then
                            btnt.IsChecked = True
                            Exit For
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
        End Try

        ' The selection is found by comparing each item's text with the stored name. An empty name
        ' clears the selection.
        If KI.TantoIshi <> "" Then
            If Not CmbIshi Is Nothing Then
                If CmbIshi.Items.Count > 0 Then
                    For Index As Integer = 0 To CmbIshi.Items.Count - 1
                        If CmbIshi.Items(Index) = KI.TantoIshi Then
                            CmbIshi.SelectedIndex = Index
                        End If
                    Next
                End If
            End If
        Else
            CmbIshi.SelectedIndex = -1
        End If
        If KI.TantoEiseishi <> "" Then
            If Not CmbEiseishi Is Nothing Then
                If CmbEiseishi.Items.Count > 0 Then
                    For Index As Integer = 0 To CmbEiseishi.Items.Count - 1
                        If CmbEiseishi.Items(Index) = KI.TantoEiseishi Then
                            CmbEiseishi.SelectedIndex = Index
                        End If
                    Next
                End If
            End If
        Else
            CmbEiseishi.SelectedIndex = -1
        End If
        tSyokai.Text = KI.Syokaisya

        ' Stored values 0 and 1 both show as step 1 on a white button, which is why CheckData
        ' treats Tag 1 against a stored 0 as unchanged. Values 2 to 6 show as blue, green, yellow,
        ' orange and red.
        Select Case KI.PHantei
            Case 0
                BtnShisyu.Tag = 1
                BtnShisyu.Background = New SolidColorBrush(Colors.White)
            Case 1
                BtnShisyu.Tag = 1
                BtnShisyu.Background = New SolidColorBrush(Colors.White)
            Case 2
                BtnShisyu.Tag = 2
                BtnShisyu.Background = New SolidColorBrush(Colors.Blue)
            Case 3
                BtnShisyu.Tag = 3
                BtnShisyu.Background = New SolidColorBrush(Colors.Green)
            Case 4
                BtnShisyu.Tag = 4
                BtnShisyu.Background = New SolidColorBrush(Colors.Yellow)
            Case 5
                BtnShisyu.Tag = 5
                BtnShisyu.Background = New SolidColorBrush(Colors.Orange)
            Case 6
                BtnShisyu.Tag = 6
                BtnShisyu.Background = New SolidColorBrush(Colors.Red)
        End Select
        ' DataContext holds the numeric stage 0–4 that DataSave stores, and Tag holds the label
        ' shown. Stage 0 shows an empty label.
        BtnShisyu1.DataContext = KI.PHantei1
        Select Case BtnShisyu1.DataContext
            Case 0
                BtnShisyu1.Tag = ""
            Case 1
                BtnShisyu1.Tag = "ステージⅠ"
            Case 2
                BtnShisyu1.Tag = "ステージⅡ"
            Case 3
                BtnShisyu1.Tag = "ステージⅢ"
            Case 4
                BtnShisyu1.Tag = "ステージⅣ"
        End Select
        ' Same pattern for grades 0–3: DataContext keeps the number and Tag keeps the label.
        BtnShisyu2.DataContext = KI.PHantei2
        Select Case BtnShisyu2.DataContext
            Case 0
                BtnShisyu2.Tag = ""
            Case 1
                BtnShisyu2.Tag = "グレードＡ"
            Case 2
                BtnShisyu2.Tag = "グレードＢ"
            Case 3
                BtnShisyu2.Tag = "グレードＣ"
        End Select
        ' An unset date shows as an empty box, matching DataSave, which stores Nothing for empty
        ' or invalid text.
        If Not KI.PHanteibi = Nothing Then
            tPHyokabi.Text = KI.PHanteibi.ToString("yyyy/MM/dd")
        Else
            tPHyokabi.Text = ""
        End If

        ' A record without a number is new: the box is editable and CmdNewNo offers the next free
        ' number. An existing record's number is locked, so DataSave's duplicate check runs only
        ' for new records.
        If KI Is Nothing OrElse KI.KaruteNo = "" Then
            tKarute.IsReadOnly = False
            CmdNewNo.Visibility = Windows.Visibility.Visible
        Else
            tKarute.IsReadOnly = True
            CmdNewNo.Visibility = Windows.Visibility.Hidden
        End If
    End Sub
    ''' <summary>
    ''' Switches to a blank record only after pending edits are saved or discarded.
    ''' </summary>
    Private Sub CmdShinki_Click(sender As Object, e As RoutedEventArgs) Handles CmdShinki.Click
        If CheckAndSave() Then
            PatientNew()
        End If
    End Sub

    ''' <summary>
    ''' The dialog edits MI when one is held, otherwise the interview stored on KI. The result
    ''' reaches KI only in DataSave, which checks the ChangeMonshinFlg set here.
    ''' </summary>
    Private Sub CmdMonshin_Click(sender As Object, e As RoutedEventArgs) Handles CmdMonshin.Click
        Dim WM As New WinMonshin

        WM.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner
        WM.Owner = Me
        If MI Is Nothing Then
            WM.MI = KI.Monshin
        Else
            WM.MI = MI
        End If
        WM.gr = gr
        WM.BS = BS
        If WM.ShowDialog() Then           '問診ダイアログ表示
            MI = WM.MI
            ChangeMonshinFlg = True
        End If
    End Sub

    ''' <summary>
    ''' The picked patient replaces KI only if the list dialog returns True, ReturnMasterFlg is set
    ''' and pending edits are saved or discarded. AndAlso stops before CheckAndSave when the dialog
    ''' is cancelled, so no save prompt appears then. MI is reset so the new patient's stored
    ''' interview is used.
    ''' </summary>
    Private Sub CmdList_Click(sender As Object, e As RoutedEventArgs) Handles CmdList.Click
        Dim WKL As New WinKanjyaList
        WKL.BS = BS
        WKL.UI = UI
        WKL.gr = gr
        WKL.Owner = Me
        If WKL.ShowDialog AndAlso WKL.ReturnMasterFlg AndAlso CheckAndSave() Then
            KI = WKL.KI
            MI = Nothing
            ChangeMonshinFlg = False
            OpenData()
        End If
    End Sub
    ''' <summary>
    ''' Clears both change flags and opens a blank record with the default ShishikiSave string and
    ''' today's date as birth date.
    ''' </summary>
    Private Sub PatientNew()
        ChangeMonshinFlg = False
        ChangeKaruteFlg = False
        KI = New KanjyaItem
        MI = New MonshinItem
        KI.ShishikiSave = "00000000001111111700111111170011111117001111111700"
        KI.Tanjyobi = Now().Date
        OpenData()
    End Sub
    ''' <summary>
    ''' Copies the radio buttons and check boxes into KI, so calling it changes KI. It then compares
    ''' KI, the rating buttons and the category toggles with TempKI field by field and returns True
    ''' at the first difference. Text fields are compared as they already stand on KI.
    ''' </summary>
    Private Function CheckData() As Boolean
        If RbMale.IsChecked Then
            KI.Sex = 1
        Else
            KI.Sex = 2
        End If
        KI.KoketsuatsuFlg = ChkKoketsuatsu.IsChecked
        KI.ShinzoFlg = ChkShinzo.IsChecked
        KI.KanzoFlg = ChkKanzo.IsChecked
        KI.TonyobyoFlg = ChkTonyobyo.IsChecked
        KI.KitsuenFlg = ChkKitsuen.IsChecked
        KI.ZensokuFlg = ChkZensoku.IsChecked
        KI.KotsuFlg = ChkKotsu.IsChecked
        KI.YotyuiyakuFlg = ChkYotyuiyaku.IsChecked
        KI.KaruteNotReNewFlg = ChkKarute.IsChecked

        If KI.ShishikiSave <> TempKI.ShishikiSave Then
            Return True
        End If
        If KI.KaruteNo <> TempKI.KaruteNo Then
            Return True
        End If
        If KI.KanjyaMei <> TempKI.KanjyaMei Then
            Return True
        End If
        If KI.Furigana <> TempKI.Furigana Then
            Return True
        End If
        If KI.Tanjyobi <> TempKI.Tanjyobi Then
            Return True
        End If
        If KI.Sex <> TempKI.Sex Then
            Return True
        End If
        If KI.ZIP <> TempKI.ZIP Then
            Return True
        End If
        If KI.J1 <> TempKI.J1 Then
            Return True
        End If
        If KI.J2 <> TempKI.J2 Then
            Return True
        End If
        If KI.J3 <> TempKI.J3 Then
            Return True
        End If
        If KI.J4 <> TempKI.J4 Then
            Return True
        End If
        If KI.TEL <> TempKI.TEL Then
            Return True
        End If
        If KI.TEL2 <> TempKI.TEL2 Then
            Return True
        End If
        If KI.Mail <> TempKI.Mail Then
            Return True
        End If
        If KI.Biko <> TempKI.Biko Then
            Return True
        End If
        If KI.Syokaisya <> TempKI.Syokaisya Then
            Return True
        End If
        If KI.TantoEiseishi <> TempKI.TantoEiseishi Then
            Return True
        End If
        If KI.TantoIshi <> TempKI.TantoIshi Then
            Return True
        End If
        If KI.KoketsuatsuFlg <> TempKI.KoketsuatsuFlg Then
            Return True
        End If
        If KI.ShinzoFlg <> TempKI.ShinzoFlg Then
            Return True
        End If
        If KI.KanzoFlg <> TempKI.KanzoFlg Then
            Return True
        End If
        If KI.TonyobyoFlg <> TempKI.TonyobyoFlg Then
            Return True
        End If
        If KI.KitsuenFlg <> TempKI.KitsuenFlg Then
            Return True
        End If
        If KI.ZensokuFlg <> TempKI.ZensokuFlg Then
            Return True
        End If
        If KI.YotyuiyakuFlg <> TempKI.YotyuiyakuFlg Then
            Return True
        End If
        If KI.YotyuiyakuString <> TempKI.YotyuiyakuString Then
            Return True
        End If
        If KI.Othershikan <> TempKI.Othershikan Then
            Return True
        End If

        If KI.KaruteNotReNewFlg <> TempKI.KaruteNotReNewFlg Then
            Return True
        End If
        ' The empty branch counts Tag 1 against a stored 0 as unchanged, because OpenData shows
        ' both as step 1. Example: a new record has PHantei 0, OpenData sets Tag 1, and opening
        ' and closing without clicking is not a change.
        If BtnShisyu.Tag = 1 AndAlso TempKI.PHantei = 0 Then

        ElseIf BtnShisyu.Tag <> TempKI.PHantei Then
            Return True
        End If
        If BtnShisyu1.DataContext <> TempKI.PHantei1 Then
            Return True
        End If
        If BtnShisyu2.DataContext <> TempKI.PHantei2 Then
            Return True
        End If

        ' With no stored categories, any checked button is a change. Otherwise each button must be
        ' checked exactly when its Tag appears in the stored list.
        If TempKI.KanjyaKbn Is Nothing OrElse TempKI.KanjyaKbn.Count = 0 Then
            For Each btnt As ToggleButton In KbnPanel.Children
                If btnt.IsChecked = True Then
                    Return True
                End If
            Next
        Else
            For Each btnt As ToggleButton In KbnPanel.Children
                Dim TS As String = btnt.Tag
                If btnt.IsChecked = True Then
                    If TempKI.KanjyaKbn.IndexOf(TS) = -1 Then
                        Return True
                    End If
                Else
                    If TempKI.KanjyaKbn.IndexOf(TS) > -1 Then
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns False when the user cancels or a Yes save fails, so callers abort their action. True
    ''' lets them proceed: either nothing changed, the save succeeded, or the edits were discarded
    ''' by putting BaseKI back into KI.
    ''' </summary>
    Private Function CheckAndSave() As Boolean
        '保存するかどうかの判定チェック
        If Not ChangeMonshinFlg AndAlso Not CheckData() Then
            KI = BaseKI
            Return True
        End If
        Select Case MessageBox.Show("保存しますか", "", MessageBoxButton.YesNoCancel)
            Case MessageBoxResult.Cancel
                Return False
            Case MessageBoxResult.Yes
                Return DataSave()
            Case MessageBoxResult.No
                KI = BaseKI
                Return True
            Case Else
                Return True
        End Select
    End Function
    ''' <summary>
    ''' Validates the form, then writes KI through gr.SetKanjya. Returns True when the record is
    ''' written or nothing changed. Returns False on a validation failure, a declined renumbering or
    ''' a failed write, which keeps the window open.
    ''' </summary>
    Private Function DataSave() As Boolean
        If tKarute.Text = "" Then
            MessageBox.Show("カルテ番号を入力してください")
            Return False
        End If
        ' StrConv Narrow turns full-width digits into half-width before the numeric test. For
        ' example, "１２３" becomes "123".
        tKarute.Text = StrConv(tKarute.Text, VbStrConv.Narrow)
        If Not IsNumeric(tKarute.Text) Then
            MessageBox.Show("カルテ番号は数字を入力してください")
            Return False
        End If
        ' Runs only while the number is editable, i.e. for a new record. An existing
        ' KI<number>.xml in that patient folder rejects the save.
        If Not tKarute.IsReadOnly Then
            If File.Exists(Path.Combine(gr.GetPatientFolder(tKarute.Text), "KI" & gr.GetPatientNo(tKarute.Text) & ".xml")) Then
                MessageBox.Show("カルテ番号が既に存在します")
                Return False
            End If
        End If
        If tName.Text = "" Then
            MessageBox.Show("患者名を入力してください")
            Return False
        End If
        '保存するかどうかの判定チェック
        If Not ChangeMonshinFlg AndAlso Not CheckData() Then
            Return True
        End If
        'カルテ番号を変更しようとした場合の問診情報上書き
        If Not CheckKaruteNo = "" And Not CheckKaruteNo = tKarute.Text Then 'カルテ番号を変えようとした場合
            If System.IO.Directory.Exists(Path.Combine(gr.BaseFolder, gr.GetPatientNo(tKarute.Text))) Then 'もし結果フォルダがある場合（フォルダがない場合、カルテ番号を変更してデータを新規入力し、失敗してしまった場合、　問診情報上書きのメッセージは不要なため
                If MessageBox.Show("既に患者フォルダが存在しています。" & vbCrLf & vbCrLf &
                                "---患者の登録情報を間違えた場合" & vbCrLf &
                                "データユーティリティより修正を行ってください", "") Then Return False
            End If
            If MessageBox.Show("カルテ番号を変更しようとしました。" & vbCrLf &
            "続行しますか", "",
                    MessageBoxButton.YesNo) = MessageBoxResult.No Then Return False
        End If

        ' Takes the bound object back from DataContext, so the saved record is the instance the
        ' bindings edited even if KI was replaced since OpenData.
        KI = DataContext

        ' An empty ShishikiSave gets the same default string used for new records.
        If KI.ShishikiSave = "" Then
            KI.ShishikiSave = "00000000001111111700111111170011111117001111111700"
        End If
        ' The box is normalised by GetPatientNo. The folder move after the write compares this
        ' normalised text with CheckKaruteNo.
        tKarute.Text = gr.GetPatientNo(tKarute.Text)
        If RbMale.IsChecked Then
            KI.Sex = 1
            KI.SexName = "男性"
        Else
            KI.Sex = 2
            KI.SexName = "女性"
        End If

        ' Combo selections are stored as their text, or as empty strings when nothing is selected.
        If CmbIshi.SelectedIndex <> -1 Then
            KI.TantoIshi = CmbIshi.SelectedItem.ToString
        Else
            KI.TantoIshi = ""
        End If
        If CmbEiseishi.SelectedIndex <> -1 Then
            KI.TantoEiseishi = CmbEiseishi.SelectedItem.ToString
        Else
            KI.TantoEiseishi = ""
        End If

        KI.KoketsuatsuFlg = ChkKoketsuatsu.IsChecked
        KI.ShinzoFlg = ChkShinzo.IsChecked
        KI.KanzoFlg = ChkKanzo.IsChecked
        KI.TonyobyoFlg = ChkTonyobyo.IsChecked
        KI.KitsuenFlg = ChkKitsuen.IsChecked
        KI.ZensokuFlg = ChkZensoku.IsChecked
        KI.YotyuiyakuFlg = ChkYotyuiyaku.IsChecked
        KI.KaruteNotReNewFlg = ChkKarute.IsChecked
        KI.KotsuFlg = ChkKotsu.IsChecked
        KI.PHantei = BtnShisyu.Tag
        KI.PHantei1 = BtnShisyu1.DataContext
        KI.PHantei2 = BtnShisyu2.DataContext
        ' Empty or non-date text stores Nothing, which OpenData later shows as an empty box.
        If Not tPHyokabi.Text = "" AndAlso IsDate(tPHyokabi.Text) Then
            KI.PHanteibi = CDate(tPHyokabi.Text)
        Else
            KI.PHanteibi = Nothing
        End If
        ' Categories are rebuilt from the checked buttons in panel order, replacing the stored
        ' list.
        If KI.KanjyaKbn Is Nothing Then
            KI.KanjyaKbn = New List(Of String)
        End If
        KI.KanjyaKbn.Clear()
        For Each tb As ToggleButton In KbnPanel.Children
            If tb.IsChecked Then
                KI.KanjyaKbn.Add(tb.Tag)
            End If
        Next
        ' The interview is attached only when the interview dialog accepted changes. Otherwise KI
        ' keeps its stored Monshin.
        If ChangeMonshinFlg Then
            KI.Monshin = MI
        End If
        ' A failed SetKanjya returns False, so the window stays open with the edit.
        If gr.SetKanjya(KI) Then
            gr.SetLog("KANJYA", KI.KaruteNo, KI.KanjyaMei, "", 0, Nothing, "")
            ' After the write succeeds, the old patient folder is moved to the new number's
            ' folder. ChangeKaruteFlg lets the caller see that the number changed.
            If Not CheckKaruteNo = "" And Not CheckKaruteNo = tKarute.Text Then 'カルテ番号を変えようとした場合
                'カルテデータの上書き
                System.IO.Directory.Move(gr.GetPatientFolder(CheckKaruteNo), gr.GetPatientFolder(tKarute.Text))
                ChangeKaruteFlg = True
            End If
            ' Renewing both baselines makes the next CheckAndSave, including the one in Closing,
            ' find no change and skip the prompt.
            TempKI = KI.Clone
            BaseKI = KI.Clone
            SaveFlg = True
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Opens the calendar on the current birth-date text and writes the picked date back to the
    ''' box.
    ''' </summary>
    Private Sub CmdCal_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal.Click
        Dim cal As New UIHelper(gr, BS)
        cal.Owner = Me
        cal.SelectedDate = tTanjyobi.Text
        If cal.ShowCalendar Then
            tTanjyobi.Text = cal.SelectedDate
        End If
    End Sub

    ''' <summary>
    ''' The log entry is written before deletion. The patient folder is removed recursively, and
    ''' BaseKI is cleared only if Directory.Delete succeeds; a delete error is ignored. PatientNew
    ''' then resets the form before the window closes.
    ''' </summary>
    Private Sub CmdDelete_Click(sender As Object, e As RoutedEventArgs) Handles CmdDelete.Click
        If tKarute.Text = "" Then
            MessageBox.Show("患者を選択してください")
            Exit Sub
        End If
        If MessageBoxResult.Yes = MessageBox.Show("削除しますか", "", MessageBoxButton.YesNo) Then
            ' Logging and deletion need a numeric number. Otherwise both are skipped, but the form
            ' is still reset and the window closed.
            If Not String.IsNullOrEmpty(tKarute.Text) AndAlso IsNumeric(tKarute.Text) Then
                gr.SetLog("KANJYA", tKarute.Text, tName.Text, "削除", 0, Nothing, "")
                Try
                    Directory.Delete(gr.GetPatientFolder(tKarute.Text), True)
                    BaseKI = Nothing
                Catch ex As Exception
                End Try

            End If
            PatientNew()
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Picks a referrer through the patient search and shows the result as "name(number)".
    ''' </summary>
    Private Sub CmdSyokai_Click(sender As Object, e As RoutedEventArgs) Handles CmdSyokai.Click
        Dim cal As New UIHelper(gr, BS)
        cal.Owner = Me
        If cal.PatientSearch() Then
            tSyokai.Text = cal.KI.KanjyaMei & "(" & cal.KI.KaruteNo & ")"
        End If
    End Sub

    Private Sub CmdClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdClear.Click
        tSyokai.Text = ""
    End Sub

    ''' <summary>
    ''' Keeps KI's staff name in step with the combo. With the selection cleared, SelectedItem is
    ''' Nothing, which VB string comparison in CheckData treats as equal to an empty name.
    ''' </summary>
    Private Sub CmbIshi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CmbIshi.SelectionChanged
        KI.TantoIshi = CmbIshi.SelectedItem
    End Sub

    Private Sub CmbEiseishi_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CmbEiseishi.SelectionChanged
        KI.TantoEiseishi = CmbEiseishi.SelectedItem
    End Sub

    ''' <summary>
    ''' The dialog edits the same KI. Whatever KI it holds afterwards is taken back, whether the
    ''' dialog was accepted or not.
    ''' </summary>
    Private Sub CmdKoku_Click(sender As Object, e As RoutedEventArgs) Handles CmdKoku.Click
        Dim kokujyoho As New WinKokuJyoho
        kokujyoho.KI = KI
        kokujyoho.Owner = Me
        kokujyoho.gr = gr
        kokujyoho.BS = BS
        kokujyoho.ShowDialog()
        KI = kokujyoho.KI
    End Sub

    ''' <summary>
    ''' Hides the interview, patient list and QR buttons with their separators. Nothing in this
    ''' class shows them again.
    ''' </summary>
    Public Sub SetPamMode()
        LinMonshin.Visibility = Visibility.Collapsed
        CmdMonshin.Visibility = Visibility.Collapsed
        LinList.Visibility = Visibility.Collapsed
        CmdList.Visibility = Visibility.Collapsed
        LinQR.Visibility = Visibility.Collapsed
        CmdQR.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Hides the QR panel that CmdQR_Click shows.
    ''' </summary>
    Private Sub CmdOClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdOClose.Click
        SQR.Visibility = Windows.Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' BARCODE_TYPE selects the code. 1 (the default) encodes the formatted karte number as a
    ''' numeric QR in process, 2 does nothing, and 3 writes an XML description and has an external
    ''' renderer produce a bitmap. Other values skip image creation and still show the panel.
    ''' QR_HYOJI 1, 2 or 3 chooses large, medium or small output; other values leave the size unset.
    ''' </summary>
    Private Sub CmdQR_Click(sender As Object, e As RoutedEventArgs) Handles CmdQR.Click
        If tKarute.Text = "" Then
            MessageBox.Show("カルテ番号を入力してください")
            Exit Sub
        End If
        Dim BarType As Object = gr.regkey.GetValue("BARCODE_TYPE", 1)
        If BarType = 1 Then
            ' Uses numeric mode, error correction level H and version 1, with a scale of 15, 10 or
            ' 5 chosen below.
            Dim qrCodeEncoder As QRCodeEncoder = New QRCodeEncoder()
            qrCodeEncoder.QRCodeEncodeMode = QRCodeEncoder.ENCODE_MODE.NUMERIC
            qrCodeEncoder.QRCodeErrorCorrect = QRCodeEncoder.ERROR_CORRECTION.H
            qrCodeEncoder.QRCodeVersion = 1

            Select Case gr.regkey.GetValue("QR_HYOJI", 3)
                Case 1
                    qrCodeEncoder.QRCodeScale = 15
                Case 2
                    qrCodeEncoder.QRCodeScale = 10
                Case 3
                    qrCodeEncoder.QRCodeScale = 5
            End Select
            Dim mImage As System.Drawing.Image = qrCodeEncoder.Encode(gr.GetPatientNo(tKarute.Text))
            ' OnLoad caching reads the whole bitmap before the Using block disposes the stream, so
            ' the image stays valid afterwards.
            Using stream = New MemoryStream()
                mImage.Save(stream, System.Drawing.Imaging.ImageFormat.Bmp)
                stream.Seek(0, SeekOrigin.Begin)
                Me.ImgQR.Source = BitmapFrame.Create(stream, BitmapCreateOptions.None, BitmapCacheOption.OnLoad)
                ImgQR.Stretch = System.Windows.Media.Stretch.None
            End Using
        ElseIf BarType = 2 Then
            Exit Sub
        ElseIf BarType = 3 Then
            ' QRInfo carries a timestamp, fixed vendor and software fields, the version from the
            ' registry and the karte number. Items hold three fields in order: the ID, a
            ' one-character comma separator and the patient name.
            Dim QRI As New SyofuQR
            QRI.QRType = New SyofuQR.QRTypeItem
            QRI.QRInfo = New SyofuQR.QRInfoItem
            QRI.QRInfo.DateTime = Now.ToString("yyyyMMddHHmmss")
            QRI.QRInfo.Manufacturer = "Cyvinex"
            QRI.QRInfo.SoftwareName = "Tatsujin Plus"
            QRI.QRInfo.SoftwareVersion = gr.regkey.GetValue("Version", "6.00")
            QRI.QRInfo.XMLID = KI.KaruteNo
            QRI.QRType.Level = "L"

            Select Case gr.regkey.GetValue("QR_HYOJI", 3)
                Case 1
                    QRI.QRType.Size = 12
                Case 2
                    QRI.QRType.Size = 9
                Case 3
                    QRI.QRType.Size = 6
            End Select

            QRI.Items = New ArrayList()
            Dim I1 As New SyofuQR.dataClass
            Dim S As New SyofuQR.dataClass
            Dim I2 As New SyofuQR.dataClass
            I1.length = "NONE"
            I1.type = "UTF-8"
            I1.label = "ID"
            I1.value = KI.KaruteNo
            S.length = "1"
            S.type = "ASCII"
            S.label = "Separator"
            S.value = ","
            I2.length = "NONE"
            I2.type = "UTF-8"
            I2.label = "Name"
            I2.value = KI.KanjyaMei
            QRI.Items.Add(I1)
            QRI.Items.Add(S)
            QRI.Items.Add(I2)

            ' The XML and the bitmap share the base name B<formatted number> in a Temp folder
            ' under Documents. The bitmap is read from that same path after the renderer runs.
            Dim Filename As String = NFil.GetFullPath(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Tatsujin6\Temp\B" & gr.GetPatientNo(KI.KaruteNo) & ".xml")
            Dim Bitname As String = NFil.GetFullPath(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Tatsujin6\Temp\B" & gr.GetPatientNo(KI.KaruteNo) & ".bmp")
            If GlobalRegistry.NXmlClass.SaveXmlClass(Filename, QRI, GetType(SyofuQR), False, Nothing) Then
                Dim proc As System.Diagnostics.Process
                proc = Process.Start(New ProcessStartInfo(NFil.GetFullPath(gr.GetApplicationFolder(), "EspQR\EspQR.exe")) With {
                                    .Arguments = "/I" & Chr(34) & Filename & Chr(34),
                                    .CreateNoWindow = True, .UseShellExecute = False})
                ' Waits about 10 seconds at most: 100 ms, then up to 101 more 100 ms sleeps. A
                ' renderer still running after that is not stopped, and the bitmap is read anyway.
                Thread.Sleep(100)
                Dim WaitCount As Integer = 0
                While proc.HasExited = False
                    Thread.Sleep(100)
                    WaitCount += 1
                    If WaitCount > 100 Then Exit While
                End While
                Dim bi As New BitmapImage
                ' A missing or unreadable bitmap shows an error and leaves the panel hidden.
                If ReadBitmapImageFromStream(bi, Bitname) Then
                    Me.ImgQR.Source = bi
                    ImgQR.Stretch = System.Windows.Media.Stretch.None
                Else
                    MessageBox.Show("松風QR作成中にエラーが発生しました")
                    Exit Sub
                End If

            Else
                MessageBox.Show("松風QR作成中にエラーが発生しました")
                Exit Sub
            End If
        End If
        SQR.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' Cycles the rating 1→2→3→4→5→6→1, colouring the button white, blue, green, yellow, orange and
    ''' red. A Tag outside 1–6 matches no case and changes nothing.
    ''' </summary>
    Private Sub BtnShisyu_Click(sender As Object, e As RoutedEventArgs) Handles BtnShisyu.Click
        Select Case BtnShisyu.Tag
            Case 1
                BtnShisyu.Tag = 2
                BtnShisyu.Background = New SolidColorBrush(Colors.Blue)
            Case 2
                BtnShisyu.Tag = 3
                BtnShisyu.Background = New SolidColorBrush(Colors.Green)
            Case 3
                BtnShisyu.Tag = 4
                BtnShisyu.Background = New SolidColorBrush(Colors.Yellow)
            Case 4
                BtnShisyu.Tag = 5
                BtnShisyu.Background = New SolidColorBrush(Colors.Orange)
            Case 5
                BtnShisyu.Tag = 6
                BtnShisyu.Background = New SolidColorBrush(Colors.Red)
            Case 6
                BtnShisyu.Tag = 1
                BtnShisyu.Background = New SolidColorBrush(Colors.White)
        End Select
    End Sub
    ''' <summary>
    ''' Steps the stage 0→1→2→3→4→0, keeping the number in DataContext and the label in Tag.
    ''' </summary>
    Private Sub BtnShisyu1_Click(sender As Object, e As RoutedEventArgs) Handles BtnShisyu1.Click
        Select Case BtnShisyu1.DataContext
            Case 0
                BtnShisyu1.Tag = "ステージⅠ"
                BtnShisyu1.DataContext = 1
            Case 1
                BtnShisyu1.Tag = "ステージⅡ"
                BtnShisyu1.DataContext = 2
            Case 2
                BtnShisyu1.Tag = "ステージⅢ"
                BtnShisyu1.DataContext = 3
            Case 3
                BtnShisyu1.Tag = "ステージⅣ"
                BtnShisyu1.DataContext = 4
            Case 4
                BtnShisyu1.Tag = ""
                BtnShisyu1.DataContext = 0
        End Select
    End Sub
    ''' <summary>
    ''' Steps the grade 0→1→2→3→0 in the same way.
    ''' </summary>
    Private Sub BtnShisyu2_Click(sender As Object, e As RoutedEventArgs) Handles BtnShisyu2.Click
        Select Case BtnShisyu2.DataContext
            Case 0
                BtnShisyu2.Tag = "グレードＡ"
                BtnShisyu2.DataContext = 1
            Case 1
                BtnShisyu2.Tag = "グレードＢ"
                BtnShisyu2.DataContext = 2
            Case 2
                BtnShisyu2.Tag = "グレードＣ"
                BtnShisyu2.DataContext = 3
            Case 3
                BtnShisyu2.Tag = ""
                BtnShisyu2.DataContext = 0
        End Select
    End Sub
    ''' <summary>
    ''' Clearing the index raises SelectionChanged, which sets KI's doctor name to Nothing.
    ''' </summary>
    Private Sub CmdDrClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdDrClear.Click
        CmbIshi.SelectedIndex = -1
    End Sub

    Private Sub CmdDHClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdDHClear.Click
        CmbEiseishi.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Needs both a number and a name. The uploader runs twice, using registry value DP_UP as its
    ''' result flag. DP_UP is reset to 0, argument "1" checks the licence, then "2 &lt;stored karte
    ''' number&gt;" sends the patient. Each run is polled once a second for about 31 seconds and
    ''' fails unless DP_UP reads 1 afterwards. The window stays disabled behind a progress window
    ''' until the Finally block.
    ''' </summary>
    Private Sub CmdDentalPass_Click(sender As Object, e As RoutedEventArgs) Handles CmdDentalPass.Click
        If String.IsNullOrEmpty(tKarute.Text) OrElse String.IsNullOrEmpty(tName.Text) Then
            Exit Sub
        End If
        Dim WMT As New WinMater()

        Try
            Me.IsEnabled = False
            WMT.PB.Maximum = 2
            WMT.PB.Minimum = 0
            WMT.PB.Value = 0
            WMT.Owner = Me
            WMT.Show()
            Dim procpath As String =
                NFil.GetFullPath(Path.GetDirectoryName(
            System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName),
                    "DentalPassUploader.exe")
            Dim cmdProcSi As New ProcessStartInfo(procpath)
            cmdProcSi.WindowStyle = ProcessWindowStyle.Hidden
            cmdProcSi.Arguments = "1"
            gr.regkey2.SetValue("DP_UP", 0)
            Dim proc As System.Diagnostics.Process = System.Diagnostics.Process.Start(cmdProcSi)
            For I As Integer = 0 To 30
                If proc.HasExited Then Exit For
                Thread.Sleep(1000)
            Next
            If Not gr.regkey2.GetValue("DP_UP", 0) = 1 Then
                MessageBox.Show("ライセンスを確認できませんでした", "確認", MessageBoxButton.OK)
                Exit Sub
            End If
            gr.regkey2.SetValue("DP_UP", 0)
            cmdProcSi.Arguments = "2 " & KI.KaruteNo
            proc = System.Diagnostics.Process.Start(cmdProcSi)
            For I As Integer = 0 To 30
                If proc.HasExited Then Exit For
                Thread.Sleep(1000)
            Next
            If Not gr.regkey2.GetValue("DP_UP", 0) = 1 Then
                MessageBox.Show("患者情報を送信できませんでした", "確認", MessageBoxButton.OK)
                Exit Sub
            End If
            WMT.PB.Value += 1
            ' After a successful upload, the three status values are reset to 0.
            gr.regkey2.SetValue("DP_UP", 0)
            gr.regkey2.SetValue("DP_CID", 0)
            gr.regkey2.SetValue("DP_APO_CID", 0)
        Catch ex As Exception
        Finally
            Me.IsEnabled = True
            WMT.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the two uploader runs of CmdDentalPass_Click without a progress window. It then
    ''' builds a one-page PDF from doc\dp.pdf with instructions and a QR code and shows it in
    ''' WinChartPrint. Any exception ends with the PDF failure message.
    ''' </summary>
    Private Sub CmdDentalPassPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdDentalPassPrint.Click
        Try

            Dim procpath As String =
                NFil.GetFullPath(Path.GetDirectoryName(
            System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName),
                    "DentalPassUploader.exe")
            Dim cmdProcSi As New ProcessStartInfo(procpath)
            cmdProcSi.WindowStyle = ProcessWindowStyle.Hidden
            cmdProcSi.Arguments = "1"
            gr.regkey2.SetValue("DP_UP", 0)
            Dim proc As System.Diagnostics.Process = System.Diagnostics.Process.Start(cmdProcSi)
            For I As Integer = 0 To 30
                If proc.HasExited Then Exit For
                Thread.Sleep(1000)
            Next
            If Not gr.regkey2.GetValue("DP_UP", 0) = 1 Then
                MessageBox.Show("ライセンスを確認できませんでした", "確認", MessageBoxButton.OK)
                Exit Sub
            End If
            gr.regkey2.SetValue("DP_UP", 0)
            cmdProcSi.Arguments = "2 " & KI.KaruteNo
            proc = System.Diagnostics.Process.Start(cmdProcSi)
            For I As Integer = 0 To 30
                If proc.HasExited Then Exit For
                Thread.Sleep(1000)
            Next
            If Not gr.regkey2.GetValue("DP_UP", 0) = 1 Then
                MessageBox.Show("患者情報を送信できませんでした", "確認", MessageBoxButton.OK)
                Exit Sub
            End If
            ' DP_CID is read from the uploader's latest values. CmdDentalPass_Click resets it to 0
            ' after its own run.
            Dim CENTER_ID As Integer = gr.regkey2.GetValue("DP_CID", 0)
            Dim sImageFile As String =
                    Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments),
                                 "Tatsujin6\Image", DateTime.Now.ToString("yyyyMMddHHmmss") & ".png")
            ' The file name is the current timestamp, so each print writes a new PDF into the
            ' Image folder under Documents.
            Dim sPDFFile As String =
                Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments),
                                 "Tatsujin6\Image", DateTime.Now.ToString("yyyyMMddHHmmss") & ".pdf")

            '保存フォルダ作成
            Dim sOutFolder As String = Path.GetDirectoryName(sPDFFile)
            ' If the folder cannot be created, the error is shown and the code continues. doc.Save
            ' then fails into the outer catch.
            If Not NFol.FolderExt(sOutFolder) Then
                Try
                    Directory.CreateDirectory(sOutFolder)
                Catch ex As Exception
                    MessageBox.Show(ex.Message.ToString())
                End Try
            End If

            Using doc As New PDFDocument()
                doc.SerialNumber = "PDF4NET-XXXXX-XXXXX-XXXXX-XXXXX-XXXXX"
                Dim filex As O2S.Components.PDF4NET.PDFFile.PDFFile =
                        O2S.Components.PDF4NET.PDFFile.PDFFile.FromFile(
                            Path.Combine(Path.GetDirectoryName(System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName),
                                                          "doc\dp.pdf"))

                ' Only the template's first page is copied; the text and the QR image are drawn
                ' onto it.
                doc.Pages.Add(filex.ExtractPage(0))
                Dim options As New O2S.Components.PDF4NET.Graphics.Shapes.PDFTextFormatOptions()
                options.BreakLongWords = False
                options.KeepWhiteSpaces = True
                options.LineSpacing = 5
                Dim canvas As PDFCanvas = doc.Pages(0).Canvas
                ' Uses alphanumeric mode, error correction level H, version 5 and scale 15. The
                ' image is later drawn into a 70×70 box.
                Dim qrCodeEncoder As QRCodeEncoder = New QRCodeEncoder()
                qrCodeEncoder.QRCodeEncodeMode = QRCodeEncoder.ENCODE_MODE.ALPHA_NUMERIC
                qrCodeEncoder.QRCodeErrorCorrect = QRCodeEncoder.ERROR_CORRECTION.H
                qrCodeEncoder.QRCodeVersion = 5
                qrCodeEncoder.QRCodeScale = 15
                Dim font As New System.Drawing.Font("Meiryo", 11)
                Dim arial As TrueTypeFont = New TrueTypeFont(font, True, True)
                Dim color As PDFRgbColor = New PDFRgbColor(System.Drawing.Color.Black)
                Dim brush As PDFBrush = New PDFBrush(color) 'brush for text
                ' Two instruction blocks are drawn at x 65, y 560 and y 690, in 500×300 boxes. The
                ' first block is for scanning the QR code; the second is for typing the clinic
                ' code, patient number and birth date by hand.
                Dim S As String = "１．右記QRコードを読み取り、データ送信ボタンを押してください。" & vbCrLf & "２．医院で登録したメールアドレスまたはSMSを選択し、" & vbCrLf & "　　認証コードを受け取ってください。" & vbCrLf & "３．送信された認証コードを入力し、認証するボタンを押して登録完了です。"
                canvas.DrawTextBox(S, arial, brush, 65, 560, 500, 300, options)
                Dim MailS As String = ""
                ' When DP_SMS is 1, the second block also mentions SMS as a way to receive the
                ' code.
                If gr.regkey2.GetValue("DP_SMS", 0) = 1 Then
                    MailS = "メールアドレスまたはSMS"
                Else
                    MailS = "メールアドレス"
                End If
                ' CLng drops the leading zeros of the formatted number. For example, "000123"
                ' prints as 123.
                S = "１．以下を入力して、データ送信ボタンを押してください。" & vbCrLf & "　　・医院コード「" & CENTER_ID.ToString() & "」" & vbCrLf &
                    "　　・患者番号  「" & CLng(gr.GetPatientNo(tKarute.Text)).ToString() & "」" & vbCrLf & "　　・患者様の生年月日" & vbCrLf & "２．医院で登録した" & MailS & "を選択し、認証コードを受け取ってください。" & vbCrLf & "３．送信された認証コードを入力し、認証するボタンを押して登録完了です。"
                canvas.DrawTextBox(S, arial, brush, 65, 690, 500, 300, options)
                Dim bmp As System.Drawing.Image
                Try
                    ' The payload is the center ID, patient number and birth date as yyyyMMdd,
                    ' each followed by a slash. Example: ID 42, number "000123" and birth date
                    ' 1980-04-05 give "42/123/19800405/".
                    bmp = qrCodeEncoder.Encode(CENTER_ID.ToString() & "/" & CLng(gr.GetPatientNo(tKarute.Text)).ToString() & "/" & CDate(tTanjyobi.Text).ToString("yyyyMMdd") & "/")
                Catch ex As Exception

                End Try
                Using Stream = New MemoryStream()
                    bmp.Save(Stream, System.Drawing.Imaging.ImageFormat.Bmp)
                    Stream.Seek(0, SeekOrigin.Begin)
                End Using
                Dim im As O2S.Components.PDF4NET.Graphics.Shapes.PDFImage = New O2S.Components.PDF4NET.Graphics.Shapes.PDFImage(bmp)

                ' Drawn at 452, 545 in a 70×70 box without keeping the aspect ratio; the QR image
                ' is square.
                canvas.DrawImage(im, 452, 545, 70, 70, 0, O2S.Components.PDF4NET.Graphics.Shapes.PDFKeepAspectRatio.None)
                doc.Save(sPDFFile)
                ' The viewer gets the same KI, gr, BS and UI. Its save controls are hidden before
                ' ShowDialog.
                Dim WP As New WinChartPrint With {
                                                .KI = KI, .gr = gr, .BS = BS, .UI = UI}
                WP.PdfV.LoadFile(sPDFFile)
                WP.LinSave.Visibility = Visibility.Collapsed
                WP.CmdSave.Visibility = Visibility.Collapsed
                WP.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("PDFの作成に失敗しました")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the calendar on the rating date, or on today when the box holds no valid date.
    ''' </summary>
    Private Sub CmdPCal_Click(sender As Object, e As RoutedEventArgs) Handles CmdPCal.Click
        Dim cal As New UIHelper(gr, BS)
        cal.Owner = Me
        If IsDate(tPHyokabi.Text) Then
            cal.SelectedDate = CDate(tPHyokabi.Text)
        Else
            cal.SelectedDate = Today
        End If
        If cal.ShowCalendar Then
            tPHyokabi.Text = cal.SelectedDate
        End If
    End Sub
End Class
