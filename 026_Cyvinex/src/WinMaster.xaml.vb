' Shows each item of m as a templated button that displays the item's Meisyo. Clicking a button
' stores that item in SelectedItem and sets DialogResult to True, which closes a window opened
' with ShowDialog. m must be set before the window loads.
Imports Microsoft.Win32
Imports System.Windows.Controls

Public Class WinMaster

    Public Property m As MedicineMaster
    Public Property gr As GlobalRegistry

    Public Property SelectedItem As MedicineMasterItem = Nothing

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        For Each it In m.Items
            Dim BTN As New Button With {.FocusVisualStyle = Nothing, .Height = 40}
            BTN.Template = FindResource("LstTemplate")
            BTN.Tag = it
            BTN.DataContext = it.Meisyo

            AddHandler BTN.Click, AddressOf BTN_Click
            SP.Children.Add(BTN)
        Next

    End Sub
    Private Sub BTN_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        SelectedItem = CType(CType(sender, Button).Tag, MedicineMasterItem)
        DialogResult = True
    End Sub
End Class
