' A modal WPF picker that lists layout definitions stored as XML files in a subfolder of the base
' folder's Master directory and returns the one the user clicks. The constructor calls MakeList to
' load every item and fill the combo box with group names, then restores the group saved in the
' registry. Selecting a group runs Cmb_SelectionChanged, which rebuilds the wrap panel with one
' image button per item. A button's context menu acts on the files that share the item's base name
' (.xml, .pdf, .docx, .jpg), and copy and delete reload the list afterwards.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Public Class WinLayout

    ''' <summary>
    ''' Type passed to LoadXmlClass and SaveXmlClass, so every XML file in the folder is read as
    ''' this type.
    ''' </summary>
    Public Property ItemType As Type
    Dim UI As UIHelper
    Public Property BS As BaseSettingInfo
    Public Property gr As GlobalRegistry
    ''' <summary>
    ''' Result for the caller: set by MainButton_Click just before DialogResult becomes True, and
    ''' reset to Nothing on Loaded.
    ''' </summary>
    Public Property SelectedItem As Object
    ''' <summary>
    ''' Names the subfolder under Master that is scanned, and is also the suffix of the registry key
    ''' that remembers the last group.
    ''' </summary>
    Public Property LayoutFolder As String

    ''' <summary>
    ''' Exposes the named wrap panel IL that holds the item buttons.
    ''' </summary>
    Public Property IList As WrapPanel
        Get
            Return IL
        End Get
        Set(value As WrapPanel)
            IL = value
        End Set
    End Property

    ''' <summary>
    ''' Data context of each generated button; only Txt raises PropertyChanged, so a rename updates
    ''' the caption in place, while Img and Item are set before the object is assigned as
    ''' DataContext.
    ''' </summary>
    Private Class BtnItem
        Implements INotifyPropertyChanged

        Public Property Img As BitmapImage
        Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
        Private _Txt As String
        Public Property Txt As String
            Get
                Return _Txt
            End Get
            Set(value As String)
                _Txt = value
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Txt"))
            End Set
        End Property
        Public Property Item As Object
    End Class

    ''' <summary>
    ''' Every loaded item across all groups, held as Object so its members are resolved late;
    ''' Cmb_SelectionChanged filters this list rather than rereading files.
    ''' </summary>
    Dim Items As New List(Of Object)
    Public Sub New(ByVal gr As GlobalRegistry, ByVal BS As BaseSettingInfo, ByVal ItemType As Type, ByVal FolderName As String)

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.gr = gr
        Me.BS = BS
        UI = New UIHelper(gr, BS)
        Me.ItemType = ItemType
        Me.LayoutFolder = FolderName
        ' MakeList has to run first because it fills Cmb; each SelectedIndex assignment below
        ' fires Cmb_SelectionChanged, which draws the buttons.
        MakeList()
        Try
            ' Holds the group name saved by MainButton_Click for this folder.
            Dim MeiStr As String = GetRegData("LAYOUT_INDEX_STRING_" & LayoutFolder, Nothing)
            If Cmb.Items.Count > 0 Then
                ' A VB String compared with Nothing is also equal when empty, so an empty saved
                ' value selects the first group as well.
                If MeiStr = Nothing Then
                    Cmb.SelectedIndex = 0
                Else
                    For I = 0 To Cmb.Items.Count - 1
                        If Cmb.Items(I) = MeiStr Then
                            Cmb.SelectedIndex = I
                            Exit For
                        End If
                    Next
                    ' A saved group that no longer exists falls back to the first one, e.g. saved
                    ' "B" with groups "A","C" gives index 0.
                    If Cmb.SelectedIndex = -1 Then Cmb.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            Cmb.SelectedIndex = 0

        End Try

    End Sub

    Private Sub MainButton_Click(sender As Object, e As RoutedEventArgs)
        Dim B = CType(sender, Button)
        B.Tag = "1"
        ' The clicked button's BtnItem carries the loaded item object.
        Me.SelectedItem = CType(B.DataContext, BtnItem).Item
        ' Remembers the current group so the next dialog opens on it.
        SetRegData("LAYOUT_INDEX_STRING_" & LayoutFolder, Cmb.SelectedItem, Microsoft.Win32.RegistryValueKind.String)
        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' Loads every *.xml in the folder that has a matching .jpg, records its sibling file paths on
    ''' the item, and rebuilds the combo box from the distinct group names.
    ''' </summary>
    Private Sub MakeList()
        IL.Children.Clear()
        Items.Clear()
        Dim FRoot As String = GetFullPath(gr.BaseFolder, "Master\" & LayoutFolder)
        If FolderExt(FRoot) Then
            Dim FolderInfo As New DirectoryInfo(FRoot)
            Dim FileInfos As New List(Of FileInfo)
            For Each File As FileInfo In FolderInfo.GetFiles("*.xml")
                FileInfos.Add(File)
            Next
            ' Sorting by file name fixes the order of Items; since OrderBy is stable, items with
            ' equal SortNo later stay in this name order.
            FileInfos = FileInfos.OrderBy(Function(c) c.Name).ToList
            If FileInfos IsNot Nothing Then
                For Each FileInfo In FileInfos
                    Dim FileName = GetFullPath(FileInfo.Directory.FullName, Path.GetFileNameWithoutExtension(FileInfo.Name) & ".jpg")
                    ' The image is required: with A.xml and A.jpg the item loads, while B.xml
                    ' without B.jpg is skipped entirely.
                    If FileExt(FileName) Then
                        Dim NextItem As Object = Nothing
                        Try
                            ' A file that fails to deserialize becomes Nothing and is silently
                            ' left out.
                            NextItem = GlobalRegistry.NXmlClass.LoadXmlClass(FileInfo.FullName, ItemType)
                        Catch ex As Exception
                            NextItem = Nothing
                        End Try
                        If NextItem IsNot Nothing Then
                            ' These members are bound at run time on the object of ItemType; the
                            ' .pdf and .jpg paths reuse the XML's base name.
                            NextItem.FileName = FileInfo.FullName
                            NextItem.PDFPath = GetFullPath(FileInfo.Directory.FullName, Path.GetFileNameWithoutExtension(FileInfo.Name) & ".pdf")
                            NextItem.JpegName = FileName
                            NextItem.PPXMLFile = FileInfo.Name
                            Items.Add(NextItem)
                        End If
                    End If
                Next
            End If
            ' With no loaded items the combo box is left as it was.
            If Items.Count > 0 Then
                Dim GroupMeiList = Items.Select(Function(c) c.GroupMei).Distinct
                Dim GL As New List(Of String)
                For Each Rc In GroupMeiList
                    GL.Add(CType(Rc, String))
                Next
                ' Group names appear sorted, e.g. "B","A","B" across items becomes "A","B".
                GL.Sort()
                ' Clearing resets the selection, which is why the copy and delete handlers save
                ' and restore SelectedIndex around MakeList.
                Cmb.Items.Clear()
                For Each G In GL
                    Cmb.Items.Add(G)
                Next

            End If
        End If
    End Sub

    Private Sub WinLayout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.SelectedItem = Nothing
    End Sub

    Private Sub CmdAdd_Click(sender As Object, e As RoutedEventArgs) Handles CmdAdd.Click
        Try
            ' Opens the page with the shell's default handler; any failure only shows a message.
            Process.Start("http://plus.example/info")

        Catch ex As Exception
            MessageBox.Show("インターネットに接続できませんでした")

        End Try

    End Sub

    Private Sub MnuXml_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' The menu's PlacementTarget is the button it was attached to, and that button's
            ' DataContext is the BtnItem; each menu handler finds its item this way.
            Dim B As BtnItem = CType(CType(CType(sender, MenuItem).Parent, ContextMenu).PlacementTarget, Button).DataContext
            ' Starting a document path relies on the shell file association to open the XML.
            Process.Start(GetFullPath(Path.GetDirectoryName(B.Item.FileName), Path.GetFileNameWithoutExtension(B.Item.FileName) & ".xml"))
        Catch ex As Exception
            MessageBox.Show("XMLファイルの起動に失敗しました")
        End Try
    End Sub

    Private Sub MnuTemplate_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim B As BtnItem = CType(CType(CType(sender, MenuItem).Parent, ContextMenu).PlacementTarget, Button).DataContext
            ' Same lookup as the XML entry, opening the .docx next to the item's XML file.
            Process.Start(GetFullPath(Path.GetDirectoryName(B.Item.FileName), Path.GetFileNameWithoutExtension(B.Item.FileName) & ".docx"))
        Catch ex As Exception
            MessageBox.Show("WORD(.docx)ファイルの起動に失敗しました")
        End Try


    End Sub

    Private Sub MnuCheck_Click(ByVal sender As Object, e As RoutedEventArgs)
        Try
            Dim B As BtnItem = CType(CType(CType(sender, MenuItem).Parent, ContextMenu).PlacementTarget, Button).DataContext
            ' Opens the .pdf sibling through its file association.
            Process.Start(GetFullPath(Path.GetDirectoryName(B.Item.FileName), Path.GetFileNameWithoutExtension(B.Item.FileName) & ".pdf"))
        Catch ex As Exception
            MessageBox.Show("PDFファイルの起動に失敗しました")
        End Try
    End Sub

    ''' <summary>
    ''' Copies all four sibling files to the first free numbered name, e.g. with A.xml and A-1.xml
    ''' present the copies become A-2.*.
    ''' </summary>
    Private Sub MnuCopy_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim B As BtnItem = CType(CType(CType(sender, MenuItem).Parent, ContextMenu).PlacementTarget, Button).DataContext
            Dim SourceName = GetFullPath(Path.GetDirectoryName(B.Item.FileName), Path.GetFileNameWithoutExtension(B.Item.FileName))
            Dim Newfilename As String = Nothing
            Dim IDX As Integer
            For I As Integer = 1 To 100
                Newfilename = GetFullPath(Path.GetDirectoryName(B.Item.FileName), Path.GetFileNameWithoutExtension(B.Item.FileName) & "-" & I & ".xml")
                ' Only the .xml name is checked for a free suffix; if -1 through -100 all exist,
                ' IDX stays 0 and the target becomes name-0.
                If FileExt(Newfilename) = False Then
                    IDX = I
                    Exit For
                End If
            Next
            Newfilename = GetFullPath(Path.GetDirectoryName(B.Item.FileName), Path.GetFileNameWithoutExtension(B.Item.FileName) & "-" & IDX)
            NFil.FileCopy(SourceName & ".xml", Newfilename & ".xml", False)
            NFil.FileCopy(SourceName & ".pdf", Newfilename & ".pdf", False)
            NFil.FileCopy(SourceName & ".docx", Newfilename & ".docx", False)
            NFil.FileCopy(SourceName & ".jpg", Newfilename & ".jpg", False)
            ' MakeList clears and refills Cmb, so the index is restored afterwards to keep the
            ' same group on screen.
            Dim SelIDX = Cmb.SelectedIndex
            MakeList()
            Cmb.SelectedIndex = SelIDX
        Catch ex As Exception
            MessageBox.Show("コピーの作成に失敗しました")
        End Try
    End Sub

    Private Sub MnuDelete_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim B As BtnItem = CType(CType(CType(sender, MenuItem).Parent, ContextMenu).PlacementTarget, Button).DataContext
            Dim SourceName = GetFullPath(Path.GetDirectoryName(B.Item.FileName), Path.GetFileNameWithoutExtension(B.Item.FileName))
            ' Nothing is deleted unless the user confirms; all four sibling files are then removed
            ' by base name.
            If MessageBox.Show("削除してもよろしいですか", "", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then
                NFil.FileDelete(SourceName & ".xml")
                NFil.FileDelete(SourceName & ".pdf")
                NFil.FileDelete(SourceName & ".docx")
                NFil.FileDelete(SourceName & ".jpg")
                Dim SelIDX = Cmb.SelectedIndex
                MakeList()
                Cmb.SelectedIndex = SelIDX
            End If
        Catch ex As Exception
            MessageBox.Show("削除に失敗しました")
        End Try
    End Sub

    Private Sub MnuRename_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim B As BtnItem = CType(CType(CType(sender, MenuItem).Parent, System.Windows.Controls.ContextMenu).PlacementTarget, System.Windows.Controls.Button).DataContext
            ' InputBox returns an empty string on cancel, so cancelling or clearing the box
            ' changes nothing.
            Dim NewValue = InputBox("変更する名称を入力してください", "名前の変更", B.Txt)
            If NewValue <> "" Then
                ' Only the Meisyo value is changed and saved; the file names stay the same.
                Dim OldMeisyo = B.Item.Meisyo
                B.Item.Meisyo = NewValue
                If GlobalRegistry.NXmlClass.SaveXmlClass(GetFullPath(Path.GetDirectoryName(B.Item.FileName), Path.GetFileNameWithoutExtension(B.Item.FileName)) & ".xml", B.Item, ItemType, False, gr) = False Then
                    ' On a failed save the in-memory value is rolled back so the item still
                    ' matches the file.
                    B.Item.Meisyo = OldMeisyo
                    MessageBox.Show("名前の変更に失敗しました")
                Else
                    ' Setting Txt raises PropertyChanged, updating the button caption without
                    ' rebuilding the panel.
                    B.Txt = NewValue
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("名前の変更に失敗しました")
        End Try
    End Sub

#Region "ComboBoxの処理"

    Private Sub CmdCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CmdCancel.Click
        ' Closes the dialog with SelectedItem still Nothing, as reset on Loaded.
        Me.DialogResult = False
    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds the panel from scratch for the selected group, ordering its items by SortNo.
    ''' </summary>
    Private Sub Cmb_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Cmb.SelectionChanged
        Dim GroupItems = Items.Where(Function(c) c.GroupMei = Cmb.SelectedItem)
        Dim SortedItems = GroupItems.OrderBy(Function(c) c.SortNo)
        IL.Children.Clear()
        For Each Item In SortedItems
            Dim NextItem As New BtnItem
            NextItem.Item = Item

            Dim NextImage As New BitmapImage
            ' Fills the image from the item's JPEG path recorded by MakeList.
            ReadBitmapImageFromStream(NextImage, Item.JpegName)
            NextItem.Img = NextImage
            NextItem.Txt = Item.Meisyo
            Dim NextButton As New Button
            NextButton.FocusVisualStyle = Nothing
            ' FindResource throws if ButtonTemplate is not found in the window's resources.
            NextButton.Template = Me.FindResource("ButtonTemplate")
            NextButton.DataContext = NextItem
            AddHandler NextButton.Click, AddressOf MainButton_Click
            ' メニューアイテムを作成
            Dim cm As New ContextMenu()
            'クリックされた時のイベントハンドラを定義
            Dim NextMenuItem As New System.Windows.Controls.MenuItem()
            NextMenuItem.Header = "削除"
            cm.Items.Add(NextMenuItem)
            AddHandler NextMenuItem.Click, AddressOf MnuDelete_Click
            Dim NextMenuItem2 As New System.Windows.Controls.MenuItem()
            NextMenuItem2.Header = "名前の変更"
            cm.Items.Add(NextMenuItem2)
            AddHandler NextMenuItem2.Click, AddressOf MnuRename_Click

            Dim NextMenuItem3 As New System.Windows.Controls.MenuItem()
            NextMenuItem3.Header = "コピー"
            cm.Items.Add(NextMenuItem3)
            AddHandler NextMenuItem3.Click, AddressOf MnuCopy_Click

            Dim NextMenuItem4 As New System.Windows.Controls.MenuItem()
            NextMenuItem4.Header = "印刷テンプレート確認"
            cm.Items.Add(NextMenuItem4)
            AddHandler NextMenuItem4.Click, AddressOf MnuCheck_Click

            Dim NextMenuItem5 As New System.Windows.Controls.MenuItem()
            NextMenuItem5.Header = "印刷テンプレート編集"
            cm.Items.Add(NextMenuItem5)
            AddHandler NextMenuItem5.Click, AddressOf MnuTemplate_Click

            Dim NextMenuItem6 As New System.Windows.Controls.MenuItem()
            NextMenuItem6.Header = "オートセット順登録"
            cm.Items.Add(NextMenuItem6)
            AddHandler NextMenuItem6.Click, AddressOf MnuOrder_Click

            Dim NextMenuItem7 As New System.Windows.Controls.MenuItem()
            NextMenuItem7.Header = "XML編集"
            cm.Items.Add(NextMenuItem7)
            AddHandler NextMenuItem7.Click, AddressOf MnuXml_Click

            NextButton.Margin = New Thickness(10, 10, 0, 0)
            ' Attaching the menu as the button's ContextMenu is what makes PlacementTarget resolve
            ' to this button in the handlers.
            NextButton.ContextMenu = cm
            NextButton.Width = 160
            NextButton.Height = 160

            IL.Children.Add(NextButton)

        Next
    End Sub

    ''' <summary>
    ''' Opens the auto-layout order window for the item and, on OK, writes its ExpressList back to
    ''' the item's XML file.
    ''' </summary>
    Private Sub MnuOrder_Click(sender As Object, e As RoutedEventArgs)
        Dim B As BtnItem = CType(CType(CType(sender, MenuItem).Parent, ContextMenu).PlacementTarget, Button).DataContext
        Dim RItem = B.Item
        Dim w As New WinAutoLayout(gr, BS, RItem)
        w.Owner = Me
        If w.ShowDialog Then
            ' The item is cast to PicturePosition here, so this entry works only when the loaded
            ' items are of that type.
            Dim TItem As PicturePosition = CType(RItem, PicturePosition)
            TItem.ExpressList = w.ExpressList
            ' Saves straight to the item's FileName; on failure the method exits before logging or
            ' showing the save indicator.
            If GlobalRegistry.NXmlClass.SaveXmlClass(TItem.FileName, RItem, GetType(PicturePosition), False, Nothing) = False Then
                MessageBox.Show("例外エラーにより保存できませんでした", "", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If
            gr.SetLog("Layout", "", "", "オートセット順保存(" & TItem.FileName & ")", 0, Date.MinValue, "")
            ' Confirms the save with a brief indicator over this window, using the value 500.
            UI.ShowSave(Brushes.Gray, Brushes.White, Me, 500)
        End If
    End Sub

End Class
