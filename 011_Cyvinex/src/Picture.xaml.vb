' A WPF dialog for picking images, either from a patient's photo folder or from master images
' grouped by category, and returning them in SelectedItems. The constructor loads the Syorei
' master and fills CmbKbn with categories, then sets the selected index to 0. That raises
' SelectionChanged, which runs MakeList; MakeList calls SetPicture for the "患者写真" entry and
' SetSyorei for any other category. SetPicture either scans the folder and passes each JPEG to
' LoadFile, which finds or builds a thumbnail, or reads a PL.xml index. The date buttons and the
' size slider change state on IL, and CmdOK copies IL's selected entries into SelectedItems and
' closes with DialogResult True.
Imports BaseSetting
Imports System.Windows
Imports System.Windows.Controls
Imports System.IO
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Runtime.InteropServices
Imports MakeImage

Public Class Picture
    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public Property KNo As String
    ''' <summary>
    ''' Filled only by CmdOK_Click, one entry per item selected in IL, for the caller to read after
    ''' ShowDialog returns True.
    ''' </summary>
    Public Property SelectedItems As New List(Of ImageListItem)
    Public Property UI As UIHelper
    ''' <summary>
    ''' An empty string turns filtering off; otherwise only images in a folder named "cp" whose file
    ''' name contains this text are listed.
    ''' </summary>
    Public Property FilterString As String = ""

    Private Sub SetPicture()
        IL.Clear()
        IL.Items.Clear()
        Dim fol1 As String = gr.GetPatientFolder(KNo)
        Dim di1 As New DirectoryInfo(fol1)
        ' Registry value 0 (also the default when absent) scans the patient folder and its
        ' subfolders for JPEGs; any other value reads the PL.xml index instead.
        If gr.regkey.GetValue("PICTURE_INDEX_FLG", 0) = 0 Then
            ' フォルダを見てロードする
            Dim fil() As FileInfo = di1.GetFiles("*.jpg", SearchOption.AllDirectories)
            For Each f In fil
                ' Exceptions are swallowed per file, so one unreadable file is skipped and the
                ' rest still load.
                Try
                    If CheckLoadFile.CheckLoadFileName(f) = True Then
                        If FilterString <> "" Then

                            ' The folder match ignores case, but the name match here is
                            ' case-sensitive; the index branch below also tries the lower-cased
                            ' filter.
                            If StrConv(f.Directory.Name, vbLowerCase) = "cp" And f.Name.IndexOf(FilterString) > -1 Then
                                LoadFile(f)
                            End If
                        Else
                            LoadFile(f)
                        End If
                    End If

                Catch ex As Exception

                End Try
            Next
        Else
            ' インデックスファイルを読み込む
            Dim ItemList As List(Of ImageInfomation) = _
                CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(fol1, "PL.xml"), GetType(List(Of ImageInfomation))), List(Of ImageInfomation))
            If ItemList IsNot Nothing Then
                For Each item As ImageInfomation In ItemList
                    ' RelativeXMLFileName is relative to the base folder, and the image is the
                    ' JPEG with the same name beside that XML, e.g. base\a\b\img1.xml gives
                    ' base\a\b\img1.jpg.
                    Dim fileName As String = Path.Combine(gr.GetBaseFolder(), item.RelativeXMLFileName)

                    Dim str1 As String = Path.Combine(Path.GetDirectoryName(fileName), _
                                     Path.GetFileNameWithoutExtension(fileName) & ".jpg")
                    Dim f As New FileInfo(str1)
                    item.XmlFile = fileName
                    Dim ThumFileName As String
                    If FilterString <> "" Then
                        If StrConv(f.Directory.Name, vbLowerCase) = "cp" And _
                            (f.Name.IndexOf(FilterString) > -1 OrElse f.Name.IndexOf(FilterString.ToLower) > -1) Then
                            Dim bmp1 As New BitmapImage
                            ' Heights above 200 use the 500-size thumbnail. The constructor sets
                            ' the height to exactly 200, so the first load uses the small one.
                            If IL.ItemHeight > 200 Then
                                ThumFileName = MakeThumbnail.GetThumFileName500(str1)
                            Else
                                ThumFileName = MakeThumbnail.GetThumFileName(str1)
                            End If

                            ' This branch only reads existing thumbnails and never builds them, so
                            ' an entry whose thumbnail cannot be read is left out.
                            If Functions.ReadBitmapImageFromStream(bmp1, ThumFileName) = True Then
                                IL.Add(bmp1, str1, item)
                            End If

                        End If
                    Else
                        Dim bmp As New BitmapImage
                        If IL.ItemHeight > 200 Then
                            ThumFileName = MakeThumbnail.GetThumFileName500(str1)
                        Else
                            ThumFileName = MakeThumbnail.GetThumFileName(str1)
                        End If


                        If Functions.ReadBitmapImageFromStream(bmp, ThumFileName) = True Then
                            IL.Add(bmp, str1, item)
                        End If
                    End If

                Next
            End If
        End If
        ' Sorting and visibility run after every add, in both branches, so items appear ordered by
        ' date whatever order they were found in.
        IL.SortByDate()
        IL.VisibleChange()
    End Sub

    Private Sub LoadFile(ByVal f As FileInfo)

        Dim bmp1 As New BitmapImage
        Dim ImageInfo As ImageInfomation = Nothing
        Dim str1 As String

        Dim ThumFolder As String = ""
        ' The thumbnail is taken from a sibling "Thumbnail500" or "Thumbnail" folder with the same
        ' file name as the source image.
        If IL.ItemHeight > 200.0 Then
            ThumFolder = Path.Combine(f.DirectoryName, "Thumbnail500")
        Else
            ThumFolder = Path.Combine(f.DirectoryName, "Thumbnail")
        End If

        Dim xmlfile As String = Path.Combine(f.DirectoryName, _
                      Path.GetFileNameWithoutExtension(f.Name) & ".xml")

        str1 = NFil.GetFullPath(ThumFolder, f.Name)

        If NFil.FileExt(str1) = True Then
            If Functions.ReadBitmapImageFromStream(bmp1, str1) = True Then
            Else
                Exit Sub
            End If
        Else

            ' Folder-creation errors are ignored; if the folder is still missing, thumbnail
            ' creation fails and the code falls back to the full image below.
            If NFol.FolderExt(Path.GetDirectoryName(str1)) = False Then
                Try
                    System.IO.Directory.CreateDirectory(Path.GetDirectoryName(str1))
                Catch ex As Exception

                End Try
            End If
            ' サムネイルをつくる
            Try
                If IL.ItemHeight > 200.0 Then
                    MakeThumbnail.GetThumImage500(f.FullName, str1)

                Else
                    MakeThumbnail.GetThumImage(f.FullName, str1)
                End If

            Catch ex As Exception

            End Try

            ' The thumbnail is read if it now exists; otherwise the full-size JPEG is read. Either
            ' read failing drops the file.
            If NFil.FileExt(str1) = True Then
                If Functions.ReadBitmapImageFromStream(bmp1, str1) = True Then
                Else
                    Exit Sub
                End If
            Else
                If Functions.ReadBitmapImageFromStream(bmp1, f.FullName) = True Then
                Else
                    Exit Sub
                End If
            End If
        End If

        If NFil.FileExt(xmlfile) = True Then
            ImageInfo = _
                CType(GlobalRegistry.NXmlClass.LoadXmlClass(xmlfile, GetType(ImageInfomation)), ImageInfomation)
        End If
        ' A missing or unparsable side XML yields default ImageInfomation. XmlFile is always set
        ' to the expected path, even when that file does not exist.
        If ImageInfo Is Nothing Then
            ImageInfo = New ImageInfomation
        End If
        ImageInfo.XmlFile = xmlfile

        ' Only items whose ImageInfomation is Visible are added on this path; the index path adds
        ' entries without this check.
        If ImageInfo.Visible = True Then
            IL.Add(bmp1, f.FullName, ImageInfo)
        End If

    End Sub

    Private Sub MakeList()
        IL.Items.Clear()
        ' The list is already cleared, so deselecting the combo leaves an empty view.
        If CmbKbn.SelectedIndex = -1 Then
            Exit Sub
        End If

        If CmbKbn.SelectedItem = "患者写真" Then
            SetPicture()
            ' SpP is shown only for patient photos and collapsed for master categories.
            SpP.Visibility = Windows.Visibility.Visible
        Else
            SetSyorei()
            SpP.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    Private Sub SetSyorei()
        ' The query is deferred and compares each item's Kbn with the combo's selected text when
        ' it is enumerated.
        Dim q = From c As SyoreiItem In ml.Items _
            Where c.Kbn = CmbKbn.SelectedItem

        IL.Clear()
        IL.Items.Clear()

        For Each c As SyoreiItem In q
            ' Master images are always expected at Master\Syorei\<ID>.jpg under the base folder,
            ' captioned with Meisyo.
            IL.Add(NFil.GetFullPath(gr.BaseFolder, "Master\Syorei\" & c.ID & ".jpg"), c.Meisyo)
        Next
    End Sub

    ' ロード時にタッチモードにするかを決める
    Private Sub Picture_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Registry value 1 switches IL to touch mode once, when the window loads; a missing value
        ' reads as 0.
        If gr.regkey.GetValue("TOUCH_MODE", 0) = 1 Then
            IL.TouchModeChange()
        End If
    End Sub

    ''' <summary>
    ''' Syorei master loaded in the constructor; after the constructor it is never Nothing, which
    ''' SetSyorei relies on.
    ''' </summary>
    Dim ml As Syorei
    Dim Sort As Integer
    Public Sub New(ByVal gr As GlobalRegistry, ByVal BS As BaseSettingInfo, _
                   ByVal KNo As String, _
                   Optional ByVal Filter As String = "")
        ' この呼び出しは、デザイナで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.gr = gr
        Me.BS = BS
        Me.KNo = KNo
        Me.FilterString = Filter
        IL.ItemHeight = 200.0
        IL.MWindow = Me
        IL.gr = gr
        IL.BS = BS

        tDate.Text = Today.ToString("yyyy/MM/dd")
        ' If the master file cannot be loaded, an empty Syorei is used so later queries find
        ' nothing instead of failing.
        ml = _
            CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.BaseFolder, "Master\Syorei.xml"), GetType(Syorei)), Syorei)

        If ml Is Nothing Then
            ml = New Syorei
            ml.Items = New List(Of SyoreiItem)
        End If

        ' コンボボックスの設定
        Dim kbnml As List(Of BikoMasterItem) = _
            CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.BaseFolder, "Master\SyoreiKbn.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        Dim hantei As Boolean = False
        If kbnml IsNot Nothing Then
            For Each item As BikoMasterItem In kbnml
                CmbKbn.Items.Add(item.Meisyo)
                If item.Meisyo = "患者写真" Then
                    hantei = True
                End If
            Next
        End If
        ' When the category master has no "患者写真" entry, two inserts at index 0 put it first, with
        ' the separator line second. Choosing the separator goes to SetSyorei and lists nothing.
        If hantei = False Then
            CmbKbn.Items.Insert(0, "---------------------------")
            CmbKbn.Items.Insert(0, "患者写真")
        End If
        ' Tag "1" means all dates are shown; matching grey text and background hide the date box
        ' in that mode.
        CmdDateAll.Tag = "1"
        IL.DateAll = True
        tDate.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#CCC"))
        tDate.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#CCC"))

        ' This must stay last: it raises SelectionChanged, and MakeList needs gr, KNo, ml and the
        ' combo items set above.
        CmbKbn.SelectedIndex = 0

    End Sub

    Private Sub CmdCal_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal.Click
        UI.SelectedList.Clear()
        UI.Owner = Me
        ' tDate always holds a yyyy/MM/dd string, written here and by the date handlers, so CDate
        ' can parse it back.
        UI.SelectedDate = CDate(tDate.Text)

        If UI.ShowCalendar = True Then
            ' 全ての表示が選択されていた場合はボタンを戻す
            If IL.DateAll = True Then
                IL.DateAll = False
                CmdDateAll.Tag = "0"
                tDate.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFF"))
                tDate.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333"))
            End If

            tDate.Text = UI.SelectedDate.ToString("yyyy/MM/dd")
            IL.Hyojibi = UI.SelectedDate
        End If
    End Sub

    Private Sub CmdDate_Click(sender As Object, e As RoutedEventArgs) Handles CmdDate.Click
        Dim WD As New WinDateSelect
        WD.Owner = Me
        For Each im In IL.Items
            ' One date is added per listed item, repeats included, and the list is passed to WD
            ' unchanged.
            WD.DateList.Add(im.ImageInfo.ImageDate)
        Next
        If WD.ShowDialog = True Then
            ' 全ての表示が選択されていた場合はボタンを戻す
            If IL.DateAll = True Then
                IL.DateAll = False
                CmdDateAll.Tag = "0"
                tDate.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFF"))
                tDate.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333"))
            End If

            tDate.Text = WD.SelectedDate
            IL.Hyojibi = CDate(WD.SelectedDate)
        End If
    End Sub

    Private Sub CmdDateAll_Click(sender As Object, e As RoutedEventArgs) Handles CmdDateAll.Click
        ' Toggles between all dates ("1", greyed box) and a single date ("0", white box with dark
        ' text).
        If CmdDateAll.Tag = "1" Then
            CmdDateAll.Tag = "0"
            IL.DateAll = False
            tDate.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#FFF"))
            tDate.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333"))
        Else
            CmdDateAll.Tag = "1"
            IL.DateAll = True
            tDate.Background = New SolidColorBrush(ColorConverter.ConvertFromString("#CCC"))
            tDate.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#CCC"))
        End If
    End Sub

    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles CmdOK.Click

        ' 選択されていたものをそれぞれ追加する
        For Each item As UINImageList.ImageListItem In IL.SelectedItems
            Dim s As New ImageListItem

            ' Takes the best image available, in order: full bitmap, big thumbnail, small
            ' thumbnail. The copy is a clone, so later changes in IL do not reach it.
            If item.BitmapImage IsNot Nothing Then
                s.bmp = item.BitmapImage.Clone
            Else
                If item.BigThumbnailImage IsNot Nothing Then
                    s.bmp = item.BigThumbnailImage.Clone
                Else
                    s.bmp = item.SmallThumbnailImage.Clone
                End If
            End If

            ' The kind is taken from the current category, so every item in one OK click gets the
            ' same PictureKbn.
            If CmbKbn.SelectedItem = "患者写真" Then
                s.PictureKbn = PictureKbnEnum.Patient
            Else
                s.PictureKbn = PictureKbnEnum.Master
            End If
            s.source = item.FileName
            SelectedItems.Add(s)
        Next

        ' Setting DialogResult closes the window and makes ShowDialog return True.
        DialogResult = True
    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles CmdCancel.Click
        ' Closing without setting DialogResult makes ShowDialog return False, and SelectedItems
        ' stays empty.
        Close()
    End Sub

    Private Sub SliThumSize_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles SliThumSize.ValueChanged
        ' Skips the event when it fires before IL is assigned, as it can while InitializeComponent
        ' builds the controls.
        If IL IsNot Nothing Then
            Dim a As Integer
            If SliThumSize.Value = 50 Then
                ' 画像サイズは２００に戻す
                IL.ItemHeight = 200
                tThumSize.Text = "100%"

            ElseIf SliThumSize.Value = 0 Then
                ' 画像サイズは１００にする
                IL.ItemHeight = 100
                tThumSize.Text = "50%"
            ElseIf SliThumSize.Value = 100 Then
                IL.ItemHeight = 500
                tThumSize.Text = "250%"

                IL.ChangeThumbnail()

            ElseIf SliThumSize.Value < 50 Then
                ' Below 50, height rises 2 per step from 100, e.g. 25 gives 150 and "75%". No
                ' thumbnail change is needed when shrinking.
                a = 100 + (SliThumSize.Value * 2.0)
                IL.ItemHeight = a
                tThumSize.Text = CInt(a / 2) & "%"

            Else
                ' 拡大するときは拡大処理も行う必要あり
                a = 200 + ((SliThumSize.Value - 50) * 6)
                IL.ItemHeight = a
                tThumSize.Text = CInt(a / 2) & "%"

                IL.ChangeThumbnail()

            End If
        End If
    End Sub

    Private Sub CmbKbn_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbKbn.SelectionChanged
        MakeList()
    End Sub

    ''' <summary>
    ''' Result entry returned to the caller: the image copy, its source file path, and whether it
    ''' came from the patient folder or the master.
    ''' </summary>
    Public Class ImageListItem
        Public Property bmp As BitmapImage
        Public Property source As String
        Public PictureKbn As PictureKbnEnum
    End Class
End Class
