' Shows layout definitions, stored as XML files in a Master subfolder, as a grid of picture
' buttons grouped by a combo box, and reports the user's pick through the bubbling ItemChanged
' routed event. Initialize must be called first. It stores the settings, builds Items with
' MakeList, then picks a group, and the SelectionChanged handler rebuilds the buttons for that
' group. Each button's context menu opens, copies, deletes or renames the files of its item, and
' after a copy or delete MakeList runs again and the previous group index is restored. Items are
' late-bound objects, so the loaded type must expose FileName, PDFPath, JpegName, PPXMLFile,
' GroupMei, SortNo and Meisyo.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports BaseSetting

''' <summary>
''' PrintLayout.xaml の相互作用ロジック
''' </summary>
Partial Public Class PrintLayout
    Inherits UserControl

    ''' <summary>
    ''' ダイアログ表示ボックス
    ''' </summary>
    ''' <remarks></remarks>
    Public Property MWindow As Window

    ''' <summary>
    ''' The event bubbles, so a parent element can handle ItemChanged without a direct reference;
    ''' the custom event below only forwards handlers to this routed event.
    ''' </summary>
    Public Shared ReadOnly ItemChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("ItemChanged", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(PrintLayout))

    ''' <summary>選択された時発生</summary>
    Public Custom Event ItemChanged As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(ItemChangedEvent, value)
        End AddHandler
        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(ItemChangedEvent, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Data context of one picture button, holding its label, its thumbnail and the loaded layout
    ''' object it stands for.
    ''' </summary>
    Private Class BtnItem
        Implements System.ComponentModel.INotifyPropertyChanged ''コントロールの表示文字を通知するため

        ''' <summary>表示用文字列</summary>
        Public Property Txt As String
            Get
                Return _Txt
            End Get
            Set(value As String)
                _Txt = value
                ' Raising the notification lets a rename update the button label in place; Img and
                ' Item do not notify, so they are set before the button is built.
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Txt"))
            End Set
        End Property
        Private _Txt As String

        ''' <summary>画像</summary>
        Public Property Img As Windows.Media.Imaging.BitmapImage
        ''' <summary>内容</summary>
        Public Property Item As Object

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    End Class
    Public Sub New()
        ' この呼び出しは、デザイナーで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

    ''' <summary>データ一覧</summary>
    ''' <remarks></remarks>
    Public Property Items As New List(Of Object)

    ''' <summary>リストの型</summary>
    ''' <remarks></remarks>
    Public Property ItemType As Type

    Dim UI As UIHelper

    Public Property BS As BaseSettingInfo
    Public Property gr As GlobalRegistry
    ''' <summary>
    ''' Set only by a button click, and cleared on Loaded or when the chosen item is deleted; a
    ''' button checked in code does not raise Click, so it leaves this unchanged.
    ''' </summary>
    Public Property SelectedItem As Object
    ''' <summary>
    ''' Holds the item that Cmb_SelectionChanged checked in code: the first of the group during
    ''' Initialize, or the one matching DefaultItem.
    ''' </summary>
    Public Property FirstItem As Object
    Public Property LayoutFolder As String
    ''' <summary>
    ''' A bare file name, compared against PPXMLFile to preselect both a group and a button.
    ''' </summary>
    Public Property DefaultItem As String
    Dim _PerioStudioMode As Boolean = False
    ''' <summary>
    ''' True only while Initialize sets the combo index, which is the only time the first button of
    ''' a group is checked automatically.
    ''' </summary>
    Dim NotAction As Boolean = False
    Public Property PerioStudioMode As Boolean
        Set(value As Boolean)
            _PerioStudioMode = value
            ' Collapses CmdLayoutBorder while the flag is on and shows it otherwise.
            If _PerioStudioMode Then
                CmdLayoutBorder.Visibility = Visibility.Collapsed
            Else
                CmdLayoutBorder.Visibility = Visibility.Visible
            End If
        End Set
        Get
            Return _PerioStudioMode
        End Get
    End Property
    Public Property IList As WrapPanel
        Get
            Return IL
        End Get
        Set(value As WrapPanel)
            IL = value
        End Set
    End Property
    ''' <summary>
    ''' Fields are assigned before MakeList because it reads gr, LayoutFolder and ItemType. The
    ''' group is chosen from DefaultItem's group, else from the name stored by the last button
    ''' click, else the first entry; for groups A and B with a stored name B, index 1 is selected.
    ''' </summary>
    Public Sub Initialize(ByVal gr As GlobalRegistry, ByVal BS As BaseSettingInfo, ByVal ItemType As Type, ByVal FolderName As String, Optional ByVal DItem As String = "")
        Me.gr = gr
        Me.BS = BS
        UI = New UIHelper(gr, BS)
        Me.ItemType = ItemType
        Me.LayoutFolder = FolderName
        Me.DefaultItem = DItem

        MakeList()
        ' Setting Cmb.SelectedIndex below raises SelectionChanged at once, so the flag must be on
        ' before it and off after it.
        NotAction = True
        Try

            Dim Mei As String = ""
            If Not String.IsNullOrEmpty(DefaultItem) Then
                Mei = (From c In Items Where c.PPXMLFile = DefaultItem Select c.GroupMei).FirstOrDefault
            End If
            If String.IsNullOrEmpty(Mei) Then
                Mei = GetRegData("LAYOUT_INDEX_STRING_" & LayoutFolder, Nothing)
            End If
            If Cmb.Items.Count > 0 Then
                If String.IsNullOrEmpty(Mei) Then
                    Cmb.SelectedIndex = 0
                Else
                    For i = 0 To Cmb.Items.Count - 1
                        If Cmb.Items(i) = Mei Then
                            Cmb.SelectedIndex = i
                            Exit For
                        End If
                    Next
                    ' A stored name with no matching group, for example after its files were
                    ' deleted, falls back to the first group.
                    If Cmb.SelectedIndex = -1 Then Cmb.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception
            ' Any failure in the lookup still selects the first group.
            Cmb.SelectedIndex = 0
        End Try
        NotAction = False
    End Sub
    Private Sub MainButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim RB As RadioButton = DirectCast(sender, RadioButton)
        RB.Tag = "1"
        ' Buttons are built in Cmb_SelectionChanged with a BtnItem as DataContext, so the cast
        ' recovers the layout object behind the clicked button.
        SelectedItem = (DirectCast(RB.DataContext, BtnItem)).Item

        ' Stores the current group name per layout folder, which Initialize reads back to reopen
        ' the same group next time.
        SetRegData("LAYOUT_INDEX_STRING_" & LayoutFolder, Cmb.SelectedItem, Microsoft.Win32.RegistryValueKind.String)
        Dim myRoutedEventArgs As New Windows.RoutedEventArgs(PrintLayout.ItemChangedEvent)
        Me.RaiseEvent(myRoutedEventArgs)
    End Sub
    Private Sub MakeList()
        ' Both the buttons and Items are rebuilt from disk; the combo is cleared further down only
        ' when at least one item loads.
        IL.Children.Clear()
        Items.Clear()

        ' Only *.xml files directly in Master\<LayoutFolder> are read.
        Dim fol As String = gr.BaseFolder.GetFullPath("Master\" & LayoutFolder)
        If fol.FolderExt Then
            Dim dirInfo As DirectoryInfo = New DirectoryInfo(fol)
            Dim myFiles As New List(Of FileInfo)
            For Each fileInf As FileInfo In dirInfo.GetFiles("*.xml")
                myFiles.Add(fileInf)
            Next
            ' Sorting by file name means items with equal SortNo keep file-name order within a
            ' group, because LINQ ordering is stable.
            myFiles = myFiles.OrderBy(Function(c) c.Name).ToList '送り順に並べ替え
            If myFiles IsNot Nothing Then
                For Each fileData As FileInfo In myFiles
                    Dim jpeg As String = fileData.Directory.FullName.GetFullPath(Path.GetFileNameWithoutExtension(fileData.Name) & ".jpg")
                    ' An XML file without a same-named .jpg is skipped, as is one that fails to
                    ' load; for Basic.xml the thumbnail must be Basic.jpg in the same folder.
                    If jpeg.FileExt Then
                        Dim ClsData As Object = Nothing
                        Try
                            ClsData = GlobalRegistry.NXmlClass.LoadXmlClass(fileData.FullName, ItemType)
                        Catch ex As Exception
                            ClsData = Nothing
                        End Try
                        If ClsData IsNot Nothing Then
                            ClsData.FileName = fileData.FullName
                            ClsData.PDFPath = fileData.Directory.FullName.GetFullPath(Path.GetFileNameWithoutExtension(fileData.Name) & ".pdf")
                            ClsData.JpegName = jpeg
                            ' Only the bare file name is kept here, and this is what DefaultItem
                            ' is matched against.
                            ClsData.PPXMLFile = fileData.Name
                            Items.Add(ClsData)
                        End If
                    End If
                Next
            End If
            If Items.Count > 0 Then

                ' Group names are deduplicated and sorted, so the combo index order follows the
                ' sorted names.
                Dim QGrp = (From c In Items Select c.GroupMei).Distinct().ToList()
                Dim l As New List(Of String)
                For Each Itm As String In QGrp
                    l.Add(Itm)
                Next
                l.Sort()

                Cmb.Items.Clear()
                For Each S As String In l
                    Cmb.Items.Add(S)
                Next

            End If
        End If
    End Sub

    Private Sub WinLayout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Each time the control is loaded, no item counts as chosen until a button is clicked.
        SelectedItem = Nothing
    End Sub

    Private Sub CmdAdd_Click(sender As Object, e As RoutedEventArgs) Handles CmdAdd.Click
        Try
            ' Opens a web page with the shell's default handler; a failure only shows a message.
            Process.Start("http://plus.example/info")
        Catch ex As Exception
            MessageBox.Show("インターネットに接続できませんでした")
        End Try
    End Sub

    Private Sub MnuXml_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim EventMenuItem = DirectCast(sender, MenuItem)
            ' The menu item's parent is the context menu, whose PlacementTarget is the radio
            ' button it was opened on; each menu handler uses the same climb.
            Dim ContextMenuData = DirectCast(EventMenuItem.Parent, ContextMenu)
            Dim Button = DirectCast(ContextMenuData.PlacementTarget, RadioButton)
            Dim Btn As BtnItem = Button.DataContext
            ' The path is rebuilt from the item's FileName with the extension swapped, and the
            ' file is opened by its shell association.
            Process.Start(Path.GetDirectoryName(Btn.Item.FileName).GetFullPath(Path.GetFileNameWithoutExtension(Btn.Item.FileName) & ".xml"))
        Catch ex As Exception
            MessageBox.Show("XMLファイルの起動に失敗しました")
        End Try

    End Sub
    Private Sub MnuTemplate_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim EventMenuItem = DirectCast(sender, MenuItem)
            Dim ContextMenuData = DirectCast(EventMenuItem.Parent, ContextMenu)
            Dim Button = DirectCast(ContextMenuData.PlacementTarget, RadioButton)
            Dim Btn As BtnItem = Button.DataContext
            Process.Start(Path.GetDirectoryName(Btn.Item.FileName).GetFullPath(Path.GetFileNameWithoutExtension(Btn.Item.FileName) & ".docx"))
        Catch ex As Exception
            MessageBox.Show("WORD(.docx)ファイルの起動に失敗しました")
        End Try

    End Sub
    Private Sub MnuCheck_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim EventMenuItem = DirectCast(sender, MenuItem)
            Dim ContextMenuData = DirectCast(EventMenuItem.Parent, ContextMenu)
            Dim Button = DirectCast(ContextMenuData.PlacementTarget, RadioButton)
            Dim Btn As BtnItem = Button.DataContext
            Process.Start(Path.GetDirectoryName(Btn.Item.FileName).GetFullPath(Path.GetFileNameWithoutExtension(Btn.Item.FileName) & ".pdf"))
        Catch ex As Exception
            MessageBox.Show("PDFファイルの起動に失敗しました")
        End Try
    End Sub
    Private Sub MnuCopy_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim EventMenuItem = DirectCast(sender, MenuItem)
            Dim ContextMenuData = DirectCast(EventMenuItem.Parent, ContextMenu)
            Dim Button = DirectCast(ContextMenuData.PlacementTarget, RadioButton)
            Dim Btn As BtnItem = Button.DataContext
            Dim Unq As Integer
            Dim fName As String
            Dim BasePath As String = Path.GetDirectoryName(Btn.Item.FileName).GetFullPath(Path.GetFileNameWithoutExtension(Btn.Item.FileName))
            ' Finds the first free numbered name: for Basic.xml, if Basic-1.xml exists and
            ' Basic-2.xml does not, Unq becomes 2. Only the .xml name is probed.
            For i = 1 To 100
                fName = Path.GetDirectoryName(Btn.Item.FileName).GetFullPath(Path.GetFileNameWithoutExtension(Btn.Item.FileName) & "-" & i & ".xml")
                If fName.FileExt = False Then
                    Unq = i
                    Exit For
                End If
            Next
            ' The same number is used for all four copied files, so the copy keeps its xml, pdf,
            ' docx and jpg together.
            fName = Path.GetDirectoryName(Btn.Item.FileName).GetFullPath(Path.GetFileNameWithoutExtension(Btn.Item.FileName) & "-" & Unq)
            NFil.FileCopy(BasePath & ".xml", fName & ".xml", False)
            NFil.FileCopy(BasePath & ".pdf", fName & ".pdf", False)
            NFil.FileCopy(BasePath & ".docx", fName & ".docx", False)
            NFil.FileCopy(BasePath & ".jpg", fName & ".jpg", False)
            ' MakeList clears the combo, so the index is saved and reassigned to rebuild the
            ' buttons of the same group; NotAction is off here, so no button is checked
            ' automatically.
            Dim SI As Integer = Cmb.SelectedIndex
            MakeList()
            Cmb.SelectedIndex = SI

        Catch ex As Exception
            MessageBox.Show("コピーの作成に失敗しました")
        End Try

    End Sub
    Private Sub MnuDelete_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim EventMenuItem = DirectCast(sender, MenuItem)
            Dim ContextMenuData = DirectCast(EventMenuItem.Parent, ContextMenu)
            Dim Button = DirectCast(ContextMenuData.PlacementTarget, RadioButton)
            Dim Btn As BtnItem = Button.DataContext
            Dim BasePath As String = Path.GetDirectoryName(Btn.Item.FileName).GetFullPath(Path.GetFileNameWithoutExtension(Btn.Item.FileName))
            ' All four files sharing the base name are deleted, but only after the user answers
            ' Yes.
            If MessageBox.Show("削除してもよろしいですか", "", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                NFil.FileDelete(BasePath & ".xml")
                NFil.FileDelete(BasePath & ".pdf")
                NFil.FileDelete(BasePath & ".docx")
                NFil.FileDelete(BasePath & ".jpg")
                Dim SI As Integer = Cmb.SelectedIndex
                MakeList()
                Cmb.SelectedIndex = SI
                ' MakeList creates new objects, so identity is checked against the old item; if
                ' the deleted layout was the chosen one, listeners are told the selection is now
                ' empty.
                If SelectedItem IsNot Nothing AndAlso SelectedItem Is Btn.Item Then
                    SelectedItem = Nothing
                    Me.RaiseEvent(New Windows.RoutedEventArgs(PrintLayout.ItemChangedEvent))
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("削除に失敗しました")
        End Try

    End Sub
    Private Sub MnuRename_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim EventMenuItem = DirectCast(sender, MenuItem)
            Dim ContextMenuData = DirectCast(EventMenuItem.Parent, ContextMenu)
            Dim Button = DirectCast(ContextMenuData.PlacementTarget, RadioButton)
            Dim Btn As BtnItem = Button.DataContext

            ' InputBox returns an empty string on cancel, so an empty answer changes nothing.
            Dim MStr As String = InputBox("変更する名称を入力してください", "名前の変更", Btn.Txt)
            If MStr <> "" Then
                Dim OldStr As String = Btn.Txt
                Btn.Item.Meisyo = MStr
                Btn.Txt = MStr
                ' The renamed object is written back to its own XML file; Btn.Txt raises
                ' PropertyChanged, so the label already shows the new name.
                Dim R = GlobalRegistry.NXmlClass.SaveXmlClass(Path.GetDirectoryName(Btn.Item.FileName).GetFullPath(Path.GetFileNameWithoutExtension(Btn.Item.FileName)) & ".xml", Btn.Item, ItemType, False, gr)
                ' When the save reports failure, both the object and the label return to the old
                ' name.
                If R = False Then
                    Btn.Item.Meisyo = OldStr
                    Btn.Txt = OldStr
                    MessageBox.Show("名前の変更に失敗しました")
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("名前の変更に失敗しました")
        End Try
    End Sub

    Private Sub Cmb_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Cmb.SelectionChanged
        ' Takes only the items of the selected group, ordered by SortNo.
        Dim q = (From c In Items Where c.GroupMei = Cmb.SelectedItem Order By c.SortNo)
        IL.Children.Clear()


        Dim FirstFlg As Boolean = True
        For Each c In q

            Dim Bitem As New BtnItem
            Bitem.Item = c

            Dim bmpImage As New Windows.Media.Imaging.BitmapImage
            ' The thumbnail is read from the .jpg that MakeList paired with the item.
            ReadBitmapImageFromStream(bmpImage, c.JpegName)
            Bitem.Img = bmpImage
            Bitem.Txt = c.Meisyo

            ' Each radio button uses the ButtonTemplate resource, which must be findable from this
            ' control, and takes the BtnItem as its DataContext.
            Dim el As New RadioButton With {
                .FocusVisualStyle = Nothing,
                .Template = CType(FindResource("ButtonTemplate"), ControlTemplate),
                .DataContext = Bitem
            }
            AddHandler el.Click, AddressOf Me.MainButton_Click

            ' Each button gets its own context menu, ordered as delete, rename, copy, view
            ' template and edit template, then XML edit.
            Dim ContextMenu As New ContextMenu

            Dim mn As New MenuItem With {
                .Header = "削除"
            }
            ContextMenu.Items.Add(mn)
            AddHandler mn.Click, AddressOf Me.MnuDelete_Click

            Dim mn1 As New MenuItem With {
                .Header = "名前の変更"
            }
            ContextMenu.Items.Add(mn1)
            AddHandler mn1.Click, AddressOf Me.MnuRename_Click

            Dim mn2 As New MenuItem With {
                .Header = "コピー"
            }
            ContextMenu.Items.Add(mn2)
            AddHandler mn2.Click, AddressOf Me.MnuCopy_Click
            Dim mn6 As New MenuItem With {
                .Header = "印刷テンプレート確認"
            }
            ContextMenu.Items.Add(mn6)
            AddHandler mn6.Click, AddressOf Me.MnuCheck_Click

            Dim mn3 As New MenuItem With {
                .Header = "印刷テンプレート編集"
            }
            ContextMenu.Items.Add(mn3)
            AddHandler mn3.Click, AddressOf Me.MnuTemplate_Click

            ' The auto-set order entry appears only for PicturePosition layouts, since
            ' MnuOrder_Click casts the item to that type.
            If ItemType Is GetType(PicturePosition) Then
                Dim mn5 As New MenuItem With {
                .Header = "オートセット順登録"
            }
                ContextMenu.Items.Add(mn5)
                AddHandler mn5.Click, AddressOf MnuOrder_Click
            End If

            Dim mn4 As New MenuItem With {
                .Header = "XML編集"
            }
            ContextMenu.Items.Add(mn4)
            AddHandler mn4.Click, AddressOf Me.MnuXml_Click

            el.Margin = New Thickness(10, 10, 0, 0)
            el.ContextMenu = ContextMenu
            el.Width = 160
            el.Height = 160
            IL.Children.Add(el)

            '１つめのデータをチェックする
            If FirstFlg And NotAction And String.IsNullOrEmpty(DefaultItem) Then
                el.IsChecked = True
                FirstItem = c
                FirstFlg = False
            End If
            ' When DefaultItem is set, the button whose bare file name matches is checked on every
            ' rebuild of its group, not only during Initialize.
            If Not String.IsNullOrEmpty(DefaultItem) Then
                If c.PPXMLFile = DefaultItem Then
                    el.IsChecked = True
                    FirstItem = c
                End If
            End If

        Next
    End Sub

    Private Sub MnuOrder_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim EventMenuItem = DirectCast(sender, MenuItem)
        Dim ContextMenuData = DirectCast(EventMenuItem.Parent, ContextMenu)
        Dim Button = DirectCast(ContextMenuData.PlacementTarget, RadioButton)
        Dim Btn As BtnItem = Button.DataContext
        Dim C As Object = Btn.Item


        ' Opens the auto layout dialog for this item, owned by MWindow so it stays above the host
        ' window.
        Dim Win As New WinAutoLayout(gr, BS, C)
        Win.Owner = MWindow
        If Win.ShowDialog = True Then
            Dim Cd As PicturePosition = C
            Cd.ExpressList = Win.ExpressList
            ' On OK, the dialog's ExpressList is copied into the item and saved back to its own
            ' XML file; a failed save stops before the log entry and the save notice.
            Dim R = GlobalRegistry.NXmlClass.SaveXmlClass(Cd.FileName, C, GetType(PicturePosition), False, Nothing)
            If R = False Then
                MessageBox.Show("例外エラーにより保存できませんでした", "", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If
            gr.SetLog("Layout", "", "", "オートセット順保存(" & Cd.FileName & ")", 0, DateTime.MinValue, "")
            '保存完了
            UI.ShowSave(Windows.Media.Brushes.Gray, Windows.Media.Brushes.White, MWindow, 500)
        End If

    End Sub

End Class
