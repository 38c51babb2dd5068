' Saves patient pictures into the patient's DE folder, and drives the layout screen that places
' several pictures into numbered slots. PictureSave is the shared save path. It writes a JPEG, two
' thumbnails and an XML file of ImageInfomation, then adds the picture to IL. CmdLayout_Click
' calls PictureSave once for each slot picture that is still new, and once more for the combined
' canvas as a set picture. The layout handlers share state through DropArea.Tag (a
' PicturePosition) and each child Border's Tag (a PicturePositionItem). They also share
' SavePictureMode, which decides the ImageType of later saves.
Imports Cyvinex.UIHelper
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Leadtools
Imports Leadtools.Codecs
Imports Cyvinex.BaseSetting
Imports System.Xml.Serialization
Imports Leadtools.ImageProcessing

Partial Public Class MainWindow
  Inherits System.Windows.Window

  '画像保存時のコマンド


#Region "ファイル、フォルダを作成する"
  ''' <summary>
  ''' Saves either the file jfn or, when jfn is empty, the caller's RI. Returns the full path of the
  ''' new JPEG, or "" after showing a message when a folder can't be made or any step throws. When
  ''' jfn is empty, RI must be supplied.
  ''' </summary>
  Private Function PictureSave(ByVal jfn As String, Optional ByVal original As String = "", Optional ByVal SetFlg As Boolean = False,
                               Optional ByVal RI As RasterImage = Nothing, Optional ByVal sp() As String = Nothing,
                               Optional ByVal ii As ImageInfomation = Nothing) As String

    Dim InitFileName As String = ""
    Dim tmfn As String = ""
    Dim thfn As String = ""

    Try

      ' All three folders sit under the patient folder. The thumbnails share the main file's base
      ' name, so the three files stay paired by name.
      Dim PlanI As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "DE")
      Dim ThumIFolder As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "DE\Thumbnail")
      Dim ThumIFolder500 As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "DE\Thumbnail500")

      '画像、サムネイル格納フォルダがなければ作成する
      '画像保存ファイルが存在しないときはDE,Thumbnail,Thumbnail500フォルダを作成する
      If NFol.FolderExt(PlanI) = False Then
        ' Creating DE also creates both thumbnail folders. Any failure returns "" before anything
        ' is written.
        Try
          Directory.CreateDirectory(PlanI)
          Directory.CreateDirectory(ThumIFolder)
          Directory.CreateDirectory(ThumIFolder500)
        Catch ex As Exception
          MessageBox.Show("フォルダを作成できませんでした")
          Return ""
        End Try
      End If

      ' The thumbnail folders are checked on their own, so a DE folder that already exists but
      ' lacks them still gets them.
      If NFol.FolderExt(ThumIFolder) = False Then
        Try
          Directory.CreateDirectory(ThumIFolder)
        Catch ex As Exception
          MessageBox.Show("Thumbnailフォルダを作成できませんでした")
          Return ""
        End Try
      End If
      If NFol.FolderExt(ThumIFolder500) = False Then
        Try
          Directory.CreateDirectory(ThumIFolder500)
        Catch ex As Exception
          MessageBox.Show("Thumbnailフォルダを作成できませんでした")
          Return ""
        End Try
      End If

      '取得した写真の撮影日をファイル名にする
      Dim dtX As DateTime
      ' The default DateTime marks "no date taken found". Every later test compares against this
      ' value.
      dtX = Nothing
      If jfn <> "" Then
        Try
          ' Reads the comments of page 1 and looks for the EXIF date taken, normally "YYYY:MM:DD
          ' hh:mm:ss". The substrings rebuild it as "YYYY/MM/DD hh:mm:ss" (chars 0-3, 5-6 and
          ' 8-18). A short or malformed string throws inside this Try, which leaves dtX at its
          ' default.
          Dim ih As Leadtools.RasterCollection(Of Leadtools.RasterCommentMetadata) = Codec.ReadComments(jfn, 1)
          For Each cmd As Leadtools.RasterCommentMetadata In ih
            If cmd.Type = RasterCommentMetadataType.DateTimeOriginal Then
              Dim dtstr As String = cmd.ToAscii()
              If IsDate(dtstr.Substring(0, 4) & "/" & dtstr.Substring(5, 2) & "/" & dtstr.Substring(8, 11)) = False Then
                Exit For
              Else
                dtX = CDate(dtstr.Substring(0, 4) & "/" & dtstr.Substring(5, 2) & "/" & dtstr.Substring(8, 11))
                Exit For
              End If
            End If
          Next
        Catch ex As Exception

        End Try
      End If

      If dtX = Nothing Then
        Dim dtn As DateTime = Now
        ' With no date taken, the name is 14 digits of the current time plus 3 digits of
        ' milliseconds, with no check for an existing file.
        InitFileName = dtn.ToString("yyyyMMddHHmmss") & String.Format("{0:D3}", dtn.Millisecond)
      Else
        InitFileName = dtX.ToString("yyyyMMddHHmmss")
        Dim SameCount As Integer = 0
        ' With a date taken, a 3-digit counter is appended, and the first free name is used. Two
        ' shots taken in the same second become ...000.jpg and ...001.jpg.
        While NFil.FileExt(PlanI, InitFileName & String.Format("{0:D3}", SameCount) & ".jpg") = True
          SameCount = SameCount + 1
        End While
        InitFileName = dtX.ToString("yyyyMMddHHmmss") & String.Format("{0:D3}", SameCount)
      End If

      '表示画像の名前を設定
      tmfn = NFil.GetFullPath(PlanI, InitFileName & ".jpg")
      '印刷情報ファイル名を設定
      Dim ppxmlfn As String = NFil.GetFullPath(PlanI, InitFileName & ".xml")
      'サムネイル画像の名前を設定
      thfn = NFil.GetFullPath(ThumIFolder, InitFileName & ".jpg")
      Dim thfn500 As String = NFil.GetFullPath(ThumIFolder500, InitFileName & ".jpg")

      If ii Is Nothing Then
        ii = New ImageInfomation()
      End If

      If jfn <> "" Then
        ' A date taken is used only when the registry value CAMERA_SATSUEIBI_FLG is 1. Otherwise
        ' the date comes from tDate, and text that isn't a date throws to the outer Catch, which
        ' returns "".
        If gr.regkey.GetValue("CAMERA_SATSUEIBI_FLG", 0) = 1 And (dtX <> Nothing) Then
          ii.ImageDate = dtX.Date
        Else
          ii.ImageDate = CDate(tDate.Text)
        End If
        ' Formats other than Jpeg and ExifJpeg411, and files whose information can't be read, are
        ' loaded and re-encoded as 24-bit JPEG. JPEG files are copied byte for byte, replacing any
        ' file of that name.
        Dim ich As CodecsImageInfo = Codec.GetInformation(jfn, False)

        If ich IsNot Nothing Then
          If ich.Format <> RasterImageFormat.Jpeg And ich.Format <> RasterImageFormat.ExifJpeg411 Then
            RI = Codec.Load(jfn)
            Codec.Save(RI, tmfn, RasterImageFormat.Jpeg, 24)
          Else
            File.Copy(jfn, tmfn, True)
            ' The source file is deleted only on the copy path, only when PICTURE_SRC_DELETE is 1,
            ' and only when no original file is being kept alongside it.
            If gr.regkey.GetValue("PICTURE_SRC_DELETE", 0) = 1 Then
              If original = "" Then
                NFil.FileDelete(jfn)
              End If
            End If
          End If
          ich.Dispose()
        Else
          RI = Codec.Load(jfn)
          Codec.Save(RI, tmfn, RasterImageFormat.Jpeg, 24)
        End If
      Else

        ii.ImageDate = CDate(tDate.Text)
        ' This is the path for the composite from CmdLayout_Click, where the image arrives in RI.
        Codec.Save(RI, tmfn, RasterImageFormat.Jpeg, 24)
      End If

      ' Both thumbnails are built from the saved JPEG, so they must come after the save above.
      MakeThumbnail.GetThumImage(tmfn, thfn)
      MakeThumbnail.GetThumImage500(tmfn, thfn500)

      If original <> "" Then
        ' A copy of the original is kept next to the JPEG under the same base name with a
        ' lowercased extension. SourceFile holds only that file name.
        Dim sourcef As String = NFil.GetFullPath(PlanI, InitFileName & StrConv(Path.GetExtension(original), VbStrConv.Lowercase))
        NFil.FileCopy(original, sourcef, False)
        ii.SourceFile = InitFileName & StrConv(Path.GetExtension(original), VbStrConv.Lowercase)
        ' The extension alone decides the type. Any extension not listed is stored as PDF with
        ' InformDocument.
        Select Case StrConv(Path.GetExtension(original), VbStrConv.Lowercase)
          Case ".pdf"
            ii.ImageType = ImageTypeEnum.PDF
            ii.ExeID = ExeIDEnum.PDF
          Case ".mp4", ".mpg", ".wmv", ".avi"
            ii.ImageType = ImageTypeEnum.Video
            ii.ExeID = ExeIDEnum.VideoOther
          Case ".tw"
            ii.ImageType = ImageTypeEnum.Dental
            ii.ExeID = ExeIDEnum.KenPhoto
          Case ".pano"
            ii.ImageType = ImageTypeEnum.Panorama
            ii.ExeID = ExeIDEnum.KenPhoto
          Case ".crio"
            ii.ImageType = ImageTypeEnum.IntraOral
            ii.ExeID = ExeIDEnum.KenPhoto
          Case ".crpano"
            ii.ImageType = ImageTypeEnum.Panorama
            ii.ExeID = ExeIDEnum.KenPhoto
          Case ".pptx", ".ppt", ".doc", ".docx", ".xls", ".xlsx"
            ii.ImageType = ImageTypeEnum.PDF
            ii.ExeID = ExeIDEnum.InformDocument
          Case ".ceph"
            ii.ImageType = ImageTypeEnum.Cephalo
            ii.ExeID = ExeIDEnum.KenPhoto
          Case Else
            ii.ImageType = ImageTypeEnum.PDF
            ii.ExeID = ExeIDEnum.InformDocument
        End Select
      Else
        If SetFlg Then
          ii.ImageType = ImageTypeEnum.SetPicture
          ii.ExeID = ExeIDEnum.SetPicture
          ' The set list is resized to 31 entries (indices 0-30), matching the slot indexes that
          ' CmdLayout_Click fills.
          ReDim Preserve sp(30)
          ii.SetInfomation = sp
        Else
          ' The mode is set by the layout and folder handlers. A mode not listed leaves
          ' ii.ImageType as it was.
          Select Case SavePictureMode
            Case SavePictureEnum.Cephlo
              ii.ImageType = ImageTypeEnum.Cephalo
            Case SavePictureEnum.CT
              ii.ImageType = ImageTypeEnum.CT
            Case SavePictureEnum.Dental
              ii.ImageType = ImageTypeEnum.Dental
            Case SavePictureEnum.Other
              ii.ImageType = ImageTypeEnum.PDF
            Case SavePictureEnum.Panorama
              ii.ImageType = ImageTypeEnum.Panorama
            Case SavePictureEnum.Photo
              ii.ImageType = ImageTypeEnum.IntraOral
          End Select
          ii.ExeID = ExeIDEnum.SetPicture
        End If
      End If
      ii.KNo = KI.KaruteNo   '(2019.02.13)
      GlobalRegistry.NXmlClass.SaveXmlClass(ppxmlfn, ii, GetType(ImageInfomation), False)
      ii.XmlFile = ppxmlfn
      ' RI is disposed here even when the caller passed it in, so callers must not use that image
      ' after this call.
      If RI IsNot Nothing Then RI.Dispose()

      IL.Add(tmfn, ii)
      ' The thumbnail is set on the last item, which relies on Add appending the new picture at
      ' the end of IL.
      IL.SetThumnailImage(IL.Items(IL.Items.Count - 1))

      If Not original = "" Then
        ' The log names the original when there is one, and otherwise names jfn, which is empty
        ' for a composite.
        gr.SetLog("DE", gr.GetPatientNo(KI.KaruteNo), KI.KanjyaMei, original & "を保存しました")
      Else
        gr.SetLog("DE", gr.GetPatientNo(KI.KaruteNo), KI.KanjyaMei, jfn & "を保存しました")
      End If
      Return tmfn

    Catch ex As Exception
      MessageBox.Show(ex.Message.ToString, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
      Return ""
    End Try

  End Function

#End Region
  ''' <summary>
  ''' Handles both layout radio buttons by their Name. The folder button is refused while another
  ''' folder is being browsed.
  ''' </summary>
  Private Sub CmdLayout2_Click(sender As Object, e As RoutedEventArgs) Handles CmdLayoutKanjya.Click, CmdLayoutFolder.Click

    Dim obj As RadioButton = CType(sender, RadioButton)

    Select Case obj.Name
      Case "CmdLayoutKanjya"
        '【レイアウト／解除画面】の倍以外のコマンドは全てfalse
        SetWindowLayout(True, False, True, True, False, False, False, True, False)
      Case "CmdLayoutFolder"
        If BrowseFlg Then
          MessageBox.Show("他のフォルダ画像を展開中です。")
          Exit Sub
        End If
        ' Pictures saved from the browsed folder are typed as IntraOral through PictureSave's mode
        ' mapping.
        SavePictureMode = SavePictureEnum.Photo

        Dim objBrowser As New System.Windows.Forms.FolderBrowserDialog()

        Try
          ' The last folder chosen is stored in the registry and offered again as the start folder
          ' next time.
          Dim bfp As String = Functions.GetRegData("LAST_BROWSE_FOLDER", "")
          If bfp <> "" Then objBrowser.SelectedPath = bfp
          If objBrowser.ShowDialog() = Forms.DialogResult.OK Then
            '選択された「LAST_BROWSE_FOLDER」を取得する
            BrowseFolderPath = objBrowser.SelectedPath
            ' The folder is stored before browsing starts, so it is kept even if BrowseFolder
            ' throws into the Catch below.
            Functions.SetRegData("LAST_BROWSE_FOLDER", objBrowser.SelectedPath, Microsoft.Win32.RegistryValueKind.String)
            SetWindowLayout(True, False, True, False, True, False, True, True, False)
            BrowseFolder(objBrowser.SelectedPath, False)
          End If
        Catch ex As Exception
          MessageBox.Show("エラーが発生し、処理を中止しました")
        Finally
          If objBrowser IsNot Nothing Then CType(objBrowser, IDisposable).Dispose()
        End Try
    End Select

  End Sub



  ''' <summary>
  ''' Toggles auto-set mode. The button's Tag is "1" while the mode is on and "0" while it is off.
  ''' Turning it on replaces each empty slot's Image with its set-order number. Turning it off puts
  ''' an empty Image back in each numbered slot.
  ''' </summary>
  Private Sub CmdLayoutAuto_Click(sender As Object, e As RoutedEventArgs) Handles CmdLayoutAuto.Click

    Dim obj As Primitives.ToggleButton = CType(sender, Primitives.ToggleButton)

    Dim ppp As PicturePosition = CType(DropArea.Tag, PicturePosition)

    'オート指定設定無しの場合線頭
    If ppp.ExpressList.Count = 0 Then
      ' Without a set order the mode can't start, so the toggle and its Tag are put back to off.
      MessageBox.Show("セット順が設定されていません。レイアウト選択画面で対象レイアウトを右クリックし、オートセット順登録後に再読み込みしてください。", "達人プラス", MessageBoxButton.OK, MessageBoxImage.Information)
      obj.IsChecked = False
      obj.Tag = "0"
      Exit Sub
    End If

    If obj.Tag = "0" Then

      obj.Tag = "1"
      ' Single selection in FIL lets one picture be placed at a time.
      FIL.SelectedMode = NImageList2.SelectedModeENum.Single

      For Each border1 As Border In DropArea.Children

        ' Drops are switched off for every slot first. Slots that already hold a picture keep them
        ' off, so in auto mode only the numbered empty slots accept drops.
        border1.AllowDrop = False
        Dim img1 As System.Windows.Controls.Image = CType(border1.Child, System.Windows.Controls.Image)
        If img1.Source Is Nothing = False Then Continue For

        Dim ppi As PicturePositionItem = CType(border1.Tag, PicturePositionItem)

        'オート設定時数字を表示
        Dim tb1 As New TextBlock
        tb1.Background = Brushes.White
        tb1.TextAlignment = TextAlignment.Center
        tb1.VerticalAlignment = VerticalAlignment.Center
        ' The number is sized from the slot: the top margin is 10% of its height, and the font is
        ' 70% of the height for a wide slot or 60% of the width otherwise. A 200x100 slot gets a
        ' margin of 10 and a font size of 70.
        tb1.Margin = New Thickness(0, ppi.Win.H * 0.1, 0, 0)
        border1.Width = ppi.Win.W
        border1.Height = ppi.Win.H
        tb1.FontFamily = New Media.FontFamily("Meiryo")
        If ppi.Win.W > ppi.Win.H Then
          tb1.FontSize = ppi.Win.H * 0.7
        Else
          tb1.FontSize = ppi.Win.W * 0.6
        End If
        tb1.Text = ppi.ExpressIndex

        border1.Child = tb1

        border1.AllowDrop = True

        'ドラッグ＆ドロップイベントの追加.
        AddHandler border1.DragEnter, New DragEventHandler(AddressOf Image_DragEnter)
        AddHandler border1.Drop, New DragEventHandler(AddressOf Image_Drop)

        AddHandler img1.DragEnter, New DragEventHandler(AddressOf Image_DragEnter)
        AddHandler img1.Drop, New DragEventHandler(AddressOf Image_Drop)
      Next

    Else

      obj.IsChecked = False
      obj.Tag = "0"

      For Each border1 As Border In DropArea.Children

        ' Turning the mode off lets every slot accept drops again, filled ones included.
        border1.AllowDrop = True

        'オート設定解除
        Dim img1 As System.Windows.Controls.Image = New System.Windows.Controls.Image
        ' Only slots showing a number get a new empty Image. Slots with a picture keep it.
        If TypeOf border1.Child Is TextBlock = False Then Continue For
        Dim tb1 As TextBlock = CType(border1.Child, TextBlock)


        border1.Child = img1
        img1.Width = tb1.Width
        img1.Height = tb1.Height

        'ドラッグ＆ドロップイベントの追加.
        AddHandler border1.DragEnter, New DragEventHandler(AddressOf Image_DragEnter)
        AddHandler border1.Drop, New DragEventHandler(AddressOf Image_Drop)

        AddHandler img1.DragEnter, New DragEventHandler(AddressOf Image_DragEnter)
        AddHandler img1.Drop, New DragEventHandler(AddressOf Image_Drop)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Handles the close, save and print buttons of the layout and folder views by their Name.
  ''' </summary>
  Private Sub CmdLayout_Click(sender As Object, e As RoutedEventArgs) Handles CmdLayoutClose.Click, CmdLayoutSave.Click, CmdLayoutPrint.Click, CmdFolderClose.Click

    Dim obj As Button = CType(sender, Button)

    Select Case obj.Name
      Case "CmdLayoutClose"
        SetWindowLayout(False, True, False, False, False, False, False, True, False)
      Case "CmdFolderClose"
        'フォルダブラウズ時印刷ボタン表示不可のため保存時別処理
        SavePictureMode = SavePictureEnum.Photo
        SetWindowLayout(False, True, False, False, False, False, False, True, True)
      Case "CmdLayoutSave"
        'サムネイル画像表示
        Me.Cursor = Cursors.Wait

        '合成画像を出力
        Dim ppp As PicturePosition = CType(DropArea.Tag, PicturePosition)

        ' The composite canvas is a 24-bit BGR image of the layout's size. It is filled with
        ' BS.LayoutSetColor, read as an HTML colour, and a colour that can't be read stops the
        ' save before any file is written.
        Dim rs As New RasterImage(RasterMemoryFlags.Conventional, ppp.ImageW, ppp.ImageH, 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)

        Try
          Dim f1 As New Leadtools.ImageProcessing.FillCommand()
          f1.Color = Leadtools.Drawing.RasterColorConverter.FromColor(System.Drawing.ColorTranslator.FromHtml(BS.LayoutSetColor))
          f1.Run(rs)
        Catch ex As Exception
          MessageBox.Show("背景色設定が正しくありません。")
          Me.Cursor = Nothing
          Exit Sub
        End Try

        Dim cmb As New CombineFastCommand()
        cmb.DestinationImage = rs
        cmb.SourcePoint = New Leadtools.LeadPoint(0, 0)
        ' Each slot picture is copied into its rectangle on the canvas, which is the destination
        ' image.
        cmb.Flags = CombineFastCommandFlags.Destination1

        Dim spi As New ImageInfomation

        spi.PrintXMLFile = ppp.PPXMLFile

        ' The 31 entries, all starting as "", hold each slot's file name at the slot's Index. A
        ' slot Index must lie within 0-30.
        Dim sp(30) As String
        Dim i As Integer
        For i = 0 To 30
          sp(i) = ""
        Next i

        Dim wm As New WinMater
        ' The bar advances once per child, including empty slots, so it reaches its maximum at the
        ' end. DoEvents keeps it redrawing during the loop.
        wm.PB.Maximum = DropArea.Children.Count
        wm.PB.Minimum = 0
        wm.PB.Value = 0
        wm.Owner = Me
        wm.Show()

        For Each Border1 As Border In DropArea.Children
          ' Slots showing a number in auto mode, and Images with no Tag, add nothing to the
          ' composite.
          If TypeOf Border1.Child Is System.Windows.Controls.Image = False Then Continue For
          Dim img1 As System.Windows.Controls.Image = CType(Border1.Child, System.Windows.Controls.Image)
          If img1.Tag IsNot Nothing Then

            Dim smf As Boolean = False
            Dim fn As String = ""
            Dim original As String = ""
            ' A slot's Tag is an item from either image list type. NewFlg marks a picture that has
            ' not been saved to the patient folder yet.
            If TypeOf img1.Tag Is NImageList.ImageListItem Then
              Dim li As NImageList.ImageListItem = CType(img1.Tag, NImageList.ImageListItem)
              smf = li.NewFlg
              fn = li.FileName
              If li.ImageInfo IsNot Nothing Then
                original = li.ImageInfo.SourceFile
              End If
            Else
              Dim li2 As NImageList2.ImageListItem = CType(img1.Tag, NImageList2.ImageListItem)
              smf = li2.NewFlg
              fn = li2.FileName
              If li2.ImageInfo IsNot Nothing Then
                original = li2.ImageInfo.SourceFile
              End If
            End If

            Dim pi As PicturePositionItem = CType(Border1.Tag, PicturePositionItem)

            Dim ri As RasterImage = Codec.Load(fn)
            ' An 8-bit picture is overwritten on disk as a 24-bit JPEG and then reloaded before it
            ' is combined.
            If ri.BitsPerPixel = 8 Then
              Codec.Save(ri, fn, RasterImageFormat.Jpeg, 24)
              ri.Dispose()
              ri = Codec.Load(fn)
            End If

            ri = ImageResize(ri, pi.Picture.W, pi.Picture.H)

            ' The picture is scaled to the slot's picture size. GetLayoutSavePosition then turns
            ' the slot's Position into the target rectangle on the canvas.
            Dim lr As System.Drawing.Rectangle = GetLayoutSavePosition(pi.Position, ri.Width, ri.Height, pi.Picture)

            cmb.DestinationRectangle = New Leadtools.LeadRect(lr.X, lr.Y, lr.Width, lr.Height)
            ri.AddRectangleToRegion(Nothing, New Leadtools.LeadRect(0, 0, ri.Width, ri.Height), RasterRegionCombineMode.Set)

            Try
              ' A failure stops the whole save and returns to the normal view. Pictures already
              ' saved by PictureSave in earlier passes stay saved.
              cmb.Run(ri)
            Catch ex As Exception
              MessageBox.Show("エラーが発生し、合成画像を作成できませんでした")
              gr.SetLog("DE", KI.KaruteNo, "合成画像", ex.Message.ToString)
              Me.Cursor = Nothing
              wm.Close()
              SetWindowLayout(False, True, False, False, False, False, False, True, False)
              Exit Sub
            End Try

            ri.Dispose()

            Dim fn1 As String
            If smf = True Then
              ' New pictures are saved first, with their original file, so the set records a file
              ' that exists in the patient folder.
              fn1 = PictureSave(fn, original)
            Else
              fn1 = fn
            End If
            sp(pi.Index) = Functions.GetDynamicFileName(fn1, gr.GetPatientFolder(KI.KaruteNo))
          End If
          wm.PB.Value = wm.PB.Value + 1
          wm.DoEvents()
        Next
        wm.Close()

        ' Saves the canvas as one set picture that carries the slot file list and the layout's
        ' print XML. PictureSave disposes rs.
        PictureSave("", "", True, rs, sp, spi)
        IL.Sort()
        IL.SelectedAll(False)
        SetWindowLayout(False, True, False, False, False, False, False, True, False)
        Me.Cursor = Nothing
      Case "CmdLayoutPrint"

        Dim wp As New WinPrint
        wp.gr = gr
        wp.BS = BS
        wp.KI = KI
        wp.Owner = Me
        wp.MWindow = Me

        Dim ppp As PicturePosition = CType(DropArea.Tag, PicturePosition)

        wp.PP = ppp

        For Each border1 As Border In DropArea.Children
          If TypeOf border1.Child Is System.Windows.Controls.Image = False Then Continue For
          Dim img1 As System.Windows.Controls.Image = CType(border1.Child, System.Windows.Controls.Image)
          If img1.Tag Is Nothing Then Continue For
          Dim ppi As PicturePositionItem = CType(border1.Tag, PicturePositionItem)

          Dim fn As String
          Dim xn As String = ""
          Dim xn2 As String = ""
          Dim pit As New WinPrint.PrintItem
          If TypeOf img1.Tag Is NImageList.ImageListItem Then
            Dim li As NImageList.ImageListItem = CType(img1.Tag, NImageList.ImageListItem)
            fn = li.FileName
            ' For this list type the source file is found under the patient's Clinical folder.
            ' Plaque and pocket data are taken from an XML file with the same base name beside it.
            Dim fnp As String = Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical", li.ImageInfo.SourceFile)

            Select Case li.ImageInfo.ExeID
              Case ExeIDEnum.Plaque
                xn = Path.Combine(Path.GetDirectoryName(fnp), Path.GetFileNameWithoutExtension(li.ImageInfo.SourceFile) & ".xml")
              Case ExeIDEnum.Pocket
                xn2 = Path.Combine(Path.GetDirectoryName(fnp), Path.GetFileNameWithoutExtension(li.ImageInfo.SourceFile) & ".xml")
            End Select

            pit.ii = li.ImageInfo
          Else
            '2023.10.30 DE高速化
            Dim li2 As NImageList2.ImageListItem = CType(img1.Tag, NImageList2.ImageListItem)
            fn = li2.FileName
            ' Items of this list type pass no plaque or pocket XML names.
            pit.ii = li2.ImageInfo
          End If
          pit.Filename = fn
          pit.PlaqueXMLName = xn
          pit.PocketXMLName = xn2
          pit.PP = ppi
          wp.Print.Add(pit)

        Next
        Try
          ' Prepare runs before the dialog opens. The view returns to normal only after the dialog
          ' closes without an error, and on an error it stays in layout.
          wp.Prepare()
          wp.ShowDialog()
          SetWindowLayout(False, True, False, False, False, False, False, True, False)
        Catch ex As Exception
          MessageBox.Show("エラーが発生し、印刷プレビューを作成できませんでした")
        End Try
    End Select

  End Sub

End Class
