Imports System.IO
Imports System.Windows.Interop
Imports System.Windows.Threading
Imports Leadtools.Codecs
Imports Leadtools.Twain

''' <summary>
''' The start of the main window and the handlers that its XAML names call for: the patient, the
''' kind filters, the programs started for the patient, the layout, the folder and the picture
''' tools.
''' </summary>
Partial Public Class MainWindow

#Region "Start"
    Public Sub New()
        InitializeComponent()

        gr = New GlobalRegistry(False, True, False)
        BS = gr.BS
        If BS Is Nothing Then
            MessageBox.Show("初期設定を読めませんでした。" & vbCrLf & "初期設定が終わっていないかデータフォルダにアクセスできません")
            Environment.Exit(0)
        End If
        IInfo = gr.GetIinInfo
        If gr.CheckLicense(IInfo) = False Then
            MessageBox.Show("ライセンスを確認できませんでした。" & vbCrLf & "ライセンス登録を行ってください。")
            Environment.Exit(0)
        End If

        UI = New UIHelper(gr, BS)
        Codec = New RasterCodecs
        AppPath = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
        TempFolder = Path.Combine(Path.GetTempPath(), "Tatsujin6")
        TempPictureFolder = Path.Combine(TempFolder, "DE")
        Directory.CreateDirectory(TempPictureFolder)
        LayoutBorderList = New List(Of Border)

        ' The folder view lists these extensions (registry EXTENSIONS, comma separated); by
        ' default the pictures and the originals that PictureSave knows.
        Dim ext As String = Functions.GetCommonRegData("EXTENSIONS", "")
        If ext = "" Then ext = ".jpg,.png,.bmp,.gif,.pdf,.mp4,.mpg,.wmv,.avi,.tw,.pano,.crio,.crpano,.ceph,.pptx,.ppt,.doc,.docx,.xls,.xlsx"
        Extensions = (From x In Split(ext, ",") Where Trim(x) <> "" Select StrConv(Trim(x), VbStrConv.Lowercase)).ToList

        FusenM = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\Fusen.xml"), GetType(List(Of BikoMasterItem)))
        If FusenM Is Nothing Then FusenM = New List(Of BikoMasterItem)

        ' A YView (AG) installation is used when its settings name a data folder.
        Try
            AGBS = New BaseSetting(True)
            AGMode = AGBS.Status
        Catch ex As Exception
            AGMode = False
        End Try

        IL.gr = gr
        IL.BS = BS
        IL.UI = UI
        IL.MWindow = Me
        IL.ItemHeight = 200
        FIL.MWindow = Me
        FIL.DragMode = True
        FIL.HorizonalMode = True
        SL.Owner = Me

        CmdLayoutAuto.Tag = "0"
        CmdDateAll.Tag = "0"
        If BS.WindowDateAllFlg Then CmdDateAll_Click(CmdDateAll, Nothing)
        tDate.Text = Today.ToString("yyyy/MM/dd")
        IL.Hyojibi = Today
        SetOtherButtons()
        SetOptVisible()

        Tim = New DispatcherTimer
        Tim.Interval = New TimeSpan(0, 0, 2)

        Me.Title = IInfo.Name & "   --   " & "達人プラス Version6 (Version " & gr.regkey.GetValue("Version", "6.00") & ")"
        TopGrid.Visibility = Visibility.Visible
        LeftGrid.Visibility = Visibility.Visible
        Top2Grid.Visibility = Visibility.Visible
        Top2SP.Visibility = Visibility.Visible
        Top3Grid.Visibility = Visibility.Visible
        MainPanel.Visibility = Visibility.Visible
        SetWindowLayout(False, True, False, False, False, False, False, True, True)
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Other programs (the karte note) bring DE forward through this handle.
        WinHandle = New WindowInteropHelper(Me).Handle.ToInt32
        gr.regkey2.SetValue("DEWinHandle", WinHandle, Microsoft.Win32.RegistryValueKind.DWord)
        Try
            twainSession = New TwainSession
            twainSession.Startup(New WindowInteropHelper(Me).Handle, "Cyvinex", "DE", "6", "DE", TwainStartupFlags.None)
            twainAvailable = True
        Catch ex As Exception
            twainAvailable = False
        End Try

        ' With HKLM TOUCH_MODE 1 the lists get scroll bars wide enough for a finger.
        TouchMode = gr.regkey.GetValue("TOUCH_MODE", 0) = 1
        If TouchMode Then
            IL.TouchModeChange()
            FIL.TouchModeChange()
        End If
        LeftPanel.UpdateLayout()
        MenuHeight = CInt(LeftPanel.ActualHeight)
        WindowSizeChange()

        AddHandler SingleInstanceHelper.SingleInstanceApp.RemoteObject.Received, AddressOf RemoteEventRecieved
        SetSwitch(Environment.GetCommandLineArgs())
        Tim.IsEnabled = True
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        gr.regkey2.SetValue("DEWinHandle", 0, Microsoft.Win32.RegistryValueKind.DWord)
        If twainAvailable Then twainSession.Shutdown()
    End Sub

    ''' <summary>A later DE.exe hands its command line over (on a worker thread); Tim_Tick runs it.</summary>
    Public Sub RemoteEventRecieved(ByVal sender As Object, ByVal e As SingleInstanceHelper.RemoteObject.RemoteEventArgs)
        NewInstance = e.CommandArgs
    End Sub

    Private Sub Tim_Tick(sender As Object, e As EventArgs) Handles Tim.Tick
        Tim.IsEnabled = False
        If NewInstance IsNot Nothing AndAlso NewInstance.Length > 0 Then
            SingleInstanceHelper.SingleInstanceApp.Helper.WindowActivate(Me)
            Dim args As String() = NewInstance
            NewInstance = Nothing
            SetSwitch(args)
        End If
        Tim.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Shows the patient k (Nothing clears the screen). With Reload the date goes back to today and
    ''' the patient's pictures are read again; without it only the header changes.
    ''' </summary>
    Public Sub SetPatient(ByVal k As KanjyaItem, ByVal Reload As Boolean)
        If k Is Nothing Then
            KI = Nothing
            tKarute.Text = ""
            tKanjyaMei.Text = ""
            tTanto.Text = ""
            IL.Clear()
            SL.SumItems = Nothing
            SwitchView()
            Exit Sub
        End If
        KI = k
        tKarute.Text = gr.GetPatientNo(KI.KaruteNo)
        tKanjyaMei.Text = KI.KanjyaMei & " " & KI.SexName & " "
        If KI.Tanjyobi <> Date.MinValue Then
            tKanjyaMei.Text &= KI.Nenrei & "才(" & KI.Tanjyobi.ToString("yyyy/MM/dd") & ")"
        End If
        If KI.TantoIshi <> "" And KI.TantoEiseishi <> "" Then
            tTanto.Text = "担当Dr:" & KI.TantoIshi & " / 担当DH:" & KI.TantoEiseishi
        ElseIf KI.TantoIshi <> "" Then
            tTanto.Text = "担当Dr:" & KI.TantoIshi
        ElseIf KI.TantoEiseishi <> "" Then
            tTanto.Text = "担当DH:" & KI.TantoEiseishi
        Else
            tTanto.Text = ""
        End If
        If Reload Then
            tDate.Text = Today.ToString("yyyy/MM/dd")
            IL.Hyojibi = Today
            SwitchView()
            SetPicture()
            If SL.Visibility = Visibility.Visible Then SwitchSummaryDisp(True)
        End If
    End Sub

    ''' <summary>
    ''' Lists the picture of a record (the .jpg beside the .xml) that another program saved for
    ''' the shown patient, unless it is listed already.
    ''' </summary>
    Private Sub AddRecord(ByVal XmlFile As String)
        Dim jpg As String = Path.ChangeExtension(XmlFile, ".jpg")
        If KI Is Nothing OrElse NFil.FileExt(jpg) = False Then Exit Sub
        If Not jpg.StartsWith(gr.GetPatientFolder(KI.KaruteNo), StringComparison.OrdinalIgnoreCase) Then Exit Sub
        If IL.Items.Exists(Function(i) String.Equals(i.FileName, jpg, StringComparison.OrdinalIgnoreCase)) Then Exit Sub
        LoadFile(New FileInfo(jpg))
        IL.Sort()
        IL.SetThumbnail()
    End Sub

    ''' <summary>Leaves a layout or folder view for the patient's picture list.</summary>
    Private Sub SwitchView()
        If DropArea.Visibility = Visibility.Visible OrElse FIL.Visibility = Visibility.Visible Then
            SetWindowLayout(False, True, False, False, False, False, False, True, True)
        End If
    End Sub

    ''' <summary>Each kind button shows whether its kind is listed.</summary>
    Private Sub SetOptVisible()
        Dim pairs = {New With {.B = CmdOptPano, .V = IL.PanoVisible}, New With {.B = CmdOptCT, .V = IL.CTVisible},
                     New With {.B = CmdOptDental, .V = IL.DentalVisible}, New With {.B = CmdOptOral, .V = IL.IntraOralVisible},
                     New With {.B = CmdOptSetPicture, .V = IL.SetPictureVisible}, New With {.B = CmdOptVideo, .V = IL.VideoVisible},
                     New With {.B = CmdOptClinical, .V = IL.ClinicalVisible}, New With {.B = CmdOptEtc, .V = IL.EtcVisible}}
        For Each p In pairs
            p.B.Opacity = If(p.V, 1.0, 0.4)
        Next
    End Sub

#End Region

#Region "Patient"
    Private Sub CmdKarute_Click(sender As Object, e As RoutedEventArgs) Handles CmdKarute.Click
        UI.Owner = Me
        If UI.PatientSearch() Then SetPatient(UI.KI, True)
    End Sub
#End Region

#Region "Programs started for the patient"
    ''' <summary>Starts a program of the install folder; "/p" makes it tell DE when it closes.</summary>
    Private Sub StartProgram(ByVal Exe As String, ByVal Args As String)
        Try
            Process.Start(NFil.GetFullPath(AppPath, Exe), Args)
        Catch ex As Exception
            MessageBox.Show(Exe & "を起動できませんでした" & vbCrLf & ex.Message)
        End Try
    End Sub

    Private Function PatientArgs() As String
        Return "/p /c " & gr.GetPatientNo(KI.KaruteNo) & " /d " & tDate.Text
    End Function

    Private Sub CmdChart_Click(sender As Object, e As RoutedEventArgs) Handles CmdPlaque.Click, CmdPocket.Click, CmdKokuJyoho.Click, CmdEuro.Click,
        CmdRC.Click, CmdDiagnodent.Click, CmdQuotation.Click, CmdChiryoKeikaku.Click, CmdKanjyaKarte.Click, CmdYakujyo.Click, CmdLetter.Click,
        CmdOptionalData.Click, CmdImplant.Click, CmdApodent.Click, CmdDentalCulture.Click, CmdMovie3.Click
        If KI Is Nothing AndAlso sender Is CmdYakujyo Then
            StartProgram("Medicine.exe", "/d " & tDate.Text)
            Exit Sub
        End If
        If CheckKanjya() = False Then Exit Sub
        Select Case CType(sender, Button).Name
            Case "CmdPlaque" : StartProgram("Plaque.exe", PatientArgs())
            Case "CmdPocket" : StartProgram("Pocket.exe", PatientArgs())
            Case "CmdKokuJyoho" : StartProgram("KokuJyoho.exe", PatientArgs())
            Case "CmdEuro" : StartProgram("EuroPerio.exe", PatientArgs())
            Case "CmdRC" : StartProgram("RC.exe", PatientArgs())
            Case "CmdDiagnodent" : StartProgram("Diagnodent.exe", PatientArgs())
            Case "CmdQuotation" : StartProgram("Quotation.exe", PatientArgs())
            Case "CmdChiryoKeikaku" : StartProgram("ChiryoKeikaku.exe", PatientArgs())
            Case "CmdKanjyaKarte" : StartProgram("KarteNote.exe", "/c " & gr.GetPatientNo(KI.KaruteNo))
            Case "CmdYakujyo" : StartProgram("Medicine.exe", PatientArgs())
            Case "CmdLetter" : StartProgram("Pamphlet.exe", PatientArgs())
            Case "CmdOptionalData" : StartProgram("OtherData.exe", PatientArgs())
            Case "CmdImplant" : StartProgram("Implant.exe", PatientArgs())
            Case "CmdApodent" : StartProgram("Apodent.exe", PatientArgs())
            Case "CmdDentalCulture" : StartProgram("DentalCulture.exe", PatientArgs())
            Case "CmdMovie3" : StartProgram("VideoCapture.exe", "-c " & gr.GetPatientNo(KI.KaruteNo))
        End Select
    End Sub

    Private Sub CmdApodentWeb_Click(sender As Object, e As RoutedEventArgs) Handles CmdApodentWeb.Click
        Dim UC As UrlItem = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(AppPath, "Url.xml"), GetType(UrlItem))
        If UC Is Nothing Then UC = New UrlItem
        Try
            Process.Start(UC.ApodentUrl)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The clinic's own programs (Master\OtherButton.xml, a list of ButtonItem): the button shows
    ''' Name and starts Path with Arg, where #KNO# stands for the patient number.
    ''' </summary>
    Private OtherButtons As List(Of ButtonItem)

    Private Sub SetOtherButtons()
        OtherButtons = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\OtherButton.xml"), GetType(List(Of ButtonItem)))
        If OtherButtons Is Nothing Then OtherButtons = New List(Of ButtonItem)
        Dim bs() As Button = {CmdOther1, CmdOther2, CmdOther3, CmdOther4, CmdOther5}
        For i As Integer = 0 To bs.Length - 1
            If i < OtherButtons.Count AndAlso OtherButtons(i).Path <> "" Then
                bs(i).Content = OtherButtons(i).Name
            Else
                bs(i).Visibility = Visibility.Collapsed
            End If
        Next
    End Sub

    Private Sub CmdOther_Click(sender As Object, e As RoutedEventArgs) Handles CmdOther1.Click, CmdOther2.Click, CmdOther3.Click, CmdOther4.Click, CmdOther5.Click
        Dim b As ButtonItem = OtherButtons(CInt(Right(CType(sender, Button).Name, 1)) - 1)
        Dim KNo As String = If(KI Is Nothing, "", gr.GetPatientNo(KI.KaruteNo))
        Try
            Process.Start(b.Path, Replace(b.Arg, "#KNO#", KNo))
        Catch ex As Exception
            MessageBox.Show(b.Name & "を起動できませんでした" & vbCrLf & ex.Message)
        End Try
    End Sub
#End Region

#Region "Windows of DE"
    Private Sub CmdCamera_Click(sender As Object, e As RoutedEventArgs) Handles CmdCamera.Click
        If CheckKanjya() = False Then Exit Sub
        If BS.VideoUnLock = False Then
            MessageBox.Show("ビデオの許可申請を行ってください" & vbCrLf & "詳しくはサポートセンターまでお問い合わせ下さい")
            Exit Sub
        End If
        Dim w As New WinVCapture(gr, BS, KI, Codec)
        w.Owner = Me
        w.ShowDialog()
        SetPicture()
    End Sub

    Private Sub CmdMovie2_Click(sender As Object, e As RoutedEventArgs) Handles CmdMovie2.Click
        If CheckKanjya() = False Then Exit Sub
        Dim w As New WinVideo2(gr, BS, KI, Codec)
        w.Owner = Me
        w.ShowDialog()
    End Sub

    ''' <summary>Exports the selected videos as MJPEG AVI files into a folder.</summary>
    Private Sub CmdMovie_Click(sender As Object, e As RoutedEventArgs) Handles CmdMovie.Click
        If CheckKanjya() = False Then Exit Sub
        Dim vs = (From i In IL.SelectedItems Where i.ImageInfo.ImageType = ImageTypeEnum.Video).ToList
        If vs.Count = 0 Then
            MessageBox.Show("保存する動画を選択して下さい")
            Exit Sub
        End If
        Using fbd As New Forms.FolderBrowserDialog
            If fbd.ShowDialog <> Forms.DialogResult.OK Then Exit Sub
            For Each i In vs
                Dim w As New WinConvert
                w.gr = gr
                w.BS = BS
                w.KI = KI
                w.i = i
                w.TargetDir = fbd.SelectedPath
                w.Owner = Me
                w.ShowDialog()
            Next
        End Using
        IL.SelectedAll(False)
    End Sub

    Private Sub CmdPictureSearch_Click(sender As Object, e As RoutedEventArgs) Handles CmdPictureSearch.Click
        Dim w As New WinSearch
        w.gr = gr
        w.BS = BS
        w.UI = UI
        w.MWindow = Me
        w.OwnerKI = KI
        w.Owner = Me
        w.Show()
    End Sub

    ''' <summary>Romexis (GC) X-ray pictures of the shown date go into the patient's Import folder.</summary>
    Private Sub CmdImportX_Click(sender As Object, e As RoutedEventArgs) Handles CmdImportX.Click
        If CheckKanjya() = False Then Exit Sub
        Dim gc As New GCImport(gr, BS, Codec)
        gc.KNo = gr.GetPatientNo(KI.KaruteNo)
        gc.Satsueibi = CDate(tDate.Text)
        Try
            If gc.Import() = False OrElse gc.LastError <> "" Then MessageBox.Show(gc.LastError)
        Catch ex As Exception
            MessageBox.Show("Romexisを起動できませんでした" & vbCrLf & ex.Message)
        End Try
        SetPicture()
    End Sub

    Private Sub CmdTwain_Click(sender As Object, e As RoutedEventArgs) Handles CmdTwain.Click
        If CheckKanjya() = False Then Exit Sub
        If twainAvailable = False Then
            MessageBox.Show("スキャナ(TWAIN)を使用できません")
            Exit Sub
        End If
        SavePictureMode = SavePictureEnum.Other
        Try
            twainSession.Acquire(TwainUserInterfaceFlags.Show)
        Catch ex As Exception
            MessageBox.Show("スキャナから取り込めませんでした" & vbCrLf & ex.Message)
        End Try
        SavePictureMode = SavePictureEnum.Photo
        IL.Sort()
    End Sub

    ''' <summary>Each scanned page is stored as a picture of the patient.</summary>
    Private Sub twainSession_AcquirePage(sender As Object, e As TwainAcquirePageEventArgs) Handles twainSession.AcquirePage
        If e.Image Is Nothing Then Exit Sub
        Dim fn As String = Path.Combine(TempPictureFolder, Now.ToString("yyyyMMddHHmmssfff") & ".jpg")
        Codec.Save(e.Image, fn, Leadtools.RasterImageFormat.Jpeg, 24)
        PictureSave(fn)
        NFil.FileDelete(fn)
    End Sub

    ''' <summary>Double-click opens a picture in the editor while this is on, else in the program that made it.</summary>
    Private Sub CmdEdit_Click(sender As Object, e As RoutedEventArgs) Handles CmdEdit.Click
        If DblClickOpe = DblClickOpeEnum.Source Then
            DblClickOpe = DblClickOpeEnum.Edit
            CmdEdit.Background = Media.Brushes.LightSkyBlue
        Else
            DblClickOpe = DblClickOpeEnum.Source
            CmdEdit.ClearValue(Button.BackgroundProperty)
        End If
    End Sub
#End Region

#Region "Layout and folder"
    ''' <summary>Picks a layout (Master\Layout) and shows it with the patient's pictures below.</summary>
    Private Sub CmdLayoutSelect_Click(sender As Object, e As RoutedEventArgs) Handles CmdLayout.Click
        If CheckKanjya() = False Then Exit Sub
        Dim w As New WinLayout(gr, BS, GetType(PicturePosition), "Layout")
        w.Owner = Me
        If w.ShowDialog() <> True Then Exit Sub
        PP = CType(w.SelectedItem, PicturePosition)
        SetLayout(PP)
        CmdLayoutAuto.IsChecked = False
        CmdLayoutAuto.Tag = "0"
        CmdLayoutKanjya.IsChecked = True
        SetWindowLayout(True, False, True, True, False, True, False, True, False)
    End Sub

    ''' <summary>Lists a folder's files below the patient's pictures; dragging them up stores them.</summary>
    Private Sub CmdFolder_Click(sender As Object, e As RoutedEventArgs) Handles CmdFolder.Click
        If CheckKanjya() = False Then Exit Sub
        If BrowseFlg Then
            MessageBox.Show("他のフォルダ画像を展開中です。")
            Exit Sub
        End If
        Using fbd As New Forms.FolderBrowserDialog
            Dim bfp As String = Functions.GetRegData("LAST_BROWSE_FOLDER", "")
            If bfp <> "" Then fbd.SelectedPath = bfp
            If fbd.ShowDialog() <> Forms.DialogResult.OK Then Exit Sub
            BrowseFolderPath = fbd.SelectedPath
            Functions.SetRegData("LAST_BROWSE_FOLDER", fbd.SelectedPath, Microsoft.Win32.RegistryValueKind.String)
        End Using
        SavePictureMode = SavePictureEnum.Photo
        SetWindowLayout(True, True, False, False, True, False, True, True, True)
        BrowseFolder(BrowseFolderPath, False)
    End Sub

    Private Sub IL_DragEnter(sender As Object, e As DragEventArgs) Handles IL.DragEnter
        If KI IsNot Nothing AndAlso e.Data.GetDataPresent("ImageItem2") Then
            e.Effects = DragDropEffects.Copy
        Else
            e.Effects = DragDropEffects.None
        End If
        e.Handled = True
    End Sub

    ''' <summary>The folder files selected below are stored as the patient's pictures.</summary>
    Private Sub IL_Drop(sender As Object, e As DragEventArgs) Handles IL.Drop
        If KI Is Nothing OrElse Not e.Data.GetDataPresent("ImageItem2") Then Exit Sub
        Me.Cursor = Cursors.Wait
        For Each item As NImageList2.ImageListItem In FIL.SelectedItems.ToList
            PictureSave(item.FileName, item.ImageInfo.SourceFile)
        Next
        FIL.SelectedAll(False)
        IL.Sort()
        Me.Cursor = Nothing
    End Sub

    Private Sub IL_ImageClick(sender As Object, e As EventArgs) Handles IL.ImageClick, FIL.ImageClick
        If DropArea.Visibility = Visibility.Visible Then AutoLayoutSet(sender, CType(e, RoutedEventArgs))
    End Sub

    Private Sub SliThumSize_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles SliThumSize.ValueChanged
        If IL Is Nothing OrElse tThumSize Is Nothing Then Exit Sub
        ' 0..100 stands for 100..500 pixels, 50 for 200 (as a pinch on the list sets it).
        Dim v As Double = SliThumSize.Value
        IL.ItemHeight = If(v <= 50, 100 + v * 2, 200 + (v - 50) * 6)
        tThumSize.Text = CInt(v).ToString
        ' Above 200 the large thumbnails (Thumbnail500) take the place of the small ones.
        If IL.ItemHeight > 200 Then IL.ChangeThumbnail()
        IL.SetThumbnail()
    End Sub
#End Region

#Region "Picture tools"
    Private Function CheckSelected() As Boolean
        If IL.SelectedItems.Count = 0 Then
            MessageBox.Show("画像を選択して下さい")
            Return False
        End If
        Return True
    End Function

    Private Sub CmdPExport_Click(sender As Object, e As RoutedEventArgs) Handles CmdPExport.Click
        IL.MnuExport_Click(sender, e)
    End Sub

    Private Sub CmdPDelete_Click(sender As Object, e As RoutedEventArgs) Handles CmdPDelete.Click
        IL.MnuDelete_Click(sender, e)
    End Sub

    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click
        IL.MnuPrint_Click(sender, e)
    End Sub

    Private Sub CmdPFusen_Click(sender As Object, e As RoutedEventArgs) Handles CmdPFusen.Click
        If CheckSelected() Then IL.MnuProperty_Click(sender, e)
    End Sub

    ''' <summary>Selects every listed picture, or none when all are selected.</summary>
    Private Sub CmdPAll_Click(sender As Object, e As RoutedEventArgs) Handles CmdPAll.Click
        Dim shown = (From i In IL.DisplayedItems Where i.MainBorder.Visibility = Visibility.Visible).ToList
        If shown.Count > 0 AndAlso shown.All(Function(i) i.Selected) Then
            IL.SelectedAll(False)
        Else
            For Each i In shown
                i.Selected = True
            Next
        End If
    End Sub

    Private Sub CmdPFileCopy_Click(sender As Object, e As RoutedEventArgs) Handles CmdPFileCopy.Click
        If CheckSelected() = False Then Exit Sub
        Dim files As New Specialized.StringCollection
        For Each i In IL.SelectedItems
            files.Add(i.FileName)
        Next
        Clipboard.SetFileDropList(files)
    End Sub

    Private Sub CmdPImageCopy_Click(sender As Object, e As RoutedEventArgs) Handles CmdPImageCopy.Click
        If CheckSelected() = False Then Exit Sub
        Dim bi As New Media.Imaging.BitmapImage
        If Functions.ReadBitmapImageFromStream(bi, IL.SelectedItems(0).FileName) Then Clipboard.SetImage(bi)
    End Sub

    ''' <summary>
    ''' Turns, mirrors or inverts the selected pictures in their files; the thumbnails are made
    ''' again from them.
    ''' </summary>
    Private Sub CmdPictureChange_Click(sender As Object, e As RoutedEventArgs) Handles CmdPLRHanten.Click, CmdPUDHanten.Click, CmdPHanten.Click,
        CmdKaitenR90.Click, CmdKaitenL90.Click, CmdKaiten180.Click
        If CheckSelected() = False Then Exit Sub
        Dim CmdName As String = CType(sender, Button).Name
        Me.Cursor = Cursors.Wait
        For Each item In IL.SelectedItems.ToList
            Try
                Dim ri As Leadtools.RasterImage = Codec.Load(item.FileName)
                Dim flip As New Leadtools.ImageProcessing.FlipCommand
                Dim turn As New Leadtools.ImageProcessing.RotateCommand
                Select Case CmdName
                    Case "CmdPLRHanten"
                        flip.Horizontal = True
                        flip.Run(ri)
                    Case "CmdPUDHanten"
                        flip.Horizontal = False
                        flip.Run(ri)
                    Case "CmdKaitenR90"
                        turn.Angle = 9000
                        turn.Run(ri)
                    Case "CmdKaitenL90"
                        turn.Angle = -9000
                        turn.Run(ri)
                    Case "CmdKaiten180"
                        turn.Angle = 18000
                        turn.Run(ri)
                    Case "CmdPHanten"
                        ri = Invert(ri)
                End Select
                Codec.Save(ri, item.FileName, Leadtools.RasterImageFormat.Jpeg, 24)
                ri.Dispose()
                MakeThumbnail.GetThumImage(item.FileName, MakeThumbnail.GetThumFileName(item.FileName))
                MakeThumbnail.GetThumImage500(item.FileName, MakeThumbnail.GetThumFileName500(item.FileName))
                item.SmallThumbnailImage = Nothing
                item.BigThumbnailImage = Nothing
                item.Image.Source = Nothing
                IL.SetThumnailImage(item)
                gr.SetLog("DE", gr.GetPatientNo(KI.KaruteNo), KI.KanjyaMei, "(" & CType(sender, Button).Content & ")" & item.FileName)
            Catch ex As Exception
                MessageBox.Show(item.FileName & vbCrLf & ex.Message)
            End Try
        Next
        Me.Cursor = Nothing
    End Sub

    ''' <summary>The negative of a picture.</summary>
    Private Shared Function Invert(ByVal ri As Leadtools.RasterImage) As Leadtools.RasterImage
        Using src As System.Drawing.Image = Leadtools.Drawing.RasterImageConverter.ConvertToImage(ri, Leadtools.Drawing.ConvertToImageOptions.None),
              can As New Leadtools.Drawing.RasterImageGdiPlusGraphicsContainer(ri)
            Dim cm As New System.Drawing.Imaging.ColorMatrix(New Single()() {
                New Single() {-1, 0, 0, 0, 0}, New Single() {0, -1, 0, 0, 0}, New Single() {0, 0, -1, 0, 0},
                New Single() {0, 0, 0, 1, 0}, New Single() {1, 1, 1, 0, 1}})
            Using ia As New System.Drawing.Imaging.ImageAttributes
                ia.SetColorMatrix(cm)
                can.Graphics.DrawImage(src, New System.Drawing.Rectangle(0, 0, ri.Width, ri.Height), 0, 0, ri.Width, ri.Height, System.Drawing.GraphicsUnit.Pixel, ia)
            End Using
        End Using
        Return ri
    End Function
#End Region

End Class
