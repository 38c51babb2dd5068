''' <summary>
''' Maintains a catalogue of case entries, each holding a category, a name and a JPEG stored under
''' the base folder and keyed by its ID. On load, category names from SyoreiKbn.xml fill both combo
''' boxes, the entries load from Syorei.xml, and the caller's ImageFile is previewed. Choosing a
''' filter category rebuilds one radio button per matching entry. Clicking a button previews that
''' entry's picture and makes it the current entry. Save either edits the current entry or, if there
''' is none, adds a new one with ImageFile copied as its picture. Save and delete both rewrite the
''' whole list to Syorei.xml.
''' </summary>
Public Class WinSyorei
    Public gr As GlobalRegistry
    Private ml As Syorei
    Public XMLFile As String
    Public ImageFile As String

    ''' <summary>
    ''' The entry picked from the list; while it is Nothing, save creates a new entry instead of
    ''' editing one.
    ''' </summary>
    Private NowSI As SyoreiItem

    Private Sub MakeList()
        ' Kbn is compared with the selected filter item, which is one of the category name strings
        ' added on load.
        Dim al As IEnumerable(Of SyoreiItem) = From f In ml.Items Where f.Kbn = CmbKbn.SelectedItem
        Lst.Children.Clear()
        For Each d In al
            Dim b As New RadioButton
            b.FocusVisualStyle = Nothing
            b.Template = FindResource("ButtonTemplate")
            b.Width = 160
            b.Height = 30
            b.DataContext = d
            b.Margin = New Thickness(0, 10, 0, 0)
            Lst.Children.Add(b)
            AddHandler b.Click, AddressOf Button_Click
        Next
    End Sub

    Private Sub CmbKbn_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbKbn.SelectionChanged
        MakeList()
    End Sub

    Private Sub Button_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim r As RadioButton = CType(sender, RadioButton)
        Dim bm As New Media.Imaging.BitmapImage
        Dim d As SyoreiItem = CType(r.DataContext, SyoreiItem)
        ' The picture path comes from the ID, so an entry with ID 7 shows Master\Syorei\7.jpg
        ' under the base folder.
        Functions.ReadBitmapImageFromStream(bm, NFil.GetFullPath(gr.GetBaseFolder, "Master\Syorei\" & d.ID & ".jpg"))
        Img.Source = bm
        Img.Stretch = Media.Stretch.Uniform
        Try
            CmbTKbn.SelectedItem = d.Kbn
        Catch ex As Exception
            CmbTKbn.SelectedIndex = -1
        End Try
        tMeisyo.Text = d.Meisyo
        ' Once set, later saves overwrite this entry's category and name rather than adding a new
        ' entry.
        NowSI = d
    End Sub

    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdCancel.Click
        Me.Close()
    End Sub

    Private Sub WinSyorei_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' This local list shadows the field of the same name and is used only to fill the two
        ' combo boxes.
        Dim ml As List(Of BikoMasterItem) = CType(GlobalRegistry.NXmlClass.LoadXmlClass( _
                                                    NFil.GetFullPath(gr.GetBaseFolder, "Master\SyoreiKbn.xml"), _
                                                    GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        If ml IsNot Nothing Then
            For Each d In ml
                CmbKbn.Items.Add(d.Meisyo)
                CmbTKbn.Items.Add(d.Meisyo)
            Next
        End If
        ' With no categories, the window disables itself before the entry list is loaded.
        If CmbKbn.Items.Count = 0 Then
            MessageBox.Show("標準設定より症例区分を登録して下さい")
            Me.IsEnabled = False
            Exit Sub
        End If
        ' A missing or unreadable file gives Nothing, which is replaced so that Items is never
        ' Nothing when MakeList runs.
        Me.ml = CType(GlobalRegistry.NXmlClass.LoadXmlClass( _
                                                    NFil.GetFullPath(gr.GetBaseFolder, "Master\Syorei.xml"), _
                                                    GetType(Syorei)), Syorei)
        If Me.ml Is Nothing Then
            Me.ml = New Syorei
        End If
        If Me.ml.Items Is Nothing Then
            Me.ml.Items = New List(Of SyoreiItem)
        End If
        ' Setting the index raises SelectionChanged, which calls MakeList, so this must come after
        ' the entry list is ready.
        CmbKbn.SelectedIndex = 0
        CmbTKbn.SelectedIndex = 0
        Dim bm As New Media.Imaging.BitmapImage
        Functions.ReadBitmapImageFromStream(bm, ImageFile)
        Img.Source = bm
        Img.Stretch = Media.Stretch.Uniform
    End Sub

    Private Sub CmdSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdSave.Click
        If tMeisyo.Text = "" Then
            MessageBox.Show("症例名を入力して下さい")
            Exit Sub
        End If
        If NowSI Is Nothing Then
            NowSI = New SyoreiItem
            ' IDs grow from MaxID; for example 3 becomes 4. Delete never lowers MaxID, so a
            ' removed ID is not handed out again.
            ml.MaxID += 1
            NowSI.ID = ml.MaxID
            ml.Items.Add(NowSI)
            NFil.FileCopy(ImageFile, NFil.GetFullPath(gr.GetBaseFolder, "Master\Syorei\" & NowSI.ID & ".jpg"), True)
        End If
        ' The category comes from the edit combo, CmbTKbn, not from the list filter.
        NowSI.Kbn = CmbTKbn.SelectedItem
        NowSI.Meisyo = tMeisyo.Text
        If GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\Syorei.xml"), _
                                                 ml, GetType(Syorei), False) Then
            MessageBox.Show("登録しました")
            gr.SetLog("Syorei", "", "", NowSI.Meisyo & "を登録しました")
            MakeList()
        Else
            MessageBox.Show("登録に失敗しました")
        End If
    End Sub

    Private Sub CmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdDelete.Click
        If NowSI Is Nothing Then
            MessageBox.Show("削除するデータがありません")
            Exit Sub
        End If
        ' The position is kept so that a failed save can put the entry back where it was, keeping
        ' memory in step with the file.
        Dim idx As Integer = ml.Items.IndexOf(NowSI)
        ml.Items.Remove(NowSI)
        If GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\Syorei.xml"), _
                                                 ml, GetType(Syorei), False) Then
            ' The picture is removed only after the shortened list has been written.
            NFil.FileDelete(NFil.GetFullPath(gr.GetBaseFolder, "Master\Syorei\" & NowSI.ID & ".jpg"), True)
            MessageBox.Show("削除しました")
            gr.SetLog("Syorei", "", "", NowSI.Meisyo & "を削除しました")
            ' Clearing the current entry makes the next save create a new one.
            NowSI = Nothing
            MakeList()
        Else
            If idx >= 0 Then ml.Items.Insert(idx, NowSI)
            MessageBox.Show("削除に失敗しました")
        End If
    End Sub
End Class
