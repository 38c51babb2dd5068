' Dialog for entering or editing one record held in hdGbl: a patient, a category, an item, a date,
' a numeric value and a note. The caller fills BunruiLst, KomokuLst and hdGbl before showing it,
' and on load the category combo and the saved values are shown. Choosing a category rebuilds the
' item radio list and enables or disables the value and date boxes. Save validates the inputs,
' writes them back into hdGbl and closes the dialog with DialogResult True.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Documents
Public Class WinDataSub
    Inherits Window
    ''' <summary>
    ''' The caller must fill both lists and set hdGbl before the window loads; hdGbl supplies the
    ''' initial values and also receives the saved ones.
    ''' </summary>
    Friend KomokuLst As New List(Of HanyoKomoku)
    ''' <summary>
    ''' Combo items are added in this list's order, so a combo index is also an index into
    ''' BunruiLst.
    ''' </summary>
    Friend BunruiLst As New List(Of HanyoBunrui)
    Friend hdGbl As HanyoData
    Friend RowKanjyaMeisyo As String = String.Empty

    ''' <summary>
    ''' gr and BS are only used to build the fresh UIHelper for the patient search; UI, used by the
    ''' calendar button, must be set by the caller.
    ''' </summary>
    Private _gr As GlobalRegistry
    Public Property gr() As GlobalRegistry
        Set(ByVal value As GlobalRegistry)
            _gr = value
        End Set
        Get
            Return _gr
        End Get
    End Property

    Private _BS As BaseSettingInfo
    Public Property BS() As BaseSettingInfo
        Set(ByVal value As BaseSettingInfo)
            _BS = value
        End Set
        Get
            Return _BS
        End Get
    End Property

    Private _UI As UIHelper
    Public Property UI() As UIHelper
        Set(ByVal value As UIHelper)
            _UI = value
        End Set
        Get
            Return _UI
        End Get
    End Property
    Private DataChange As Boolean = False
    Private _KaruteNo As String = ""
    Public Property KaruteNo() As String
        Set(ByVal value As String)
            _KaruteNo = value
        End Set
        Get
            Return _KaruteNo
        End Get
    End Property
    Private Sub WinDataSub_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        Dim bn As HanyoBunrui
        For Each bn In BunruiLst
            CmbBunrui.Items.Add(bn.Meisyo.ToString)
        Next
        LstKomoku.Children.Clear()
        ' SelectKomokuMeisyo only finds buttons that the category handler has already built for
        ' this category, so the category is selected first.
        If String.IsNullOrEmpty(hdGbl.BunruiMeisyo) = False Then
            CmbBunrui.Text = hdGbl.BunruiMeisyo
            If String.IsNullOrEmpty(hdGbl.KomokuMeisyo) = False Then
                SelectKomokuMeisyo(hdGbl.KomokuMeisyo)
            End If
        End If

        ' An unset date is shown as today in yyyy/MM/dd form, the same form the calendar writes.
        If hdGbl.Seteibi = Nothing Then
            tDate.Text = Now.ToString("yyyy/MM/dd")
        Else
            tDate.Text = hdGbl.Seteibi
        End If
        ' The value is shown as saved, negative ones too; none is 0.
        If hdGbl.Value <> 0 Then
            tValue.Text = hdGbl.Value.ToString
        Else
            tValue.Text = "0"
        End If
        tBiko.Text = hdGbl.Biko
    End Sub

    Private Sub CmdCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdCancel.Click
        Me.DialogResult = False

    End Sub

    Private Sub CmdCal1_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdCal1.Click
        ' The calendar opens on the typed date when it parses, else on today; the box changes only
        ' if ShowCalendar reports a pick.
        UI.Owner = Me
        If IsDate(tDate.Text) Then
            UI.SelectedDate = CType(tDate.Text, Date)
        Else
            UI.SelectedDate = Today
        End If
        If UI.ShowCalendar Then
            tDate.Text = UI.SelectedDate.ToString("yyyy/MM/dd")
        End If
    End Sub

    Private Sub CmdKarute_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdKarute.Click
        ' A new local UIHelper hides the UI property here; only a confirmed search updates
        ' KaruteNo and the shown name.
        Dim UI As New UIHelper(gr, BS)
        UI.Owner = Me
        If UI.PatientSearch Then
            KaruteNo = UI.KI.KaruteNo
            tKanjya.Text = UI.KI.KanjyaMei
        End If
    End Sub

    Private Sub CmdSave_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdSave.Click
        DataSave()
    End Sub
    Private Sub DataSave()
        ' Checks run in the order patient, category, item, date; the first failure shows its
        ' message and returns, leaving the dialog open and hdGbl untouched.
        If tKanjya.Text = "" Then
            System.Windows.MessageBox.Show("患者を選択して下さい")
            Return
        End If
        If CmbBunrui.SelectedIndex = -1 Then
            System.Windows.MessageBox.Show("分類名を選択して下さい")
            Return
        End If
        Dim kName As String = FindKomokuMeisyo()
        If kName = String.Empty Then
            System.Windows.MessageBox.Show("項目名を選択して下さい")
            Return
        End If
        ' An empty date is allowed and stored as Nothing; only non-empty text that does not parse
        ' is rejected.
        If tDate.Text <> "" AndAlso Not IsDate(tDate.Text) Then
            System.Windows.MessageBox.Show("日付を正しく入力して下さい")
            Return
        End If
        hdGbl.BunruiMeisyo = CmbBunrui.SelectedItem.ToString
        hdGbl.KomokuMeisyo = kName
        hdGbl.KaruteNo = KaruteNo
        If tDate.Text = "" Then
            hdGbl.Seteibi = Nothing
        Else
            hdGbl.Seteibi = CType(tDate.Text, Date)
        End If
        ' Non-numeric text is stored as 0 rather than refused, e.g. "12.5" gives 12.5 but "abc"
        ' gives 0.
        If String.IsNullOrEmpty(tValue.Text) = False AndAlso IsNumeric(tValue.Text) Then
            hdGbl.Value = CType(tValue.Text, Double)
        Else
            hdGbl.Value = 0
        End If
        hdGbl.Biko = tBiko.Text
        ' Setting DialogResult closes the dialog, and the caller reads the result from hdGbl.
        Me.DialogResult = True
    End Sub
    Private Function FindKomokuMeisyo() As String
        Dim i As Integer
        Dim rButton As RadioButton
        ' The panel alternates radio buttons and separator lines, so only RadioButton children are
        ' checked; the first checked one gives the item name from its HanyoKomoku DataContext, and
        ' none checked gives an empty string.
        For i = 0 To LstKomoku.Children.Count - 1
            If TypeOf LstKomoku.Children(i) Is RadioButton Then
                rButton = CType(LstKomoku.Children(i), RadioButton)
                If rButton.IsChecked = True Then
                    Return CType(rButton.DataContext, HanyoKomoku).KomokuMeisyo
                End If
            End If
        Next
        Return String.Empty
    End Function
    Private Sub SelectKomokuMeisyo(ByVal meisyo As String)
        Dim i As Integer
        Dim rButton As RadioButton
        For i = 0 To LstKomoku.Children.Count - 1
            If TypeOf LstKomoku.Children(i) Is RadioButton Then
                rButton = CType(LstKomoku.Children(i), RadioButton)
                ' Tag holds the same KomokuMeisyo that MakeKomokuList stored, so this matches by
                ' name and checks only the first match.
                If rButton.Tag.Equals(meisyo) Then
                    rButton.IsChecked = True
                    Exit For
                End If
            End If
        Next
    End Sub

    Private Sub CmbBunrui_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbBunrui.SelectionChanged
        If CmbBunrui.SelectedIndex = -1 Then Exit Sub
        LstKomoku.Children.Clear()
        MakeKomokuList(CmbBunrui.SelectedItem.ToString)
        ' SelectedIndex indexes BunruiLst, relying on the combo having been filled in that list's
        ' order. With ValueFlg off the value is reset to "0", so DataSave stores 0.
        If Not BunruiLst(CmbBunrui.SelectedIndex).ValueFlg Then
            tValue.IsEnabled = False
            tValue.Text = "0"
        Else
            tValue.IsEnabled = True
        End If
        ' With DateFlg off only the controls are disabled; the date text stays and DataSave still
        ' stores it.
        If Not BunruiLst(CmbBunrui.SelectedIndex).DateFlg Then
            tDate.IsEnabled = False
            CmdCal1.IsEnabled = False
        Else
            tDate.IsEnabled = True
            CmdCal1.IsEnabled = True
        End If
    End Sub
    Private Sub MakeKomokuList(ByVal meisyo As String)
        ' Only items whose BunruiMeisyo equals the chosen category name are listed, in KomokuLst
        ' order.
        Dim ab = From a In KomokuLst _
                     Where a.BunruiMeisyo = meisyo
        Dim rButton As RadioButton
        For Each k As HanyoKomoku In ab
            rButton = New RadioButton
            rButton.FocusVisualStyle = Nothing
            rButton.Height = 40
            ' Tag is read by SelectKomokuMeisyo and DataContext by FindKomokuMeisyo. The buttons
            ' share this panel as parent, so they form one group with at most one checked.
            rButton.Tag = k.KomokuMeisyo
            rButton.DataContext = k
            rButton.Template = CType(Me.FindResource("ButtonTemplateKomoku"), ControlTemplate)
            LstKomoku.Children.Add(rButton)
            ' A dashed line of thickness 1, 600 wide with dashes and gaps of 2 stroke widths each,
            ' follows every button as a separator.
            Dim ln As New Line
            ln.Stroke = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#B6B6CB"), Color))
            ln.StrokeThickness = 1
            ln.X1 = 0
            ln.X2 = 600
            ln.Y1 = 0
            ln.Y2 = 0
            Dim Dc As New DoubleCollection
            Dc.Add(2)
            Dc.Add(2)
            ln.StrokeDashArray = Dc
            LstKomoku.Children.Add(ln)
        Next
    End Sub
    ''' <summary>
    ''' Asks about saving only when DataChange is set: Yes runs DataSave and returns True, No clears
    ''' the flag and returns True, Cancel returns False so the caller can stop.
    ''' </summary>
    Private Function DataCheck() As Boolean
        'データー保存確認
        If DataChange = False Then Return True
        Select Case MessageBox.Show("データを保存しますか", "", MessageBoxButton.YesNoCancel)
            Case MessageBoxResult.Yes
                DataSave()
                Return True
            Case MessageBoxResult.No
                DataChange = False
                Return True
            Case MessageBoxResult.Cancel
                Return False
        End Select
    End Function

End Class
