' Builds a window for choosing a letter or pamphlet template, filling in its text fields, and
' previewing, printing and saving the resulting PDF. The constructor reads the command-line
' switches and the master lists while NotAction holds back previews. It then checks CmdL, which
' runs Button_Checked and MakeList to fill IL with one toggle button per template. Clicking a
' button sets NowPP, and Preview copies the form into Pam, writes a PDF and loads it into PdfV.
' Each save adds a path to sXInfo, and on closing these paths may be handed to DE.exe before the
' preview folder is emptied.
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports O2S.Components


Public Class MainWindow
    Private gr As New GlobalRegistry(False, True, False, False)
    ''' <summary>
    ''' Field initializers run in declaration order, so gr must stay above this line and above UI
    ''' and Pam, which are also built from it.
    ''' </summary>
    Private BS As BaseSettingInfo = gr.BS
    ''' <summary>
    ''' Set only by the -c switch. When it stays Nothing it compares equal to "", so the constructor
    ''' hides spKanjya and KI is never loaded.
    ''' </summary>
    Private KNo As String
    ''' <summary>
    ''' The template chosen in IL. Preview, CmdRefesh_Click and CmdPrint_Click all do nothing while
    ''' it is Nothing.
    ''' </summary>
    Private NowPP As PamphletPrint
    Private WinOpe As WindowOperation
    ''' <summary>
    ''' Stays Nothing when Master\PamphletBiko.xml is absent. It is passed as is to WinBikoSelect by
    ''' both text buttons.
    ''' </summary>
    Private PamM As List(Of BikoMasterItem)
    Private LetM As List(Of BikoMasterItem)
    Private TitleM As List(Of BikoMasterItem)
    ''' <summary>
    ''' Holds the path returned by the latest successful MakePDF.
    ''' </summary>
    Private FileName As String
    ''' <summary>
    ''' Set by the -p switch. Only when it is True does MainWindow_Closing consider starting DE.exe.
    ''' </summary>
    Private PlusMode As Boolean = False
    Private KI As KanjyaItem
    Private UI As New UIHelper(gr, BS)
    Private Pam As New PamphletFile(gr, BS)
    ''' <summary>
    ''' Data context of each thumbnail button. Meisyo raises PropertyChanged, so a rename shows on
    ''' the existing button without rebuilding the list. Img does not raise it, which works because
    ''' MakeList sets Img before assigning DataContext.
    ''' </summary>
    Private Class ILItem
        Implements INotifyPropertyChanged
        Property Img As System.Windows.Media.Imaging.BitmapImage

        Private _Meisyo As String
        Property Meisyo As String
            Get
                Return _Meisyo
            End Get
            Set(value As String)
                _Meisyo = value
                OnPropertyChanged("Meisyo")
            End Set
        End Property
        Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    Private IinLogo As O2S.Components.PDF4NET.Graphics.Shapes.PDFImage
    ''' <summary>
    ''' True throughout the constructor, so the SelectionChanged and Checked handlers that fire
    ''' while the combos and check box are set up skip Preview.
    ''' </summary>
    Private NotAction As Boolean = False
    ''' <summary>
    ''' Receives one entry for each successful save, the value returned by Pam.Save. It is read on
    ''' close.
    ''' </summary>
    Public sXInfo As New List(Of String)
    ''' <summary>
    ''' Set after a save. When PlusMode is on, it makes the close start DE.exe with the saved paths.
    ''' </summary>
    Public TpNewFlg As Boolean = False
    ''' <summary>
    ''' Checked before TpNewFlg on close. When True, DE.exe gets /r /k and the KaruteNo instead of
    ''' the saved list.
    ''' </summary>
    Private TpAllNewFlg As Boolean = False

    Public Sub New()
        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        WinOpe = New WindowOperation(Me, "Pamphlet")
        NotAction = True
        ' The license check runs before anything else is loaded, and a failure ends the process
        ' outright.
        If gr.CheckLicense(Nothing) = False Then
            MessageBox.Show("ライセンス登録を行ってください")
            Environment.Exit(0)
        End If
        tDate.Text = Today.ToString("yyyy/MM/dd")

        ' Index 0 is the executable path, so scanning starts at 1. Switches are matched after
        ' lowercasing, so -C and /c are the same. A value is taken from the following argument.
        ' For example, "/C 123 -p" gives KNo "123" and PlusMode True. A -d value that fails IsDate
        ' leaves today's date in place.
        Dim CmdArgs() As String = System.Environment.GetCommandLineArgs()
        If CmdArgs.Length > 1 Then
            For i As Integer = 1 To CmdArgs.Length - 1
                Dim s As String = StrConv(CmdArgs(i), VbStrConv.Lowercase)
                Select Case s
                    Case "-c", "/c"
                        If CmdArgs.Length > i + 1 Then KNo = CmdArgs(i + 1)
                    Case "-d", "/d"
                        If CmdArgs.Length > i + 1 AndAlso IsDate(CmdArgs(i + 1)) Then
                            tDate.Text = CDate(CmdArgs(i + 1)).ToString("yyyy/MM/dd")
                        End If
                    Case "-p", "/p"
                        PlusMode = True
                End Select
            Next
        End If
        If KNo <> "" Then
            KI = gr.GetKanjya(KNo, False)
            ' An item whose KanjyaMei is empty is taken to mean the number is not registered, and
            ' the process exits.
            If KI.KanjyaMei = "" Then
                MessageBox.Show("この患者は登録されていません")
                System.Environment.Exit(0)
            End If
            tKanjya.Text = KI.KaruteNo & " " & KI.KanjyaMei & " " & KI.SexName & " "
            ' A Date left at Nothing is the default date, so age and birth date are appended only
            ' when a real date is set.
            If KI.Tanjyobi <> Nothing Then
                With tKanjya
                    .Text &= KI.Nenrei & "才(" & KI.Tanjyobi.ToString("yyyy/MM/dd") & ")"
                End With
            End If
            ' Builds the label from whichever of the two names are filled in. When both are empty,
            ' tTanto is cleared.
            If KI.TantoIshi <> "" And KI.TantoEiseishi <> "" Then
                tTanto.Text = "担当Dr:" & KI.TantoIshi & " / 担当DH:" & KI.TantoEiseishi
            ElseIf KI.TantoIshi <> "" Then
                tTanto.Text = "担当Dr:" & KI.TantoIshi
            ElseIf KI.TantoEiseishi <> "" Then
                tTanto.Text = "担当DH:" & KI.TantoEiseishi
            Else
                tTanto.Text = ""
            End If
        Else
            spKanjya.Visibility = Visibility.Hidden
        End If

        Dim L As List(Of BikoMasterItem)
        ' If the loader returns Nothing, CmbKeisyo stays empty and nothing is selected. Otherwise
        ' the first entry is chosen, and the SelectionChanged it raises is blocked by NotAction.
        L = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\Keisyo.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        If L IsNot Nothing Then
            For Each B As BikoMasterItem In L
                CmbKeisyo.Items.Add(B.Meisyo)
            Next
        End If
        If CmbKeisyo.Items.Count > 0 Then
            CmbKeisyo.SelectedIndex = 0
        End If


        ' Fills CmbTitle the same way from PLTitle.xml.
        L = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\PLTitle.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        If L IsNot Nothing Then
            For Each B As BikoMasterItem In L
                CmbTitle.Items.Add(B.Meisyo)
            Next
        End If
        If CmbTitle.Items.Count > 0 Then
            CmbTitle.SelectedIndex = 0
        End If


        ' The text lists are loaded only when their files exist, so a missing file yields Nothing
        ' rather than a load attempt.
        If NFil.FileExt(gr.GetBaseFolder(), "Master\PamphletBiko.xml") = True Then
            PamM = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\PamphletBiko.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        Else
            PamM = Nothing
        End If

        If NFil.FileExt(gr.GetBaseFolder(), "Master\LetterBiko.xml") = True Then
            LetM = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\LetterBiko.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        Else
            LetM = Nothing
        End If

        ' The logo is built only when IIN.png exists. Otherwise IinLogo stays Nothing and is given
        ' to Pam that way.
        If NFil.FileExt(gr.GetBaseFolder(), "Master\IIN.png") = True Then
            IinLogo = New O2S.Components.PDF4NET.Graphics.Shapes.PDFImage(NFil.GetFullPath(gr.GetBaseFolder, "Master\IIN.png"))
        End If
        ' Button_Checked is not gated by NotAction, so this line builds the letter list during
        ' construction.
        CmdL.IsChecked = True
        NotAction = False

    End Sub
    ''' <summary>
    ''' Makes the thumbnails act as one radio group. Clicking the already checked button unchecks
    ''' it, so it is re-checked and nothing else changes. Any other click unchecks all other
    ''' buttons, selects its PamphletPrint and rebuilds the preview.
    ''' </summary>
    Private Sub MainButton_Click(sender As Object, e As RoutedEventArgs)
        Dim B As Primitives.ToggleButton = CType(sender, Primitives.ToggleButton)
        Dim P As System.Windows.Controls.Primitives.ToggleButton
        Dim PP As PamphletPrint
        PP = CType(B.Tag, PamphletPrint)
        If B.IsChecked = False Then
            B.IsChecked = True
            Exit Sub
        End If
        ' The loop variable is typed ToggleButton, which relies on IL holding only the buttons
        ' added by MakeList.
        For Each P In IL.Children
            If (P Is B) = False Then
                P.IsChecked = False
            End If
        Next
        NowPP = PP
        Preview()
    End Sub
    ''' <summary>
    ''' Pushes every form value into Pam before MakePDF, so the preview always reflects the current
    ''' fields. Any exception only shows a message, leaving the previous PDF in PdfV.
    ''' </summary>
    Private Sub Preview()
        Try
            If NowPP Is Nothing Then Exit Sub
            Pam.KI = KI
            Pam.IinLogo = IinLogo
            Pam.NoKanjya = ChkNoKanjya.IsChecked
            Pam.Keisyo = CmbKeisyo.Text
            Pam.DateText = tDate.Text
            ' The title comes from the selected list entry, whereas the honorific comes from the
            ' combo's Text.
            Pam.Title = CStr(CmbTitle.SelectedItem)
            Pam.T1Title = tT1Title.Text
            Pam.T1Text = tT1Text.Text
            Pam.T2Title = tT2Title.Text
            Pam.T2Text = tT2Text.Text
            ' Previews are written to this folder under My Documents, which MainWindow_Closing
            ' empties.
            FileName = Pam.MakePDF(NowPP, System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments),
"Tatsujin6\Pamphlet"))
            PdfV.LoadFile(FileName)
        Catch ex As Exception
            MessageBox.Show("エラーが発生し、印刷プレビューを作成できませんでした")
        End Try

    End Sub
    ''' <summary>
    ''' Picks the folder from the mode toggles: CmdP1 gives Pamphlet1, CmdP2 gives Pamphlet2, and
    ''' anything else gives Letter. It then rebuilds IL from scratch. Every template becomes a
    ''' 120x160 toggle button with a thumbnail, an ILItem data context, its PamphletPrint in Tag and
    ''' a five-item context menu.
    ''' </summary>
    Private Sub MakeList()
        IL.Children.Clear()
        Dim SD As String
        If CmdP1.IsChecked = True Then
            SD = NFil.GetFullPath(gr.GetBaseFolder, "Master\Pamphlet1")
        ElseIf CmdP2.IsChecked = True Then
            SD = NFil.GetFullPath(gr.GetBaseFolder, "Master\Pamphlet2")
        Else
            SD = NFil.GetFullPath(gr.GetBaseFolder, "Master\Letter")

        End If
        Dim S1 = PamphletFile.Templates(SD)
        Dim PP As PamphletPrint
        Dim FN As String
        For Each PP In S1
            ' The thumbnail is the .jpg beside the template file with the same base name, so a
            ' FileName of ...\Letter\Note.x gives ...\Letter\Note.jpg.
            FN = NFil.GetFullPath(System.IO.Path.GetDirectoryName(PP.FileName), System.IO.Path.GetFileNameWithoutExtension(PP.FileName) & ".jpg")
            ' ココでサムネール生成
            Dim TN As New System.Windows.Media.Imaging.BitmapImage

            Functions.ReadBitmapImageFromStream(TN, FN)
            Dim IL1 As New ILItem
            IL1.Meisyo = PP.Meisyo
            IL1.Img = TN

            Dim B As New Primitives.ToggleButton
            B.Template = Me.FindResource("ButtonTemplateList")
            B.DataContext = IL1
            ' Tag carries the template. MainButton_Click and every context-menu handler read it
            ' back from here.
            B.Tag = PP
            AddHandler B.Click, AddressOf MainButton_Click

            'メニュー
            Dim CM As New System.Windows.Controls.ContextMenu
            Dim MD1 As New MenuItem
            MD1.Header = "削除"
            CM.Items.Add(MD1)
            AddHandler MD1.Click, AddressOf MnuDelete_Click
            Dim MN1 As New MenuItem
            MN1.Header = "名前の変更"
            CM.Items.Add(MN1)
            AddHandler MN1.Click, AddressOf MnuRename_Click

            Dim MC As New MenuItem
            MC.Header = "コピー"
            CM.Items.Add(MC)
            AddHandler MC.Click, AddressOf MnuCopy_Click
            Dim M As New MenuItem
            M.Header = "印刷テンプレート確認"
            CM.Items.Add(M)
            AddHandler M.Click, AddressOf MnuCheck_Click

            Dim Mtemp As New MenuItem
            Mtemp.Header = "印刷テンプレート編集"
            CM.Items.Add(Mtemp)
            AddHandler Mtemp.Click, AddressOf MnuTemplate_Click


            B.Margin = New Thickness(10, 10, 0, 0)
            B.ContextMenu = CM
            B.Width = 120
            B.Height = 160
            IL.Children.Add(B)
        Next
    End Sub
    ''' <summary>
    ''' The menu's PlacementTarget is the button it was opened on, which leads to the template.
    ''' Opens the .docx that shares PDFPath's folder and base name through its shell association.
    ''' </summary>
    Private Sub MnuTemplate_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim MT As MenuItem = CType(sender, MenuItem)
            Dim CM As ContextMenu = CType(MT.Parent, ContextMenu)
            Dim B As Primitives.ToggleButton = CType(CM.PlacementTarget, Primitives.ToggleButton)
            Dim PP As PamphletPrint = CType(B.Tag, PamphletPrint)
            Dim fnn As String = NFil.GetFullPath(System.IO.Path.GetDirectoryName(PP.PDFPath), System.IO.Path.GetFileNameWithoutExtension(PP.PDFPath) & ".docx")
            System.Diagnostics.Process.Start(fnn)
        Catch ex As Exception
            MessageBox.Show("WORD(.docx)ファイルの起動に失敗しました")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the template's PDFPath directly with its associated program. Any failure shows a
    ''' message.
    ''' </summary>
    Private Sub MnuCheck_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim MT As MenuItem = CType(sender, MenuItem)
            Dim CM As ContextMenu = CType(MT.Parent, ContextMenu)
            Dim B As Primitives.ToggleButton = CType(CM.PlacementTarget, Primitives.ToggleButton)
            Dim PP As PamphletPrint = CType(B.Tag, PamphletPrint)
            Dim fnn As String = PP.PDFPath
            System.Diagnostics.Process.Start(fnn)
        Catch ex As Exception
            MessageBox.Show("PDFファイルの起動に失敗しました")
        End Try
    End Sub
    Private Sub MnuCopy_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim MT As MenuItem = CType(sender, MenuItem)
            Dim CM As ContextMenu = CType(MT.Parent, ContextMenu)
            Dim B As Primitives.ToggleButton = CType(CM.PlacementTarget, Primitives.ToggleButton)
            Dim PP As PamphletPrint = CType(B.Tag, PamphletPrint)
            ' The list is rebuilt afterwards so the new copy appears as its own button.
            PamphletFile.CopyTemplate(PP)
            MakeList()
        Catch ex As Exception
            MessageBox.Show("コピーの作成に失敗しました")
        End Try
    End Sub
    Private Sub MnuDelete_Click(sender As Object, e As RoutedEventArgs)
        Try

            Dim MT As MenuItem = CType(sender, MenuItem)
            Dim CM As ContextMenu = CType(MT.Parent, ContextMenu)
            Dim B As Primitives.ToggleButton = CType(CM.PlacementTarget, Primitives.ToggleButton)
            Dim PP As PamphletPrint = CType(B.Tag, PamphletPrint)
            ' Deletes only on Yes, then rebuilds the list so the button disappears.
            If MessageBox.Show("削除してもよろしいですか", "", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                PamphletFile.DeleteTemplate(PP)
                MakeList()
            End If
        Catch ex As Exception
            MessageBox.Show("削除に失敗しました")
        End Try
    End Sub

    Private Sub MnuRename_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim MT As MenuItem = CType(sender, MenuItem)
            Dim CM As ContextMenu = CType(MT.Parent, ContextMenu)
            Dim B As Primitives.ToggleButton = CType(CM.PlacementTarget, Primitives.ToggleButton)
            Dim PP As PamphletPrint = CType(B.Tag, PamphletPrint)
            Dim IL1 As ILItem
            IL1 = CType(B.DataContext, ILItem)
            Dim NNM As String
            ' An empty result, which is also what cancelling the input box returns, leaves both
            ' the label and the template unchanged.
            NNM = InputBox("変更する名称を入力してください", "名前の変更", PP.Meisyo)
            If NNM = "" Then Exit Sub
            ' The label is updated through ILItem's PropertyChanged, so no MakeList is needed
            ' after the rename.
            IL1.Meisyo = NNM
            PamphletFile.RenameTemplate(PP, NNM)
        Catch ex As Exception
            MessageBox.Show("名前の変更に失敗しました")
        End Try
    End Sub
    ''' <summary>
    ''' The picker list depends on the mode: LetM in letter mode and PamM otherwise. On OK both the
    ''' text and the title it returns overwrite the first block, and the preview is rebuilt.
    ''' </summary>
    Private Sub CmdT1_Click(sender As Object, e As RoutedEventArgs) Handles CmdT1.Click
        Dim W As New WinBikoSelect
        If CmdL.IsChecked = True Then
            W.BM = LetM
        Else
            W.BM = PamM
        End If
        W.Title = "テキスト選択"
        W.BikoString = tT1Text.Text
        W.Owner = Me
        If W.ShowDialog = True Then
            tT1Text.Text = W.BikoString
            tT1Title.Text = W.TitleString
            Preview()
        End If
    End Sub

    ''' <summary>
    ''' The second block always uses PamM. It is only visible in the CmdP2 mode.
    ''' </summary>
    Private Sub CmdT2_Click(sender As Object, e As RoutedEventArgs) Handles CmdT2.Click
        Dim W As New WinBikoSelect
        W.BM = PamM
        W.BikoString = tT2Text.Text
        W.Title = "テキスト選択"
        W.Owner = Me
        If W.ShowDialog = True Then
            tT2Text.Text = W.BikoString
            tT2Title.Text = W.TitleString
            Preview()
        End If
    End Sub
    Private Sub CmdRefesh_Click(sender As Object, e As RoutedEventArgs) Handles CmdRefesh.Click
        If NowPP Is Nothing = True Then Exit Sub
        Preview()

    End Sub
    ''' <summary>
    ''' Makes CmdL, CmdP1 and CmdP2 act as one radio group. Each branch unchecks the other two,
    ''' which raises Unchecked rather than this handler. The second text block is shown only for
    ''' CmdP2, and tT1Title is read-only only for CmdL.
    ''' </summary>
    Private Sub Button_Checked(sender As Object, e As RoutedEventArgs) Handles CmdL.Checked, CmdP1.Checked, CmdP2.Checked
        Dim B As Primitives.ToggleButton = CType(sender, Primitives.ToggleButton)
        If B.IsChecked = False Then
            B.IsChecked = True
        Else
            If B.Name = "CmdL" Then
                CmdP1.IsChecked = False
                CmdP2.IsChecked = False
                t21.Visibility = Visibility.Hidden
                t22.Visibility = Visibility.Hidden
                tT2Text.Visibility = Visibility.Hidden
                tT1Title.IsReadOnly = True
            ElseIf B.Name = "CmdP1" Then
                CmdL.IsChecked = False
                CmdP2.IsChecked = False
                t21.Visibility = Visibility.Hidden
                t22.Visibility = Visibility.Hidden
                tT2Text.Visibility = Visibility.Hidden
                tT1Title.IsReadOnly = False
            Else
                CmdP1.IsChecked = False
                CmdL.IsChecked = False
                t21.Visibility = Visibility.Visible
                t22.Visibility = Visibility.Visible
                tT2Text.Visibility = Visibility.Visible
                tT1Title.IsReadOnly = False
            End If
            ' Every mode switch clears the title and both text blocks, so text from one mode never
            ' carries into another. The list is then rebuilt for the new folder.
            CmbTitle.Text = ""
            tT1Title.Text = ""
            tT1Text.Text = ""
            tT2Title.Text = ""
            tT2Text.Text = ""
            MakeList()
        End If
    End Sub
    Private Sub CmdCal_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal.Click
        UI.Owner = Me
        ' Seeds the calendar from tDate when it parses, and from today otherwise. tDate changes
        ' only when the calendar returns True, and no preview is triggered.
        If IsDate(tDate.Text) = True Then
            UI.SelectedDate = CDate(tDate.Text)
        Else
            UI.SelectedDate = Today
        End If
        If UI.ShowCalendar() = True Then
            tDate.Text = UI.SelectedDate.ToString("yyyy/MM/dd")
        End If
    End Sub
    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click
        If NowPP Is Nothing = True Then Exit Sub
        Dim PS As New PrinterSetting
        ' Switches to the printer chosen by SetTPPrinter for this dialog. The Finally restores the
        ' default even if printing throws.
        PS.SetTPPrinter()
        Try
            PdfV.PrintWithDialog()
        Finally
            PS.SetDefPrinter()
        End Try
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The viewer lets go of the preview first; then every file in the preview folder is
        ' deleted. Delete errors are ignored, so a file that is still in use stays until a later
        ' close.
        Try
            PdfV.Close()
        Catch ex As Exception
        End Try
        Dim saveDirectory As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Tatsujin6\Pamphlet")
        Dim DI As New DirectoryInfo(saveDirectory)
        If DI.Exists Then
            For Each f In DI.GetFiles
                Try
                    f.Delete()
                Catch ex As Exception

                End Try
            Next
        End If

        ' The GoTo skips the DE.exe launch unless PlusMode is set and Functions.CheckTPProcess
        ' returns True. The window position is saved on every path.
        If PlusMode = False Then GoTo SKP1
        If Functions.CheckTPProcess() = False Then GoTo SKP1
        ' DE.exe is expected in the same folder as the running executable. If neither flag is set,
        ' nothing is started.
        Dim D1 As String = System.IO.Path.GetDirectoryName(Process.GetCurrentProcess.MainModule.FileName)
        If TpAllNewFlg = True Then
            Process.Start(Path.Combine(D1, "DE.exe"), "/r /k " & KI.KaruteNo)
        ElseIf TpNewFlg = True Then
            ' Each saved record's .xml path is passed to DE.exe as its own /x argument.
            Process.Start(Path.Combine(D1, "DE.exe"), PamphletFile.DEArguments(KI.KaruteNo, sXInfo))
        End If
SKP1:
        WinOpe.SaveWindowPosition()

    End Sub

    Private Sub CmdDateClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdDateClear.Click
        ' Once the date is cleared, the next Preview passes an empty DateText.
        tDate.Text = ""
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    Private Sub CmdSave_Click(sender As Object, e As RoutedEventArgs) Handles CmdSave.Click
        ' The window is disabled while saving and re-enabled on every exit path. Saving needs a
        ' loaded preview and a loaded KI.
        Me.IsEnabled = False
        If PdfV.FileName = "" Then GoTo SKP1
        If KI Is Nothing Then GoTo SKP1
        Dim x1 As String = Pam.Save(PdfV.FileName)
        ' An empty return from Pam.Save means its folder could not be created. In that case
        ' nothing is recorded and TpNewFlg is left as it was.
        If x1 = "" Then
            MessageBox.Show("フォルダを作成できませんでした")
            Me.IsEnabled = True
            Exit Sub
        End If
        sXInfo.Add(x1)
        TpNewFlg = True
        ' Shows the save notice using the BG and BD resources, with 500 as the last argument.
        UI.ShowSave(Me.FindResource("BG"), Me.FindResource("BD"), Me, 500)
SKP1:
        Me.IsEnabled = True
    End Sub
    ''' <summary>
    ''' Pairs a PDF path with the image path that ThumbnailWorker writes to.
    ''' </summary>
    Private Class ThreadParm
        Property pdffile As String
        Property imgfile As String
        Public Sub New()
        End Sub
        Public Sub New(Pdf As String, Target As String)
            Me.pdffile = Pdf
            Me.imgfile = Target
        End Sub
    End Class
    ''' <summary>
    ''' Asks the Windows shell, through the Windows API Code Pack, for the PDF's extra-large
    ''' thumbnail and saves it as a JPEG at imgfile. Any error is swallowed, so no image is written
    ''' in that case.
    ''' </summary>
    Private Sub ThumbnailWorker(parm As ThreadParm)
        Try
            Dim f As Microsoft.WindowsAPICodePack.Shell.ShellFile = Microsoft.WindowsAPICodePack.Shell.ShellFile.FromFilePath(parm.pdffile)
            Dim bmp As Bitmap = f.Thumbnail.ExtraLargeBitmap
            bmp.Save(parm.imgfile, System.Drawing.Imaging.ImageFormat.Jpeg)
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Both checking and unchecking rebuild the preview, except while the constructor holds
    ''' NotAction.
    ''' </summary>
    Private Sub ChkNoKanjya_Checked(sender As Object, e As RoutedEventArgs) Handles ChkNoKanjya.Checked, ChkNoKanjya.Unchecked
        If NotAction = True Then Exit Sub
        Preview()
    End Sub

    Private Sub CmbKeisyo_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CmbKeisyo.SelectionChanged
        If NotAction = True Then Exit Sub
        Preview()
    End Sub

    Private Sub CmbTitle_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CmbTitle.SelectionChanged
        If NotAction = True Then Exit Sub
        Preview()
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Restores the position stored under the "Pamphlet" name given to WindowOperation.
        ' MainWindow_Closing saves it.
        WinOpe.LoadWindowPosition()
    End Sub
End Class
