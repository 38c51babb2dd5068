' Handles the toolbar clicks of the main window. Each toolbar button exists twice, as a plain name
' and a name ending in 1. Each handler keeps both copies of a pair checked or unchecked together.
' CmdEdit_Click picks one exclusive editing tool and sets the matching flag or mode on IC. Other
' handlers switch MainGrid2 between a picture panel in row 1 and a schema panel in row 2, or load
' pictures into IL and schema files into SIL. The rest open modal dialogs whose results are
' written back to the selected elements or strokes of IC.InkC, or to the defaults IC keeps for new
' ones.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media.Animation
Imports Microsoft.Win32
Imports UIHelper

Partial Public Class MainWindow
    Inherits Window


    ''' <summary>
    ''' One handler serves all 26 tool buttons. Other handlers also call it directly with a button
    ''' as sender to force a tool, for example CmdEdit_Click(CmdSelect, Nothing). A button passed
    ''' this way selects its tool exactly as a real click would, because the sender is matched by
    ''' reference.
    ''' </summary>
    Public Sub CmdEdit_Click(sender As Object, e As RoutedEventArgs) Handles CmdFileOpen.Click, CmdLine.Click, CmdEllipse.Click, CmdText.Click, CmdTimeStamp.Click, CmdTextKanjya.Click, CmdTextTanto.Click, CmdMove.Click, CmdSelect.Click, CmdAudio.Click, CmdRecText.Click, CmdFree.Click, CmdEraser.Click, CmdMove1.Click, CmdSelect1.Click, CmdFileOpen1.Click, CmdLine1.Click, CmdEllipse1.Click, CmdText1.Click, CmdTimeStamp1.Click, CmdTextKanjya1.Click, CmdTextTanto1.Click, CmdAudio1.Click, CmdRecText1.Click, CmdFree1.Click, CmdEraser1.Click

        ' Every tool button in both sets is cleared first, so only the pair matched below ends up
        ' checked and the tools stay mutually exclusive.
        CmdMove.IsChecked = False
        CmdMove1.IsChecked = False
        CmdLine.IsChecked = False
        CmdLine1.IsChecked = False
        CmdEllipse.IsChecked = False
        CmdEllipse1.IsChecked = False
        CmdText.IsChecked = False
        CmdText1.IsChecked = False
        CmdTextKanjya.IsChecked = False
        CmdTextKanjya1.IsChecked = False
        CmdTextTanto.IsChecked = False
        CmdTextTanto1.IsChecked = False
        CmdFree.IsChecked = False
        CmdFree1.IsChecked = False
        CmdSelect.IsChecked = False
        CmdSelect1.IsChecked = False
        CmdEraser.IsChecked = False
        CmdEraser1.IsChecked = False
        CmdAudio.IsChecked = False
        CmdAudio1.IsChecked = False
        CmdTimeStamp.IsChecked = False
        CmdTimeStamp1.IsChecked = False
        CmdFileOpen.IsChecked = False
        CmdFileOpen1.IsChecked = False
        CmdRecText.IsChecked = False
        CmdRecText1.IsChecked = False

        ' The sender is matched against each pair of buttons, so a click on either copy gives the
        ' same result. Some branches set a flag on IC and others set IC.Mode; flags set by earlier
        ' branches are not reset here.
        If sender Is CmdMove OrElse sender Is CmdMove1 Then
            CmdMove.IsChecked = True
            CmdMove1.IsChecked = True
            IC.MoveMode = True
        ElseIf sender Is CmdLine OrElse sender Is CmdLine1 Then
            CmdLine.IsChecked = True
            CmdLine1.IsChecked = True
            ' Line and freehand both use ink mode and differ only in IC.LineMode, which is True
            ' here and False in the freehand branch.
            IC.Mode = InkCanvasEditingMode.Ink
            IC.LineMode = True
        ElseIf sender Is CmdEllipse OrElse sender Is CmdEllipse1 Then
            CmdEllipse.IsChecked = True
            CmdEllipse1.IsChecked = True
            IC.EllMode = True
        ElseIf sender Is CmdText OrElse sender Is CmdText1 Then
            CmdText.IsChecked = True
            CmdText1.IsChecked = True
            IC.TextMode = True
            ' Plain text starts with an empty preset string and a border, unlike the two
            ' preset-text tools below.
            IC.SetTextString = ""
            IC.TextNoBorderFlg = False
        ElseIf sender Is CmdTextKanjya OrElse sender Is CmdTextKanjya1 Then
            CmdTextKanjya.IsChecked = True
            CmdTextKanjya1.IsChecked = True
            IC.TextMode = True
            ' When KI is Nothing, SetTextString keeps whatever value it already had.
            If KI IsNot Nothing Then
                IC.SetTextString = KI.KanjyaMei
            End If
            ' This is the only branch that sets TextNoBorderFlg to True.
            IC.TextNoBorderFlg = True
        ElseIf sender Is CmdTextTanto OrElse sender Is CmdTextTanto1 Then
            CmdTextTanto.IsChecked = True
            CmdTextTanto1.IsChecked = True
            IC.TextMode = True
            ' The preset string is whatever CmbTanto currently shows, read at the moment of the
            ' click.
            IC.SetTextString = CmbTanto.Text
            IC.TextNoBorderFlg = False
        ElseIf sender Is CmdRecText OrElse sender Is CmdRecText1 Then
            CmdRecText.IsChecked = True
            CmdRecText1.IsChecked = True
            IC.RecTextMode = True
        ElseIf sender Is CmdSelect OrElse sender Is CmdSelect1 Then
            CmdSelect.IsChecked = True
            CmdSelect1.IsChecked = True
            IC.Mode = InkCanvasEditingMode.Select
        ElseIf sender Is CmdFree OrElse sender Is CmdFree1 Then
            CmdFree.IsChecked = True
            CmdFree1.IsChecked = True
            IC.Mode = InkCanvasEditingMode.Ink
            IC.LineMode = False
        ElseIf sender Is CmdEraser OrElse sender Is CmdEraser1 Then
            CmdEraser.IsChecked = True
            CmdEraser1.IsChecked = True
            IC.Mode = InkCanvasEditingMode.EraseByPoint
        ElseIf sender Is CmdAudio OrElse sender Is CmdAudio1 Then
            CmdAudio.IsChecked = True
            CmdAudio1.IsChecked = True
            IC.SoundMode = True
        ElseIf sender Is CmdTimeStamp OrElse sender Is CmdTimeStamp1 Then
            CmdTimeStamp.IsChecked = True
            CmdTimeStamp1.IsChecked = True
            IC.TimeStampMode = True
        ElseIf sender Is CmdFileOpen OrElse sender Is CmdFileOpen1 Then
            Dim ofd As New OpenFileDialog
            ' OpenPath falls back to the user's Personal folder when it is empty or no longer
            ' exists, so the dialog always starts in a real directory.
            If OpenPath = "" Then OpenPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            If Not Directory.Exists(OpenPath) Then OpenPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            ofd.InitialDirectory = OpenPath
            ofd.Multiselect = False
            ' ShowDialog returns a nullable Boolean. A cancelled dialog gives False or Nothing,
            ' and both skip the block, leaving IC.ImgFile and OpenPath unchanged.
            If ofd.ShowDialog(Me) Then
                OpenPath = Path.GetDirectoryName(ofd.FileName)
                IC.ImgFile = ofd.FileName
                ' The extension is lower-cased before the test, so "Scan.JPG" counts as jpg.
                ' ".jpeg" does not match and takes the conversion path.
                If Path.GetExtension(IC.ImgFile).ToLower = ".jpg" Then
                    'jpgファイル
                    IC.SourceFile = ""
                Else
                    'jpgファイル以外
                    IC.SourceFile = IC.ImgFile
                    ' For a non-jpg file, SourceFile keeps the chosen path and ImgFile is replaced
                    ' by the result of SetTempFile.
                    IC.ImgFile = SetTempFile(IC.SourceFile)
                    ' An empty result means the file cannot be used. The source is cleared and the
                    ' tool falls back to select mode through a recursive call. Exit Sub then skips
                    ' setting FileMode below.
                    If IC.ImgFile = "" Then
                        MessageBox.Show("このファイルは使用できません")
                        IC.SourceFile = ""
                        CmdEdit_Click(CmdSelect, Nothing)
                        Exit Sub
                    End If
                End If
            End If
            ' These lines run whether or not a file was picked in the dialog.
            CmdFileOpen.IsChecked = True
            CmdFileOpen1.IsChecked = True
            IC.FileMode = True
        End If

    End Sub


    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click

        Me.Close()

    End Sub


    ''' <summary>
    ''' Shows or hides the picture panel, keeping both toggle buttons in step with the one that was
    ''' clicked. It also turns off the schema toggles, because the two panels share the same grid
    ''' space.
    ''' </summary>
    Private Sub CmdPicHyoji_Click(sender As Object, e As RoutedEventArgs) Handles CmdPicHyoji.Click, CmdPicHyoji1.Click

        CmdSchemaHyoji.IsChecked = False
        CmdSchemaHyoji1.IsChecked = False
        If sender Is CmdPicHyoji Then
            CmdPicHyoji1.IsChecked = CmdPicHyoji.IsChecked
        Else
            CmdPicHyoji.IsChecked = CmdPicHyoji1.IsChecked
        End If


        ' Without a patient in KI the panel cannot be filled. Both toggles are forced off and rows
        ' 1 and 2 are collapsed to zero height.
        If Not CmdPicHyoji.IsChecked OrElse KI Is Nothing Then
            WriteLog("患者写真非表示")
            CmdPicHyoji.IsChecked = False
            CmdPicHyoji1.IsChecked = False
            MainGrid2.RowDefinitions(2).Height = New GridLength(0, GridUnitType.Pixel)
            MainGrid2.RowDefinitions(1).Height = New GridLength(0, GridUnitType.Pixel)
            Exit Sub
        Else
            WriteLog("患者写真表示")
        End If

        ' LoadILFlg makes the load run once. The flag is set even when LoadXmlClass returns
        ' Nothing, so a missing or unreadable list is not retried.
        If LoadILFlg = False Then
            Dim relativeDir As String = Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "PL.xml")

            Dim tIL As List(Of ImageInfomation) = GlobalRegistry.NXmlClass.LoadXmlClass(relativeDir, GetType(List(Of ImageInfomation)))
            If tIL IsNot Nothing Then
                For Each tImage As ImageInfomation In tIL
                    Dim SFile As String = Path.Combine(gr.GetBaseFolder, tImage.RelativeXMLFileName)
                    ' Each entry's image is assumed to sit beside its xml file with the same base
                    ' name. For example, a relative name "img\001.xml" under the base folder
                    ' yields "...\img\001.xml" as XmlFile and "...\img\001.jpg" as the file added
                    ' to IL.
                    Dim File As String = Path.Combine(Path.GetDirectoryName(SFile), Path.GetFileNameWithoutExtension(SFile) & ".jpg")
                    tImage.XmlFile = SFile
                    IL.Add(File, tImage, 0, Nothing)
                Next
            End If
            LoadILFlg = True
        End If
        ' IL.Sort runs on every show, not only after loading.
        IL.Sort()

        MainGrid2.RowDefinitions(2).Height = New GridLength(0, GridUnitType.Pixel)
        ' Row 2 is collapsed and row 1 is given 257 pixels.
        MainGrid2.RowDefinitions(1).Height = New GridLength(257, GridUnitType.Pixel)

    End Sub


    ''' <summary>
    ''' The schema toggles mirror the picture toggles. Their panel uses row 2 of MainGrid2, and
    ''' turning them on turns the picture toggles off.
    ''' </summary>
    Private Sub CmdSchemaHyoji_Click(sender As Object, e As RoutedEventArgs) Handles CmdSchemaHyoji.Click, CmdSchemaHyoji1.Click

        CmdPicHyoji.IsChecked = False
        CmdPicHyoji1.IsChecked = False
        If sender Is CmdSchemaHyoji Then
            CmdSchemaHyoji1.IsChecked = CmdSchemaHyoji.IsChecked
        Else
            CmdSchemaHyoji.IsChecked = CmdSchemaHyoji1.IsChecked
        End If

        If Not CmdSchemaHyoji.IsChecked Then
            WriteLog("スキーマ写真非表示")
            CmdSchemaHyoji.IsChecked = False
            MainGrid2.RowDefinitions(2).Height = New GridLength(0, GridUnitType.Pixel)
            Exit Sub
        Else
            WriteLog("スキーマ写真表示")
        End If

        ' If no schema category is selected yet, CmdS1 is checked and CmdS_Click is called for it,
        ' so SIL is filled before the panel appears.
        If Not CmdS1.IsChecked AndAlso Not CmdS2.IsChecked AndAlso Not CmdS3.IsChecked AndAlso Not CmdS4.IsChecked AndAlso Not CmdS5.IsChecked AndAlso Not CmdS6.IsChecked AndAlso Not CmdS7.IsChecked Then
            CmdS1.IsChecked = True
            CmdS_Click(CmdS1, Nothing)
        End If

        ' Row 1 is collapsed and row 2 is given 257 pixels, the same height the picture panel uses
        ' in row 1.
        MainGrid2.RowDefinitions(1).Height = New GridLength(0, GridUnitType.Pixel)
        MainGrid2.RowDefinitions(2).Height = New GridLength(257, GridUnitType.Pixel)

    End Sub


    ''' <summary>
    ''' Each option button flips one visibility flag on IL, chosen by the button's Name.
    ''' SetOptVisible then redraws all eight icons. A name that matches no case changes no flag but
    ''' still triggers the redraw.
    ''' </summary>
    Private Sub PicVisible_Click(sender As Object, e As RoutedEventArgs) Handles CmdOptPano.Click, CmdOptCT.Click, CmdOptDental.Click, CmdOptOral.Click, CmdOptSetPicture.Click, CmdOptVideo.Click, CmdOptClinical.Click, CmdOptEtc.Click

        Select Case CType(sender, Button).Name
            Case "CmdOptPano"
                IL.PanoVisible = Not IL.PanoVisible
            Case "CmdOptCT"
                IL.CTVisible = Not IL.CTVisible
            Case "CmdOptDental"
                IL.DentalVisible = Not IL.DentalVisible
            Case "CmdOptOral"
                IL.IntraOralVisible = Not IL.IntraOralVisible
            Case "CmdOptClinical"
                IL.ClinicalVisible = Not IL.ClinicalVisible
            Case "CmdOptVideo"
                IL.VideoVisible = Not IL.VideoVisible
            Case "CmdOptEtc"
                IL.EtcVisible = Not IL.EtcVisible
            Case "CmdOptSetPicture"
                IL.SetPictureVisible = Not IL.SetPictureVisible
        End Select

        SetOptVisible()

    End Sub


    ''' <summary>
    ''' Each of the eight IL flags selects an On or Off image resource for its button. Every
    ''' button's Content must be an Image, or the CType call fails.
    ''' </summary>
    Private Sub SetOptVisible()

        If IL.PanoVisible Then
            CType(CmdOptPano.Content, Image).Source = Me.FindResource("ResPanoOn")
        Else
            CType(CmdOptPano.Content, Image).Source = Me.FindResource("ResPanoOff")
        End If
        If IL.DentalVisible Then
            CType(CmdOptDental.Content, Image).Source = Me.FindResource("ResDentalOn")
        Else
            CType(CmdOptDental.Content, Image).Source = Me.FindResource("ResDentalOff")
        End If
        If IL.CTVisible Then
            CType(CmdOptCT.Content, Image).Source = Me.FindResource("ResCTOn")
        Else
            CType(CmdOptCT.Content, Image).Source = Me.FindResource("ResCTOff")
        End If
        If IL.IntraOralVisible Then
            CType(CmdOptOral.Content, Image).Source = Me.FindResource("ResOralOn")
        Else
            CType(CmdOptOral.Content, Image).Source = Me.FindResource("ResOralOff")
        End If

        If IL.ClinicalVisible Then
            CType(CmdOptClinical.Content, Image).Source = Me.FindResource("ResClinicalOn")
        Else
            CType(CmdOptClinical.Content, Image).Source = Me.FindResource("ResClinicalOff")
        End If
        If IL.SetPictureVisible Then
            CType(CmdOptSetPicture.Content, Image).Source = Me.FindResource("ResSetPictureOn")
        Else
            CType(CmdOptSetPicture.Content, Image).Source = Me.FindResource("ResSetPictureOff")
        End If

        If IL.VideoVisible Then
            CType(CmdOptVideo.Content, Image).Source = Me.FindResource("ResVideoOn")
        Else
            CType(CmdOptVideo.Content, Image).Source = Me.FindResource("ResVideoOff")
        End If
        If IL.EtcVisible Then
            CType(CmdOptEtc.Content, Image).Source = Me.FindResource("ResEtcOn")
        Else
            CType(CmdOptEtc.Content, Image).Source = Me.FindResource("ResEtcOff")
        End If

    End Sub


    ''' <summary>
    ''' Makes the seven schema buttons behave as a radio group. It then reloads SIL with every .jpg
    ''' in the folder named after the chosen number. For CmdS3 that folder is master\Schema\3 under
    ''' gr.GetBaseFolder.
    ''' </summary>
    Private Sub CmdS_Click(sender As Object, e As RoutedEventArgs) Handles CmdS1.Click, CmdS2.Click, CmdS3.Click, CmdS4.Click, CmdS5.Click, CmdS6.Click, CmdS7.Click

        Dim tSender As Primitives.ToggleButton = CType(sender, Primitives.ToggleButton)

        CmdS1.IsChecked = False
        CmdS2.IsChecked = False
        CmdS3.IsChecked = False
        CmdS4.IsChecked = False
        CmdS5.IsChecked = False
        CmdS6.IsChecked = False
        CmdS7.IsChecked = False

        Dim NameNumber As String = "", TD As DirectoryInfo
        Select Case tSender.Name
            Case "CmdS1"
                CmdS1.IsChecked = True
                NameNumber = "1"
            Case "CmdS2"
                CmdS2.IsChecked = True
                NameNumber = "2"
            Case "CmdS3"
                CmdS3.IsChecked = True
                NameNumber = "3"
            Case "CmdS4"
                CmdS4.IsChecked = True
                NameNumber = "4"
            Case "CmdS5"
                CmdS5.IsChecked = True
                NameNumber = "5"
            Case "CmdS6"
                CmdS6.IsChecked = True
                NameNumber = "6"
            Case "CmdS7"
                CmdS7.IsChecked = True
                NameNumber = "7"
        End Select

        TD = New DirectoryInfo(Path.Combine(gr.GetBaseFolder, "master\Schema\" & NameNumber))
        ' SIL is cleared before the folder check, so a missing folder leaves it empty rather than
        ' holding the previous category.
        SIL.Clear()
        If TD.Exists Then
            For Each tF As FileInfo In TD.GetFiles("*.jpg")
                SIL.Add(tF.FullName)
            Next
        End If

    End Sub


    ''' <summary>
    ''' Both undo buttons route to the same IC.Undo call.
    ''' </summary>
    Private Sub CmdUndo_Click(sender As Object, e As RoutedEventArgs) Handles CmdUndo.Click, CmdUndo1.Click

        IC.Undo()

    End Sub


    ''' <summary>
    ''' Both trash buttons route to the same IC.DeleteElements call.
    ''' </summary>
    Private Sub CmdTrash_Click(sender As Object, e As RoutedEventArgs) Handles CmdTrash.Click, CmdTrash1.Click

        IC.DeleteElements()

    End Sub


    Private Sub CmdInfo_Click(sender As Object, e As RoutedEventArgs) Handles CmdInfo.Click

        ' Nothing opens unless NowKni is set, because every case below shows its Torokubi.
        If NowKni Is Nothing Then Exit Sub
        WriteLog("Objectインフォ表示")
        Dim tWin As New WinInfo
        ' Only the first selected element is reported; the loop exits after one pass. That
        ' element's Tag must hold a KNDateItem, read through ContentControl or TextBox depending
        ' on its type.
        For Each tE As UIElement In IC.InkC.GetSelectedElements
            Dim dInfo As KNDateItem
            If TypeOf tE Is ContentControl Then dInfo = CType(CType(tE, ContentControl).Tag, KNDateItem) Else dInfo = CType(CType(tE, System.Windows.Controls.TextBox).Tag, KNDateItem)
            tWin.tSakuseibi.Text = "ページ作成日：" & NowKni.Torokubi.ToString("yyyy/MM/dd HH:mm:ss")
            tWin.tTorokubi.Text = "登録日：" & dInfo.Torokubi.ToString("yyyy/MM/dd HH:mm:ss")
            tWin.tKoshinbi.Text = "更新日：" & dInfo.LastWrite.ToString("yyyy/MM/dd HH:mm:ss")
            tWin.tTorokusya.Text = "登録者：" & dInfo.Torokusya
            tWin.tKoshinsya.Text = "更新者：" & dInfo.Koshinsya
            tWin.ShowDialog()
            Exit Sub
        Next
        ' With nothing selected, only the page creation date is shown and the other four fields
        ' are blank.
        tWin.tSakuseibi.Text = "ページ作成日：" & NowKni.Torokubi.ToString("yyyy/MM/dd HH:mm:ss")
        tWin.tTorokubi.Text = ""
        tWin.tKoshinbi.Text = ""
        tWin.tTorokusya.Text = ""
        tWin.tKoshinsya.Text = ""
        tWin.ShowDialog()
    End Sub


    ''' <summary>
    ''' The dialog starts at the size of the first selected TextBox, or at IC.TextFontSize when none
    ''' is selected. On OK the new size goes to every selected TextBox. With no TextBox selected, it
    ''' becomes the default for new text instead.
    ''' </summary>
    Private Sub CmdFontSize_Click(sender As Object, e As RoutedEventArgs) Handles CmdFontSize.Click, CmdFontSize1.Click

        Dim selTextBox As New List(Of System.Windows.Controls.TextBox)
        For Each tE As UIElement In IC.InkC.GetSelectedElements
            If TypeOf tE Is TextBox Then selTextBox.Add(tE)
        Next
        Dim tWin As New WinFont
        If selTextBox.Count > 0 Then
            tWin.ReturnFontSize = selTextBox(0).FontSize
        Else
            tWin.ReturnFontSize = IC.TextFontSize
        End If
        tWin.Owner = Me
        If tWin.ShowDialog Then
            WriteLog("フォントサイズ変更")
            If selTextBox.Count > 0 Then
                For Each tE As TextBox In selTextBox
                    tE.FontSize = tWin.ReturnFontSize
                Next
            Else
                IC.TextFontSize = tWin.ReturnFontSize
                ' After the default changes, the text tool is switched on with an empty preset
                ' string, so the new size can be used at once.
                If IC.TextMode = False Then
                    IC.SetTextString = ""
                    CmdEdit_Click(CmdText, Nothing)
                End If
            End If
        End If

    End Sub


    Private Sub CmdPenWidth_Click(sender As Object, e As RoutedEventArgs) Handles CmdPenWidth.Click, CmdPenWidth1.Click

        ' The selected strokes are collected before the dialog opens, so the change applies to the
        ' selection as it was at the click.
        Dim selStroke As New List(Of System.Windows.Ink.Stroke)
        For Each tE As System.Windows.Ink.Stroke In IC.InkC.GetSelectedStrokes
            selStroke.Add(tE)
        Next

        Dim tWin As New WinPenWidth
        If selStroke.Count > 0 Then
            tWin.PenWidth = selStroke(0).DrawingAttributes.Width
        Else
            tWin.PenWidth = IC.DrawPenWidth
        End If
        tWin.Owner = Me
        If tWin.ShowDialog Then
            WriteLog("PenWidth変更")
            If selStroke.Count > 0 Then
                For Each tE As System.Windows.Ink.Stroke In selStroke
                    ' Each stroke gets its own clone of IC.InkDA, with width and height set to the
                    ' chosen value. Its other drawing attributes come from IC.InkDA, not from the
                    ' stroke's previous ones.
                    Dim DA As System.Windows.Ink.DrawingAttributes = IC.InkDA.Clone
                    DA.Width = tWin.PenWidth
                    DA.Height = tWin.PenWidth
                    tE.DrawingAttributes = DA
                Next
            Else
                IC.DrawPenWidth = tWin.PenWidth
                ' With no strokes selected, the width becomes the default. If the canvas is not in
                ' ink mode, the freehand tool is switched on through CmdEdit_Click.
                If IC.Mode <> InkCanvasEditingMode.Ink Then CmdEdit_Click(CmdFree, Nothing)
            End If
        End If

    End Sub


End Class
