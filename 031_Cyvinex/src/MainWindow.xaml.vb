Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports O2S.Components


Public Class MainWindow
    Private gr As New GlobalRegistry(False, True, False, False)
    Private BS As BaseSettingInfo = gr.BS
    Private KNo As String
    Private NowPP As PamphletPrint
    Private WinOpe As WindowOperation
    Private PamM As List(Of BikoMasterItem)
    Private LetM As List(Of BikoMasterItem)
    Private TitleM As List(Of BikoMasterItem)
    Private FileName As String
    Private PlusMode As Boolean = False
    Private KI As KanjyaItem
    Private UI As New UIHelper(gr, BS)
    ''' <summary>
    ''' Bound data for one template button. Meisyo raises PropertyChanged so a rename updates the
    ''' label. Img must be set before the item becomes the DataContext, since it raises no
    ''' notification.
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
    Private NotAction As Boolean = False
    Public sXInfo As New List(Of String)
    Public TpNewFlg As Boolean = False
    Private TpAllNewFlg As Boolean = False

    Public Sub New()
        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        WinOpe = New WindowOperation(Me, "Pamphlet")
        ' NotAction keeps the checkbox and combo handlers from previewing while the window is
        ' being built. It is cleared only after CmdL is checked, which fills the template list.
        NotAction = True
        If gr.CheckLicense(Nothing) = False Then
            MessageBox.Show("ライセンス登録を行ってください")
            Environment.Exit(0)
        End If
        tDate.Text = Today.ToString("yyyy/MM/dd")

        Dim CmdArgs() As String = System.Environment.GetCommandLineArgs()
        ' Switches are matched case-insensitively with '-' or '/': -c patient number, -d date, -p
        ' plus mode. The value after -c or -d is also visited by the loop, but it matches no
        ' switch.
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
            ' An unknown patient number ends the program rather than opening an empty window.
            If KI.KanjyaMei = "" Then
                MessageBox.Show("この患者は登録されていません")
                System.Environment.Exit(0)
            End If
            tKanjya.Text = KI.KaruteNo & " " & KI.KanjyaMei & " " & KI.SexName & " "
            ' Age and birth date are shown only when the birth date is not the default Date value.
            If KI.Tanjyobi <> Nothing Then
                With tKanjya
                    .Text &= KI.Nenrei & "才(" & KI.Tanjyobi.ToString("yyyy/MM/dd") & ")"
                End With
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
        Else
            spKanjya.Visibility = Visibility.Hidden
        End If

        Dim L As List(Of BikoMasterItem)
        L = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\Keisyo.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        If L IsNot Nothing Then
            For Each B As BikoMasterItem In L
                CmbKeisyo.Items.Add(B.Meisyo)
            Next
        End If
        If CmbKeisyo.Items.Count > 0 Then
            CmbKeisyo.SelectedIndex = 0
        End If


        L = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\PLTitle.xml"), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        If L IsNot Nothing Then
            For Each B As BikoMasterItem In L
                CmbTitle.Items.Add(B.Meisyo)
            Next
        End If
        If CmbKeisyo.Items.Count > 0 Then
            CmbKeisyo.SelectedIndex = 0
        End If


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

        If NFil.FileExt(gr.GetBaseFolder(), "Master\IIN.png") = True Then
            IinLogo = New O2S.Components.PDF4NET.Graphics.Shapes.PDFImage(NFil.GetFullPath(gr.GetBaseFolder, "Master\IIN.png"))
        End If
        CmdL.IsChecked = True
        NotAction = False

    End Sub
    ''' <summary>
    ''' The template buttons act as a radio group. Clicking the checked one would uncheck it, so it
    ''' is re-checked and no new preview is made.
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
        ' Every child of IL is a ToggleButton made by MakeList, so the loop variable cast holds.
        For Each P In IL.Children
            If (P Is B) = False Then
                P.IsChecked = False
            End If
        Next
        NowPP = PP
        Preview()
    End Sub
    ''' <summary>
    ''' Builds the filled-in PDF for NowPP, saves it under Documents\Tatsujin6\Pamphlet and loads it
    ''' into the viewer. Printing and saving both work from this preview file, so they reflect the
    ''' last preview, not later edits until a refresh.
    ''' </summary>
    Private Sub Preview()
        Dim PP As PamphletPrint
        Dim Doc As PDF4NET.PDFDocument
        Dim PDF As O2S.Components.PDF4NET.PDFFile.PDFFile
        Dim pagr As Single
        Try
            PP = NowPP
            If PP Is Nothing Then Exit Sub
            Doc = New PDF4NET.PDFDocument
            Doc.SerialNumber = "YOUR-PDF4NET-SERIAL-NUMBER"

            PDF = PDF4NET.PDFFile.PDFFile.FromFile(PP.PDFPath)
            ' Only the first page of the template PDF is used; later pages are ignored.
            Doc.Pages.Add(PDF.ExtractPage(0))

            Dim P As O2S.Components.PDF4NET.PDFPage = Doc.Pages(0)
            pagr = 28.348572F
            Dim c As O2S.Components.PDF4NET.Graphics.PDFCanvas = P.Canvas

            Dim opt As New O2S.Components.PDF4NET.Graphics.Shapes.PDFTextFormatOptions()
            opt.BreakLongWords = True

            Dim II As IINInfo = gr.GetIinInfo
            If PP.Others IsNot Nothing Then
                Dim PosS As BikoPositionItem
                For Each PosS In PP.Others
                    Dim s As String = PosS.StringFormat
                    ' A field containing #PIC# draws the clinic logo instead of text, scaled into
                    ' the field box. Nothing is drawn when Master\IIN.png was absent at startup.
                    If InStr(PosS.StringFormat, "#PIC#") > 0 Then
                        'ロゴ
                        If IinLogo IsNot Nothing Then
                            c.DrawImage(IinLogo, PosS.Print.X, PosS.Print.Y, PosS.Print.W, PosS.Print.H, 0, O2S.Components.PDF4NET.Graphics.Shapes.PDFKeepAspectRatio.OutsideClip)
                        End If
                    Else
                        ' Errors are caught per field, so one bad font, colour or position skips
                        ' only that field and the rest of the page is still drawn.
                        Try
                            If KI IsNot Nothing Then
                                ' The patient number and name are printed only when "no patient
                                ' name" is unchecked and the base setting PamphletName is off;
                                ' otherwise the whole field is blanked, not just the placeholder.
                                ' The honorific from CmbKeisyo is appended to the name.
                                If s.IndexOf("#KNO#") > -1 Or s.IndexOf("KMEI") > -1 Then
                                    If ChkNoKanjya.IsChecked = False And
                                        BS.PamphletName = False Then
                                        If KI Is Nothing Then
                                            ReplaceText(s, "#KNO#", "")
                                            ReplaceText(s, "#KMEI#", "")
                                        Else
                                            ReplaceText(s, "#KNO#", KI.KaruteNo)
                                            ReplaceText(s, "#KMEI#", KI.KanjyaMei & CmbKeisyo.Text)
                                        End If
                                    Else
                                        s = ""
                                    End If
                                End If
                            Else
                                ReplaceText(s, "#KNO#", "")
                                ReplaceText(s, "#KMEI#", "")
                            End If
                            ReplaceText(s, "#IMEI#", II.Name)
                            ReplaceText(s, "#IJ1#", II.J1)
                            ReplaceText(s, "#IJ2#", II.J2)
                            ReplaceText(s, "#ITEL#", II.TEL)
                            ReplaceText(s, "#IMAIL#", II.Mail)
                            ReplaceText(s, "#IURL#", II.URL)
                            ReplaceText(s, "#IOTHER1#", II.Other1)
                            ReplaceText(s, "#IOTHER2#", II.Other2)

                            ' When the base setting PamphletSakuseibi is on, any field containing
                            ' #TODAY# or #DATE# is dropped entirely rather than left with the
                            ' placeholder.
                            If s.IndexOf("#TODAY#") > -1 Then
                                If BS.PamphletSakuseibi = False Then
                                    ReplaceText(s, "#TODAY#", Today.ToString("yyyy/MM/dd"))
                                Else
                                    s = ""
                                End If
                            End If
                            If s.IndexOf("#DATE#") > -1 Then
                                If BS.PamphletSakuseibi = False Then
                                    ' An empty date box drops the #DATE# field, so the date clear
                                    ' button removes the date line from the page.
                                    If tDate.Text = "" Then
                                        s = ""
                                    Else
                                        ReplaceText(s, "#DATE#", tDate.Text)
                                    End If
                                Else
                                    s = ""
                                End If
                            End If

                            ReplaceText(s, "#TITLE#", CStr(CmbTitle.SelectedItem))
                            ReplaceText(s, "#TITLE1#", tT1Title.Text)
                            ReplaceText(s, "#TEXT1#", tT1Text.Text)
                            ReplaceText(s, "#TITLE2#", tT2Title.Text)
                            ReplaceText(s, "#TEXT2#", tT2Text.Text)

                            Dim F As Font = New Font(PosS.FontFamily, PosS.FontSize)
                            Dim tf As PDF4NET.Graphics.Fonts.TrueTypeFont = New O2S.Components.PDF4NET.Graphics.Fonts.TrueTypeFont(F, True, True)
                            ' opt is shared by all fields, so SetAlign must run for every field to
                            ' overwrite the alignment left by the previous one.
                            opt = PrintFunctions.SetAlign(PosS.Position, opt)
                            opt.KeepWhiteSpaces = True
                            Dim B As O2S.Components.PDF4NET.Graphics.PDFBrush
                            ' Colour is an HTML-style string read by ColorTranslator.FromHtml; a
                            ' missing colour means black.
                            If String.IsNullOrEmpty(PosS.Color) Then
                                B = New O2S.Components.PDF4NET.Graphics.PDFBrush(New O2S.Components.PDF4NET.Graphics.PDFRgbColor(0, 0, 0))
                            Else
                                Dim c1 = System.Drawing.ColorTranslator.FromHtml(PosS.Color)
                                Dim c2 As New O2S.Components.PDF4NET.Graphics.PDFRgbColor(c1)
                                B = New O2S.Components.PDF4NET.Graphics.PDFBrush(c2)
                            End If
                            ' Fields left empty after substitution are not drawn at all.
                            If s = Nothing Then Continue For

                            If s = "" Then Continue For

                            c.DrawTextBox(s, tf, B, PosS.Print.X, PosS.Print.Y, PosS.Print.W, PosS.Print.H, opt)
                            F.Dispose()
                        Catch ex As Exception

                        End Try
                    End If
                Next

            End If
            FileName = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments),
"Tatsujin6\Pamphlet")
            If System.IO.Directory.Exists(FileName) = False Then
                System.IO.Directory.CreateDirectory(FileName)
            End If
            ' The preview file name is the current time to the second, so each preview normally
            ' gets a new file. CmdSave reuses this name in the patient folder.
            FileName = System.IO.Path.Combine(FileName, Now.ToString("yyyyMMddHHmmss") & ".pdf")
            Doc.Save(FileName)
            PdfV.LoadFile(FileName)
            Doc.Dispose()
        Catch ex As Exception
            MessageBox.Show("エラーが発生し、印刷プレビューを作成できませんでした")
        End Try

    End Sub
    ''' <summary>
    ''' Replaces every occurrence of dis in s. A null or empty s is left as it is.
    ''' </summary>
    Private Sub ReplaceText(ByRef s As String, ByVal dis As String, ByVal tar As String)
        If String.IsNullOrEmpty(s) = True Then Exit Sub
        If s.IndexOf(dis) > -1 Then
            s = Replace(s, dis, tar)
        End If
    End Sub
    ''' <summary>
    ''' Lists the templates in the folder for the checked mode, with Letter as the fallback. A
    ''' template is a set of files sharing one base name: .xml settings, .jpg thumbnail, .pdf page
    ''' and optionally .docx source. An .xml without its .jpg is skipped, and a missing folder
    ''' leaves the list empty.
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
        If NFol.FolderExt(SD) = False Then Exit Sub
        Dim DI As New DirectoryInfo(SD)
        Dim F As FileInfo
        Dim L As New List(Of PamphletPrint)
        Dim PP As PamphletPrint
        For Each F In DI.GetFiles("*.xml")
            Dim jf As String = NFil.GetFullPath(F.Directory.FullName, System.IO.Path.GetFileNameWithoutExtension(F.Name) & ".jpg")
            If NFil.FileExt(jf) = False Then Continue For
            PP = CType(GlobalRegistry.NXmlClass.LoadXmlClass(F.FullName, GetType(PamphletPrint)), PamphletPrint)
            If PP IsNot Nothing Then
                ' The PDF path comes from the .xml file name, not from the XML content, so
                ' renaming files on disk keeps a template working.
                PP.PDFPath = NFil.GetFullPath(F.Directory.FullName, System.IO.Path.GetFileNameWithoutExtension(F.Name) & ".pdf")
                PP.FileName = F.FullName
                L.Add(PP)
            End If
        Next
        ' Buttons appear in ascending SortNo order.
        Dim S1 = From o In L
                 Order By o.SortNo
        Dim FN As String
        For Each PP In S1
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
    Private Sub MnuTemplate_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim MT As MenuItem = CType(sender, MenuItem)
            Dim CM As ContextMenu = CType(MT.Parent, ContextMenu)
            ' Menu handlers find their template through the button the context menu opened on,
            ' whose Tag holds the PamphletPrint.
            Dim B As Primitives.ToggleButton = CType(CM.PlacementTarget, Primitives.ToggleButton)
            Dim PP As PamphletPrint = CType(B.Tag, PamphletPrint)
            ' Opens the Word file with the template's base name through its shell file
            ' association.
            Dim fnn As String = NFil.GetFullPath(System.IO.Path.GetDirectoryName(PP.PDFPath), System.IO.Path.GetFileNameWithoutExtension(PP.PDFPath) & ".docx")
            System.Diagnostics.Process.Start(fnn)
        Catch ex As Exception
            MessageBox.Show("WORD(.docx)ファイルの起動に失敗しました")
        End Try
    End Sub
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
            Dim fno As String = NFil.GetFullPath(System.IO.Path.GetDirectoryName(PP.PDFPath), System.IO.Path.GetFileNameWithoutExtension(PP.PDFPath))
            Dim fnn As String
            Dim NNo As Integer
            ' Takes the first suffix from 1 to 100 whose .xml does not exist; for example, with
            ' a-1.xml present, a.xml is copied as a-2. If all 100 exist, NNo stays 0 and the copy
            ' is named a-0.
            For i As Integer = 1 To 100
                fnn = NFil.GetFullPath(System.IO.Path.GetDirectoryName(PP.PDFPath), System.IO.Path.GetFileNameWithoutExtension(PP.PDFPath) & "-" & i & ".xml")
                If NFil.FileExt(fnn) = False Then
                    NNo = i
                    Exit For
                End If
            Next
            fnn = NFil.GetFullPath(System.IO.Path.GetDirectoryName(PP.PDFPath), System.IO.Path.GetFileNameWithoutExtension(PP.PDFPath) & "-" & NNo)
            ' Copies are made without overwriting. The copied .xml keeps its Meisyo and SortNo, so
            ' the copy appears with the same name next to the original.
            NFil.FileCopy(fno & ".xml", fnn & ".xml", False)
            NFil.FileCopy(fno & ".pdf", fnn & ".pdf", False)
            NFil.FileCopy(fno & ".docx", fnn & ".docx", False)
            NFil.FileCopy(fno & ".jpg", fnn & ".jpg", False)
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
            Dim fno As String = NFil.GetFullPath(System.IO.Path.GetDirectoryName(PP.PDFPath), System.IO.Path.GetFileNameWithoutExtension(PP.PDFPath))
            ' All four files of the template are removed only after the user confirms.
            If MessageBox.Show("削除してもよろしいですか", "", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                NFil.FileDelete(fno & ".xml")
                NFil.FileDelete(fno & ".pdf")
                NFil.FileDelete(fno & ".docx")
                NFil.FileDelete(fno & ".jpg")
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
            NNM = InputBox("変更する名称を入力してください", "名前の変更", PP.Meisyo)
            ' An empty answer, which is also what Cancel returns, leaves the name unchanged.
            If NNM = "" Then Exit Sub
            PP.Meisyo = NNM
            IL1.Meisyo = NNM
            Dim fn As String = NFil.GetFullPath(System.IO.Path.GetDirectoryName(PP.FileName), System.IO.Path.GetFileNameWithoutExtension(PP.FileName))
            ' The new name is written back to the template's .xml, so it persists across MakeList
            ' rebuilds.
            GlobalRegistry.NXmlClass.SaveXmlClass(fn & ".xml", PP, GetType(PamphletPrint), False, Nothing)
        Catch ex As Exception
            MessageBox.Show("名前の変更に失敗しました")
        End Try
    End Sub
    Private Sub CmdT1_Click(sender As Object, e As RoutedEventArgs) Handles CmdT1.Click
        Dim W As New WinBikoSelect
        ' Letter mode offers the letter texts and both pamphlet modes offer the pamphlet texts.
        ' Either list is Nothing when its master file was missing.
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
    ''' The three mode buttons are kept mutually exclusive here. Switching mode clears all text
    ''' fields and rebuilds the template list, but NowPP and the shown preview stay until another
    ''' template is clicked.
    ''' </summary>
    Private Sub Button_Checked(sender As Object, e As RoutedEventArgs) Handles CmdL.Checked, CmdP1.Checked, CmdP2.Checked
        Dim B As Primitives.ToggleButton = CType(sender, Primitives.ToggleButton)
        If B.IsChecked = False Then
            B.IsChecked = True
        Else
            If B.Name = "CmdL" Then
                CmdP1.IsChecked = False
                CmdP2.IsChecked = False
                ' Text 2 and its heading are shown only in pamphlet 2 mode.
                t21.Visibility = Visibility.Hidden
                t22.Visibility = Visibility.Hidden
                tT2Text.Visibility = Visibility.Hidden
                ' In letter mode the heading is read-only and comes only from the text selection
                ' dialog.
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
        ' The print dialog runs with the TP printer made current, and the default printer is
        ' restored afterwards, so this order must be kept.
        PS.SetTPPrinter()
        PdfV.PrintWithDialog()
        PS.SetDefPrinter()
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Every file in the preview folder is deleted on close; delete errors are ignored, so a
        ' file that is still in use stays until a later close.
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
        Try
            PdfV.Close()
        Catch ex As Exception
        End Try

        If PlusMode = False Then GoTo SKP1
        ' DE.exe is started only in plus mode and only when CheckTPProcess returns True.
        If Functions.CheckTPProcess() = False Then GoTo SKP1
        Dim D1 As String = System.IO.Path.GetDirectoryName(Process.GetCurrentProcess.MainModule.FileName)
        If TpAllNewFlg = True Then
            Process.Start(Path.Combine(D1, "DE.exe"), "/r /k " & KI.KaruteNo)
        ElseIf TpNewFlg = True Then
            If sXInfo.Count = 0 Then
                Process.Start(Path.Combine(D1, "DE.exe"), "/r /k " & KI.KaruteNo)

            Else
                ' This local CmdL hides the CmdL toggle button inside this block.
                Dim CmdL As String = "/r /k " & KI.KaruteNo
                Dim fN As String
                ' Each saved record's .xml path is passed to DE.exe as its own /x argument, in
                ' save order.
                For Each fN In sXInfo
                    CmdL &= " /x """ & fN & """"
                Next
                Process.Start(Path.Combine(D1, "DE.exe"), CmdL)
            End If
        End If
SKP1:
        ' The window position is saved on every close, including when DE.exe is skipped.
        WinOpe.SaveWindowPosition()

    End Sub

    Private Sub CmdDateClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdDateClear.Click
        tDate.Text = ""
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the current preview into the patient's PDF folder with a JPG thumbnail and an
    ''' ImageInfomation .xml beside it. The window is disabled during the save and re-enabled on
    ''' every path that leaves through SKP1 or the folder error.
    ''' </summary>
    Private Sub CmdSave_Click(sender As Object, e As RoutedEventArgs) Handles CmdSave.Click
        Me.IsEnabled = False
        If PdfV.FileName = "" Then GoTo SKP1
        ' Saving needs both a loaded preview and a patient given with -c.
        If KI Is Nothing Then GoTo SKP1
        Dim fn As String = System.IO.Path.GetFileName(PdfV.FileName)
        Dim fno As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & fn)
        Dim x1 As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & System.IO.Path.GetFileNameWithoutExtension(fn) & ".xml")
        Dim i1 As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & System.IO.Path.GetFileNameWithoutExtension(fn) & ".jpg")
        If NFil.FileExt(System.IO.Path.GetDirectoryName(fno)) = False Then
            Try
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(fno))
            Catch ex As Exception
                MessageBox.Show("フォルダを作成できませんでした")
                Me.IsEnabled = True
                Exit Sub
            End Try
        End If
        Dim II As New ImageInfomation
        II.ExeID = ExeIDEnum.Letter
        II.ID = fn
        ' The record date is today's date with the time removed, not the date in the date box.
        II.ImageDate = CDate(Today.ToString("yyyy/MM/dd"))
        II.ImageType = ImageTypeEnum.Pamphlet
        II.SourceFile = fn
        II.KNo = KI.KaruteNo
        Try
            ' A failed copy or thumbnail render is ignored, and the .xml record is still written
            ' afterwards.
            System.IO.File.Copy(PdfV.FileName, fno, True)
            Dim pr As New Bytescout.PDFRenderer.RasterRenderer("demo@company.example", "YOUR-BYTESCOUT-REGISTRATION-KEY")
            pr.LoadDocumentFromFile(fno)
            pr.Save(i1, Bytescout.PDFRenderer.RasterImageFormat.JPG, 0, -1, 500)
        Catch ex As Exception
        End Try
        GlobalRegistry.NXmlClass.SaveXmlClass(x1, II, GetType(ImageInfomation), False, gr)
        Try
            ' The files are also copied to the data folder from GetAGDataFolder only when the
            ' registry value AG_MYPAGE is 1 and the clinic is not a light edition. Failures there
            ' never stop the save.
            If gr.regkey.GetValue("AG_MYPAGE", 0) = 1 Then
                Dim II1 As IINInfo = gr.GetIinInfo
                If II1.LightFlg = False Then
                    Dim fnd As String = Functions.GetAGDataFolder(gr, KI.KaruteNo)

                    If fnd <> "" Then
                        ' In that folder the .xml is overwritten but an existing PDF is kept.
                        NFil.FileCopy(x1, NFil.GetFullPath(fnd, System.IO.Path.GetFileName(x1)), True)
                        NFil.FileCopy(fno, NFil.GetFullPath(fnd, System.IO.Path.GetFileName(fno)), False)
                        Try
                            Dim pr As New Bytescout.PDFRenderer.RasterRenderer("demo@company.example", "YOUR-BYTESCOUT-REGISTRATION-KEY")
                            pr.LoadDocumentFromFile(fno)
                            pr.Save(NFil.GetFullPath(fnd, System.IO.Path.GetFileName(i1)), Bytescout.PDFRenderer.RasterImageFormat.JPG, 0, -1, 750)
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        ' The saved .xml path and TpNewFlg are used on close to tell DE.exe which records are new.
        sXInfo.Add(x1)
        TpNewFlg = True
        UI.ShowSave(Me.FindResource("BG"), Me.FindResource("BD"), Me, 500)
SKP1:
        Me.IsEnabled = True
    End Sub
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
    Private Sub ThumbnailWorker(parm As ThreadParm)
        Try
            Dim f As Microsoft.WindowsAPICodePack.Shell.ShellFile = Microsoft.WindowsAPICodePack.Shell.ShellFile.FromFilePath(parm.pdffile)
            Dim bmp As Bitmap = f.Thumbnail.ExtraLargeBitmap
            bmp.Save(parm.imgfile, System.Drawing.Imaging.ImageFormat.Jpeg)
        Catch ex As Exception
        End Try


    End Sub

    Private Sub ChkNoKanjya_Checked(sender As Object, e As RoutedEventArgs) Handles ChkNoKanjya.Checked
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
        WinOpe.LoadWindowPosition()
    End Sub
End Class
