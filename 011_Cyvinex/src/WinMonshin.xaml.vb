' A modal WPF dialog that edits one questionnaire record (a MonshinItem) through a working copy.
' Before showing it, the caller sets gr and BS and may set MI, which can be Nothing for a new
' record. Loaded fills the combo boxes from fixed arrays and four XML master lists, then OpenData
' clones MI into TempMI and copies its values into the controls. Every close path goes through
' MainWindow_Closing: DataClsSet writes the controls back into TempMI, and DataCheck compares the
' result with MI. If anything differs, MI is replaced by TempMI and DialogResult becomes True;
' otherwise it becomes False.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports Microsoft.Win32
Imports System.Collections.Generic


Public Class WinMonshin

    ''' <summary>
    ''' シートとコントロールのデータ交換クラス
    ''' </summary>
    ''' <remarks></remarks>
    Inherits System.Windows.Window


    ''' <summary>
    ''' Backing field for gr. It must be set before Loaded runs, because Loaded reads BaseFolder
    ''' from it to find the master XML files.
    ''' </summary>
    Dim _gr As GlobalRegistry

    Public Property gr() As GlobalRegistry
        'シートから参照
        Get
            Return Me._gr
        End Get
        'シートから設定
        Set(ByVal value As GlobalRegistry)
            Me._gr = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for BS. Loaded reads Monshin1Name and Monshin2Name from it without a null
    ''' check, so it must be set before the window is shown.
    ''' </summary>
    Private _BS As BaseSettingInfo

    Public Property BS() As BaseSettingInfo
        'シートから参照
        Get
            Return Me._BS
        End Get
        'シートから設定
        Set(ByVal value As BaseSettingInfo)
            Me._BS = value
        End Set
    End Property

    ''' <summary>
    ''' The caller's record. It may be Nothing, and it is replaced by the edited working copy only
    ''' when DataCheck finds a difference on close.
    ''' </summary>
    Dim _MI As Cyvinex.MonshinItem

    Public Property MI() As Cyvinex.MonshinItem

        'シートから参照
        Get
            Return Me._MI
        End Get
        'シートから設定
        Set(value As Cyvinex.MonshinItem)
            Me._MI = value
        End Set

    End Property

    ''' <summary>
    ''' Working copy, either a clone of MI or a new item. It is the window's DataContext and is the
    ''' object DataClsSet fills and DataCheck compares.
    ''' </summary>
    Dim _TempMI As Cyvinex.MonshinItem

    Public Property TempMI() As Cyvinex.MonshinItem

        'シートから参照
        Get
            Return Me._TempMI
        End Get
        'シートから設定
        Set(value As Cyvinex.MonshinItem)
            Me._TempMI = value
        End Set

    End Property

    '作業開始時間
    Private ReadOnly HaburashiJikan() As String
    ''' <summary>
    ''' The choice lists hold text and are converted back with CInt in DataClsSet. Only
    ''' HaburashiJikan has an empty first entry; an empty text is stored as 0 in both cases.
    ''' </summary>
    Private ReadOnly SuiminJikan() As String
    ''' <summary>
    ''' True from the constructor until the end of Loaded, so the Checked handlers of the two Yes/No
    ''' radio pairs do nothing while OpenData sets the radios. OpenData calls the EnabledChange
    ''' methods itself.
    ''' </summary>
    Private NotRbAction As Boolean

    ''' <summary>
    ''' 初期化
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        HaburashiJikan = {"", "1", "3", "5", "7", "10"}

        SuiminJikan = {"3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15"}

        ' Set before InitializeComponent, so Checked events raised while the XAML loads are also
        ' ignored.
        NotRbAction = True

        'デザイナでサポートされています。
        InitializeComponent()

        'レジストリからフォント名を設定
        Try

            Dim asmdir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)

            'レジストリからGaiji.tteのパスを取得し、#EUDC でカスタマイズ済フォントが存在すればそれを使う。
            Dim sl As New List(Of String)
            ' Any failure here, such as a missing key, an unreadable value or a denied registry
            ' read, leaves the XAML font in place, because the exception is swallowed and the
            ' window still opens.
            Using reg As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Cyvinex\DE")

                If reg IsNot Nothing Then

                    Dim regtext As String = CType(reg.GetValue("GAIJI", ""), String)
                    If regtext <> "" Then

                        If IO.File.Exists(regtext) Then
                            ' The font is switched only when the registry value names an existing
                            ' file whose name is exactly EUDC.TTE.
                            If IO.Path.GetFileName(regtext) = "EUDC.TTE" Then
                                ' WPF reads a comma-separated family list as fallbacks, and a
                                ' folder path followed by #EUDC names the EUDC family inside that
                                ' folder. For example, C:\Fonts\EUDC.TTE becomes
                                ' "Meiryo,C:/Fonts/#EUDC" after the slashes are turned around.
                                Dim regeudc As String = IO.Path.Combine(IO.Path.GetDirectoryName(regtext), "#EUDC")
                                regeudc = regeudc.Replace("\", "/")
                                sl.Add("Meiryo")
                                sl.Add(regeudc)
                                ' Replaces the GlobalFont entry in this window's own resources, so
                                ' controls that look the key up here get the new family.
                                Me.Resources("GlobalFont") = New System.Windows.Media.FontFamily(String.Join(",", sl.ToArray))
                            End If
                        End If

                    End If
                End If
            End Using

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' ウインドハンドル
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        'コントロールからデータ集計を行う
        Call DataClsSet()

        '集計結果データにて比較を行う
        If DataCheck() = True Then
            ' MI now points at the working object itself, so the caller reads the edited record
            ' from MI after the dialog returns True.
            Me.MI = TempMI
            Me.DialogResult = True
        Else
            ' False means every compared field matched, and MI keeps its original object.
            Me.DialogResult = False
        End If

    End Sub

    ''' <summary>
    ''' 初期表示設定
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' The lists must be filled before OpenData sets the combo texts, so stored values such as
        ' "5" match an existing item.
        For Each s In HaburashiJikan
            Me.CmbHaburashiJikan.Items.Add(s)
        Next

        For Each s In SuiminJikan
            Me.CmbSuiminJikan.Items.Add(s)
        Next

        '（マスターファイルのロード
        Dim bk1 As List(Of BikoMasterItem) = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(Me.gr.BaseFolder, "Master\MonshinS1.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        If bk1 Is Nothing Then
            bk1 = New List(Of BikoMasterItem)
        End If

        Dim bk2 As List(Of BikoMasterItem) = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(Me.gr.BaseFolder, "Master\MonshinS2.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        If bk2 Is Nothing Then
            bk2 = New List(Of BikoMasterItem)
        End If

        Dim bk3 As List(Of BikoMasterItem) = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(Me.gr.BaseFolder, "Master\MonshinS3.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        If bk3 Is Nothing Then
            bk3 = New List(Of BikoMasterItem)
        End If

        Dim bk4 As List(Of BikoMasterItem) = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(Me.gr.BaseFolder, "Master\MonshinS4.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        If bk4 Is Nothing Then
            bk4 = New List(Of BikoMasterItem)
        End If

        'コンボボックス表示用

        For Each bk As BikoMasterItem In bk1
            ' Only Meisyo is shown. MonshinS1 feeds CmbSyokuseikatsu, S2 feeds CmbHaburashi, S3
            ' feeds CmbChiryoOther and S4 feeds CmbSyukantekiInryo.
            Me.CmbSyokuseikatsu.Items.Add(bk.Meisyo)
        Next

        For Each bk As BikoMasterItem In bk2
            Me.CmbHaburashi.Items.Add(bk.Meisyo)
        Next

        For Each bk As BikoMasterItem In bk3
            Me.CmbChiryoOther.Items.Add(bk.Meisyo)
        Next

        For Each bk As BikoMasterItem In bk4
            Me.CmbSyukantekiInryo.Items.Add(bk.Meisyo)
        Next

        ' An empty name keeps the label text from the XAML.
        If BS.Monshin1Name <> "" Then
            t1.Text = BS.Monshin1Name
        End If

        If BS.Monshin2Name <> "" Then
            t2.Text = BS.Monshin2Name
        End If

        ' OpenData runs while the radio handlers are still suppressed. Clearing the flag
        ' afterwards lets later user clicks enable or disable the related inputs.
        Call OpenData()
        NotRbAction = False

    End Sub

    ''' <summary>
    ''' クリアボタンクリックハンドル
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CmdDelete_Click(sender As Object, e As RoutedEventArgs) Handles CmdDelete.Click

        'クリアを行う
        Call CrearControl()
        ' Close raises Closing, which saves the cleared controls. Clearing therefore stores an
        ' emptied record whenever it differs from MI.
        Me.Close()

    End Sub

    ''' <summary>
    ''' 閉じるボタンクリックハンドル
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CmbClose(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        ' There is no cancel path: this close also goes through Closing, so edits are kept
        ' whenever they differ from MI.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only Checked is handled, so each pair reacts once per change, for the button that became
    ''' checked.
    ''' </summary>
    Private Sub RbSyukantekiInryo_Changed(sender As Object, e As RoutedEventArgs) Handles RbSyukantekiInryoYes.Checked, RbSyukantekiInryoNo.Checked
        If NotRbAction Then Return
        RbSyukantekiInryoEnabledChange()
    End Sub

    Private Sub RbKitsuen2_Changed(sender As Object, e As RoutedEventArgs) Handles RbKitsuen2Yes.Checked, RbKitsuen2No.Checked
        If NotRbAction Then Return
        RbKitsuen2EnabledChange()
    End Sub

    Private Sub RbSyukantekiInryoEnabledChange()
        ' Yes enables the combo and empties it. No only disables it, so its text stays and
        ' DataClsSet still saves it to SyukantekiInryoString.
        If Me.RbSyukantekiInryoYes.IsChecked = True Then

            Me.CmbSyukantekiInryo.IsEnabled = True
            Me.CmbSyukantekiInryo.Text = ""

        ElseIf Me.RbSyukantekiInryoNo.IsChecked = True Then

            Me.CmbSyukantekiInryo.IsEnabled = False

        End If
    End Sub

    Private Sub RbKitsuen2EnabledChange()
        ' Works the same way as the drinking pair: Yes enables and empties tKitsuen, and No
        ' disables it but leaves its text to be saved.
        If Me.RbKitsuen2Yes.IsChecked = True Then

            Me.tKitsuen.IsEnabled = True
            Me.tKitsuen.Text = ""

        ElseIf Me.RbKitsuen2No.IsChecked = True Then

            Me.tKitsuen.IsEnabled = False

        End If
    End Sub

    ''' <summary>
    ''' データの上がり下がりを比較チェック
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DataCheck()

        Dim B As MonshinItem
        If Me.MI Is Nothing Then
            B = New MonshinItem
        Else
            ' Compares against a clone of MI, or against a fresh item when MI is Nothing. In the
            ' second case any non-default entry counts as a change.
            B = DirectCast(Me.MI.Clone(), MonshinItem)
        End If
        Dim T As MonshinItem = Me.TempMI

        ' Each check returns True at the first difference. The function relies on DataClsSet
        ' having already copied the controls into TempMI.
        If B.HaburashiSyukan1 <> T.HaburashiSyukan1 Then
            Return True
        End If

        If B.HaburashiSyukan2 <> T.HaburashiSyukan2 Then
            Return True
        End If

        If B.HaburashiSyukan3 <> T.HaburashiSyukan3 Then
            Return True
        End If

        If B.HaburashiSyukan4 <> T.HaburashiSyukan4 Then
            Return True
        End If

        If B.HaburashiSyukan5 <> T.HaburashiSyukan5 Then
            Return True
        End If

        If B.HaburashiJikan <> T.HaburashiJikan Then
            Return True
        End If

        If B.HaburashiSyurui1 <> T.HaburashiSyurui1 Then
            Return True
        End If

        If B.HaburashiSyurui2 <> T.HaburashiSyurui2 Then
            Return True
        End If

        If B.HaburashiSyurui3 <> T.HaburashiSyurui3 Then
            Return True
        End If

        ' Compares the radio buttons, not T. If B.KansyokuKbn is not 1, 2 or 3 (0 on a new item),
        ' T.KansyokuKbn is compared instead.
        Select Case B.KansyokuKbn

            Case 1
                If Me.RbKansyokuKisoku.IsChecked = False Then
                    Return True
                End If

            Case 2
                If Me.RbKansyokuFukisoku.IsChecked = False Then
                    Return True
                End If

            Case 3
                If Me.RbKansyokuShinai.IsChecked = False Then
                    Return True
                End If

            Case Else
                If B.KansyokuKbn <> T.KansyokuKbn Then
                    Return True
                End If

        End Select

        ' The rest of the fields use the same first-difference rule, written as one ElseIf chain.
        If B.SyukantekiInryoFlg <> T.SyukantekiInryoFlg Then
            Return True

        ElseIf B.SyukantekiInryoString <> T.SyukantekiInryoString Then
            Return True

        ElseIf B.Kitsuen2Flg <> T.Kitsuen2Flg Then
            Return True

        ElseIf B.KitsuenString <> T.KitsuenString Then
            Return True

        ElseIf B.SuiminJikan <> T.SuiminJikan Then
            Return True

        ElseIf B.Kitsuen3Flg <> T.Kitsuen3Flg Then
            Return True

        ElseIf B.Syokuseikatsu <> T.Syokuseikatsu Then
            Return True

        ElseIf B.Haburashi <> T.Haburashi Then
            Return True

        ElseIf B.ChiryoCIn <> T.ChiryoCIn Then
            Return True

        ElseIf B.ChiryoCC <> T.ChiryoCC Then
            Return True

        ElseIf B.ChiryoCP <> T.ChiryoCP Then
            Return True

        ElseIf B.ChiryoP <> T.ChiryoP Then
            Return True

        ElseIf B.ChiryoB1 <> T.ChiryoB1 Then
            Return True

        ElseIf B.ChiryoB2 <> T.ChiryoB2 Then
            Return True

        ElseIf B.ChiryoOther <> T.ChiryoOther Then
            Return True
        End If

        T = Nothing

        ' Reached only when every compared field is equal, so the caller gets False and MI stays
        ' untouched.
        Return False

    End Function

    ''' <summary>
    ''' データオープン
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OpenData()

        ' With no record, a new item is bound and the controls keep their XAML defaults.
        ' DataClsSet later reads those defaults into the new item.
        If Me.MI Is Nothing Then
            Me.TempMI = New Cyvinex.MonshinItem
            Me.DataContext = Me.TempMI
            Exit Sub
        Else
            ' A clone, so edits never touch MI until Closing decides to replace it.
            Me.TempMI = DirectCast(Me.MI.Clone(), MonshinItem)
        End If

        Me.DataContext = Me.TempMI

        With Me.TempMI

            Me.ChkHaburashiSyukan1.IsChecked = .HaburashiSyukan1
            Me.ChkHaburashiSyukan2.IsChecked = .HaburashiSyukan2
            Me.ChkHaburashiSyukan3.IsChecked = .HaburashiSyukan3
            Me.ChkHaburashiSyukan4.IsChecked = .HaburashiSyukan4
            Me.ChkHaburashiSyukan5.IsChecked = .HaburashiSyukan5

            ' A value of 0 means not set and shows as an empty entry. For example, 10 becomes
            ' "10", which matches a list item.
            If .HaburashiJikan = 0 Then
                Me.CmbHaburashiJikan.Text = ""
            Else
                Me.CmbHaburashiJikan.Text = .HaburashiJikan.ToString
            End If

            Me.ChkHaburashiSyurui1.IsChecked = .HaburashiSyurui1
            Me.ChkHaburashiSyurui2.IsChecked = .HaburashiSyurui2
            Me.ChkHaburashiSyurui3.IsChecked = .HaburashiSyurui3

            ' Any other value leaves the three radios as the XAML set them. DataClsSet then keeps
            ' the stored value if none of them is checked.
            Select Case .KansyokuKbn
                Case 1
                    Me.RbKansyokuKisoku.IsChecked = True
                Case 2
                    Me.RbKansyokuFukisoku.IsChecked = True
                Case 3
                    Me.RbKansyokuShinai.IsChecked = True
            End Select

            ' False and any unset state both check No.
            If .SyukantekiInryoFlg = True Then
                Me.RbSyukantekiInryoYes.IsChecked = True
            Else
                Me.RbSyukantekiInryoNo.IsChecked = True
            End If

            If .Kitsuen2Flg = True Then
                Me.RbKitsuen2Yes.IsChecked = True
            Else
                Me.RbKitsuen2No.IsChecked = True
            End If

            ' Called directly because NotRbAction blocks the Checked handlers during loading.
            Call RbKitsuen2EnabledChange()
            Call RbSyukantekiInryoEnabledChange()

            ' Must come after the EnabledChange calls, which empty the combo and the text box when
            ' "Yes" is checked; in the other order the stored text would be lost.
            Me.CmbSyukantekiInryo.Text = .SyukantekiInryoString
            Me.tKitsuen.Text = .KitsuenString

            ' The sleep list has no empty item, so 0 shows as blank text rather than a selection.
            If .SuiminJikan = 0 Then
                Me.CmbSuiminJikan.Text = ""
            Else
                Me.CmbSuiminJikan.Text = .SuiminJikan.ToString
            End If

            Me.ChkKitsuen.IsChecked = TempMI.Kitsuen3Flg

            Me.CmbSyokuseikatsu.Text = TempMI.Syokuseikatsu
            Me.CmbHaburashi.Text = TempMI.Haburashi

            Me.ChkChiryoCIn.IsChecked = TempMI.ChiryoCIn
            Me.ChkChiryoCC.IsChecked = TempMI.ChiryoCC
            Me.ChkChiryoCP.IsChecked = TempMI.ChiryoCP
            Me.ChkChiryoP.IsChecked = TempMI.ChiryoP
            Me.ChkChiryoB1.IsChecked = TempMI.ChiryoB1
            Me.ChkChiryoB2.IsChecked = TempMI.ChiryoB2

            Me.CmbChiryoOther.Text = TempMI.ChiryoOther

        End With

    End Sub

    ''' <summary>
    ''' コントロールのクリーン
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CrearControl()

        ' Resets every input. It runs with the radio handlers active, because it is only reached
        ' after Loaded.
        Me.ChkHaburashiSyukan1.IsChecked = False
        Me.ChkHaburashiSyukan2.IsChecked = False
        Me.ChkHaburashiSyukan3.IsChecked = False
        Me.ChkHaburashiSyukan4.IsChecked = False
        Me.ChkHaburashiSyukan5.IsChecked = False
        Me.ChkHaburashiSyurui1.IsChecked = False
        Me.ChkHaburashiSyurui2.IsChecked = False
        Me.ChkHaburashiSyurui3.IsChecked = False

        Me.CmbHaburashiJikan.SelectedIndex = -1

        ' After clearing, the defaults are regular meals and Yes for both radios.
        Me.RbKansyokuKisoku.IsChecked = True
        Me.RbSyukantekiInryoYes.IsChecked = True
        Me.RbKitsuen2Yes.IsChecked = True
        ' Checking Yes above has just enabled and emptied the combo through its handler, so it is
        ' disabled again here. tKitsuen on the next line works the same way.
        Me.CmbSyukantekiInryo.IsEnabled = False
        Me.tKitsuen.IsEnabled = False
        Me.CmbSyukantekiInryo.Text = ""
        ' Clears the selection the same way as the brushing-time combo.
        Me.CmbSuiminJikan.SelectedIndex = -1

        Me.ChkKitsuen.IsChecked = False

        Me.CmbSyokuseikatsu.Text = ""
        Me.CmbHaburashi.Text = ""

        Me.ChkChiryoCIn.IsChecked = False
        Me.ChkChiryoCC.IsChecked = False
        Me.ChkChiryoCP.IsChecked = False
        Me.ChkChiryoP.IsChecked = False
        Me.ChkChiryoB1.IsChecked = False
        Me.ChkChiryoB2.IsChecked = False

        Me.tKitsuen.Text = ""

        Me.CmbChiryoOther.Text = ""

    End Sub

    ''' <summary>
    ''' コントロールからのデータ転写
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DataClsSet()

        ' Called from Closing before DataCheck, and copies every control into TempMI.
        With Me.TempMI

            .HaburashiSyukan1 = Me.ChkHaburashiSyukan1.IsChecked.Value
            .HaburashiSyukan2 = Me.ChkHaburashiSyukan2.IsChecked.Value
            .HaburashiSyukan3 = Me.ChkHaburashiSyukan3.IsChecked.Value
            .HaburashiSyukan4 = Me.ChkHaburashiSyukan4.IsChecked.Value
            .HaburashiSyukan5 = Me.ChkHaburashiSyukan5.IsChecked.Value

            ' Empty text maps back to 0, matching the 0-to-empty mapping in OpenData. For example,
            ' "7" becomes 7.
            If Me.CmbHaburashiJikan.Text <> "" Then
                Me.TempMI.HaburashiJikan = CInt(Me.CmbHaburashiJikan.Text)
            Else
                Me.TempMI.HaburashiJikan = 0
            End If

            .HaburashiSyurui1 = Me.ChkHaburashiSyurui1.IsChecked.Value
            .HaburashiSyurui2 = Me.ChkHaburashiSyurui2.IsChecked.Value
            .HaburashiSyurui3 = Me.ChkHaburashiSyurui3.IsChecked.Value

            ' If no radio is checked, KansyokuKbn keeps the value from the clone, or 0 on a new
            ' item. This is the case DataCheck's Case Else compares.
            If Me.RbKansyokuKisoku.IsChecked = True Then
                Me.TempMI.KansyokuKbn = 1
            ElseIf Me.RbKansyokuFukisoku.IsChecked = True Then
                Me.TempMI.KansyokuKbn = 2
            ElseIf Me.RbKansyokuShinai.IsChecked = True Then
                Me.TempMI.KansyokuKbn = 3
            End If

            If Me.RbSyukantekiInryoYes.IsChecked = True Then
                Me.TempMI.SyukantekiInryoFlg = True
            ElseIf Me.RbSyukantekiInryoNo.IsChecked = True Then
                Me.TempMI.SyukantekiInryoFlg = False
            End If

            ' Stored even while the combo is disabled because No is checked.
            Me.TempMI.SyukantekiInryoString = Me.CmbSyukantekiInryo.Text

            If Me.RbKitsuen2Yes.IsChecked = True Then
                Me.TempMI.Kitsuen2Flg = True
            ElseIf Me.RbKitsuen2No.IsChecked = True Then
                Me.TempMI.Kitsuen2Flg = False
            End If

            ' Same as above: stored even while tKitsuen is disabled.
            Me.TempMI.KitsuenString = Me.tKitsuen.Text

            If Me.CmbSuiminJikan.Text <> "" Then
                Me.TempMI.SuiminJikan = CInt(Me.CmbSuiminJikan.Text)
            Else
                Me.TempMI.SuiminJikan = 0
            End If


            ' The remaining checkbox and combo values are copied one to one into the matching
            ' fields.
            .Kitsuen3Flg = Me.ChkKitsuen.IsChecked.Value
            Me.TempMI.Syokuseikatsu = Me.CmbSyokuseikatsu.Text
            Me.TempMI.Haburashi = Me.CmbHaburashi.Text

            .ChiryoCIn = Me.ChkChiryoCIn.IsChecked.Value
            .ChiryoCC = Me.ChkChiryoCC.IsChecked.Value
            .ChiryoCP = Me.ChkChiryoCP.IsChecked.Value
            .ChiryoP = Me.ChkChiryoP.IsChecked.Value
            .ChiryoB1 = Me.ChkChiryoB1.IsChecked.Value
            .ChiryoB2 = Me.ChkChiryoB2.IsChecked.Value

            Me.TempMI.ChiryoOther = Me.CmbChiryoOther.Text

        End With

    End Sub


End Class
