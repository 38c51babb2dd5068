''' <summary>
''' Lists every registered patient (the KI file of each numeric patient folder). A patient picked
''' with OK or a double click is returned in KI with ReturnMasterFlg set.
''' </summary>
Public Class WinKanjyaList
    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public Property UI As UIHelper
    Public Property KI As KanjyaItem
    Public Property ReturnMasterFlg As Boolean = False

    Private All As List(Of KanjyaItem)

    ''' <summary>The registered patients of the data folder, by chart number.</summary>
    Public Shared Function LoadList(gr As GlobalRegistry) As List(Of KanjyaItem)
        Dim lst As New List(Of KanjyaItem)
        For Each d In New IO.DirectoryInfo(gr.BaseFolder).GetDirectories()
            If IsNumeric(d.Name) AndAlso d.GetFiles("KI*.xml").Length > 0 Then
                Dim k = gr.GetKanjya(d.Name, True)
                If k.KanjyaMei <> "" Then lst.Add(k)
            End If
        Next
        Return lst.OrderBy(Function(c) CLng(c.KaruteNo)).ToList
    End Function

    ''' <summary>Patients whose number, name or reading contains the text.</summary>
    Public Shared Function Filter(lst As List(Of KanjyaItem), text As String) As List(Of KanjyaItem)
        If text = "" Then Return lst
        Return lst.Where(Function(c) c.KaruteNo.Contains(text) OrElse c.KanjyaMei.Contains(text) OrElse c.Furigana.Contains(text)).ToList
    End Function

    Private Sub WinKanjyaList_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        All = LoadList(gr)
        Lst.ItemsSource = All
        tSearch.Focus()
    End Sub

    Private Sub tSearch_TextChanged(sender As Object, e As TextChangedEventArgs) Handles tSearch.TextChanged
        If All IsNot Nothing Then Lst.ItemsSource = Filter(All, tSearch.Text)
    End Sub

    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles CmdOK.Click, Lst.MouseDoubleClick
        If Lst.SelectedItem Is Nothing Then Exit Sub
        KI = CType(Lst.SelectedItem, KanjyaItem)
        ReturnMasterFlg = True
        DialogResult = True
    End Sub
End Class
