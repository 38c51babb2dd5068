' Builds a PDF comparing two PocketItem records, shows it in the PdfV viewer, and lets the user
' print it, print a stamped copy, or save it into the patient's folder. When the window loads, it
' takes the first PL item as pp and calls Prepare, which fills the title list and calls Refresh.
' Refresh, the Biko dialog and PL selection changes all rebuild the preview through Preview1. The
' caller must set pj1, pj2, KI, gr, BS, HWindow and MWindow before loading, because these are read
' without null checks. Each preview writes a new PDF into a working folder, and closing the window
' empties that folder.
Imports System.ComponentModel
Imports System.Windows
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Shapes
Imports Bytescout.PDFRenderer

''' <summary>
''' WinPrint2.xaml の相互作用ロジック
''' </summary>
Partial Public Class WinPrint2

    Public Property pp As PPPrint
    Public Property pj1 As PocketItem
    Public Property pj2 As PocketItem
    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public Property UI As UIHelper
    Public Property BikoM As List(Of BikoMasterItem)
    Public Property BikoString As String
    Public Property Lst As List(Of PocketItem)
    Public Property DateList As List(Of Date)
    Public Property KI As KanjyaItem
    Public Property MWindow As MainWindow
    Public Property HWindow As WinHikaku
    Public Property KensaType As String

    ''' <summary>
    ''' Copies the window's state into a new MakePDF, and PdfV loads the resulting file only when
    ''' MakePDF succeeds. A failure with an empty LastError shows nothing and leaves the earlier
    ''' preview loaded.
    ''' </summary>
    Private Sub Preview1()
        Dim MP = New MakePDF(gr, BS)

        MP.Pok1 = pj1
        MP.Date1 = pj1.Kensabi
        MP.Pok2 = pj2
        MP.Date2 = pj2.Kensabi

        MP.PocketList = Lst
        MP.KI = KI
        MP.BikoString = BikoString
        MP.PocketMode = True
        MP.PP = pp
        MP.Title = CStr(CmbTitle.SelectedItem)

        MP.Filename = GetFilename()

        ' The comparison setting applies only when HWindow.bPocket is set; otherwise the value 0
        ' is passed.
        If HWindow.bPocket Then
            MP.PocketHikakuKbn = HWindow.PocketKijyunchi
        Else
            MP.PocketHikakuKbn = 0
        End If
        MP.PocketHikakuSFlg = HWindow.bSyuketsu

        If MP.MakePDF("") Then
            PdfV.LoadFile(MP.Filename)
        Else
            If MP.LastError <> "" Then
                MessageBox.Show(MP.LastError)
                Return
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates the Pocket working folder under the user's Documents folder if it is missing. The
    ''' file name comes from the current time to the second, so two calls within the same second
    ''' return the same path.
    ''' </summary>
    Private Function GetFilename() As String
        Dim Ret = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Tatsujin6\Pocket")
        If System.IO.Directory.Exists(Ret) = False Then
            System.IO.Directory.CreateDirectory(Ret)
        End If
        Ret = System.IO.Path.Combine(Ret, Now.ToString("yyyyMMddHHmmss") & ".pdf")
        Return Ret
    End Function

    Private Sub CmdRefresh_Click(sender As Object, e As RoutedEventArgs) Handles CmdRefresh.Click
        Refresh()
    End Sub

    ''' <summary>
    ''' Without a selected pp there is nothing to print. The Finally block restores the default
    ''' printer even if the print dialog throws.
    ''' </summary>
    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click
        If pp Is Nothing Then Return

        Dim PS As New PrinterSetting
        PS.SetTPPrinter()

        Try
            PdfV.PrintWithDialog()
        Finally
            PS.SetDefPrinter()
        End Try
    End Sub
    ''' <summary>
    ''' Works only when a previewed file exists on disk.
    ''' </summary>
    Private Sub CmdPrint2_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint2.Click
        If String.IsNullOrEmpty(PdfV.FileName) Then Return
        If Not NFil.FileExt(PdfV.FileName) Then Return

        Dim InFile = PdfV.FileName
        Dim OutFile = GetFilename()

        ' Only page 0 of the input is used; it is added twice, and doc.Pages(1), the second copy,
        ' receives a 40 by 40 image at 20,20.
        Dim doc As PDFDocument = New PDFDocument()
        doc.SerialNumber = "YOUR-PDF4NET-SERIAL-NUMBER"
        Dim PFile As O2S.Components.PDF4NET.PDFFile.PDFFile = O2S.Components.PDF4NET.PDFFile.PDFFile.FromFile(InFile)
        doc.Pages.Add(PFile.ExtractPage(0))
        doc.Pages.Add(PFile.ExtractPage(0))

        Dim cnv = doc.Pages(1).Canvas
        Dim pi = New PDFImage(System.IO.Path.Combine(gr.GetApplicationFolder, "Image\2.png"))
        Dim w = 40, h = 40, l = 20, t = 20
        cnv.DrawImage(pi, l, t, w, h, 0, CType(3, PDFKeepAspectRatio))

        ' The stamped document is saved under a fresh name and loaded, so the print dialog prints
        ' it rather than the original preview.
        doc.Save(OutFile)
        PdfV.LoadFile(OutFile)

        Dim PS As New PrinterSetting
        PS.SetTPPrinter()
        Try
            PdfV.PrintWithDialog()
        Finally
            PS.SetDefPrinter()
        End Try

    End Sub

    ''' <summary>
    ''' Every regeneration path passes through here, so no preview is built while pp is Nothing.
    ''' </summary>
    Private Sub Refresh()
        If pp Is Nothing Then Return

        Preview1()
    End Sub

    ''' <summary>
    ''' Deletes every file in the working folder. Each file's error is swallowed so one failure does
    ''' not stop the rest, and the outer Catch keeps any error from blocking the close.
    ''' </summary>
    Private Sub WinPrint_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            Dim path = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Tatsujin6\Pocket")
            Dim d = New System.IO.DirectoryInfo(path)
            If d.Exists Then
                For Each f In d.GetFiles
                    Try
                        f.Delete()
                    Catch ex As Exception
                    End Try
                Next
            End If
            PdfV.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Falls back to a single default title when the master XML load returns Nothing.
    ''' </summary>
    Public Sub Prepare()
        Dim MT As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\PocketTitle.xml"), GetType(List(Of BikoMasterItem)))
        If MT IsNot Nothing Then
            For Each M In MT
                CmbTitle.Items.Add(M.Meisyo)
            Next
        Else
            CmbTitle.Items.Add("ポケットチャート")
        End If
        ' Selecting a title before Refresh matters because Preview1 reads CmbTitle.SelectedItem.
        CmbTitle.SelectedIndex = 0

        Refresh()
    End Sub
    ''' <summary>
    ''' If Prepare throws, the user sees a message and the window closes instead of showing an empty
    ''' preview.
    ''' </summary>
    Private Sub WinPrint_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If PL.Items.Count > 0 Then
            pp = PL.FirstItem
        End If
        If MWindow.PamLicenseMode Then PL.PerioStudioMode = True

        Try
            Prepare()
        Catch ex As Exception
            MessageBox.Show("エラーが発生し、印刷プレビューを作成できませんでした")
            Me.Close()
        End Try
    End Sub
    Public Sub SetPamMode()
        LinSave.Visibility = Visibility.Collapsed
        CmdSave.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Rebuilds the preview only when the dialog returns True, so cancelling keeps the current
    ''' notes.
    ''' </summary>
    Private Sub CmdBiko_Click(sender As Object, e As RoutedEventArgs) Handles CmdBiko.Click
        Dim W As New WinBikoSelect
        W.BM = BikoM
        W.Owner = Me
        If W.ShowDialog Then
            BikoString = W.BikoString
            Preview1()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the pocket images for this patient and pj1's exam date, then rebuilds the preview.
    ''' </summary>
    Private Sub CmdClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdClear.Click
        PocketImageDelete.Delete(gr, KI.KaruteNo, pj1.Kensabi, False)
        Refresh()
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The window is disabled during the save, and every exit path re-enables it. The shown PDF is
    ''' copied to the patient's PDF subfolder under the same name, with a JPG and an XML record that
    ''' share its base name.
    ''' </summary>
    Private Sub CmdSave_Click(sender As Object, e As RoutedEventArgs) Handles CmdSave.Click
        Me.IsEnabled = False
        If PdfV.FileName <> "" Then
            Dim FN As String = IO.Path.GetFileName(PdfV.FileName)
            Dim DestFN As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & FN)
            Dim DestXml As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & System.IO.Path.GetFileNameWithoutExtension(FN) & ".xml")
            Dim DestJpg As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & System.IO.Path.GetFileNameWithoutExtension(FN) & ".jpg")

            If Not NFil.FileExt(IO.Path.GetDirectoryName(DestFN)) Then
                Try
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(DestFN))
                Catch ex As Exception
                    MessageBox.Show("フォルダを作成できませんでした")
                    Me.IsEnabled = True
                    Exit Sub
                End Try
            End If

            Dim II As New ImageInfomation
            II.ExeID = ExeIDEnum.PDF
            II.ID = FN
            ' Formatting to a date string and converting back drops the time part of Kensabi.
            II.ImageDate = CDate(pj1.Kensabi.ToString("yyyy/MM/dd"))
            II.ImageType = ImageTypeEnum.PDF
            II.SourceFile = FN
            II.KNo = KI.KaruteNo
            ' A copy error stops the save; thumbnail errors are ignored, and the XML record below is
            ' still written and registered.
            Try
                IO.File.Copy(PdfV.FileName, DestFN, True)
            Catch ex As Exception
                MessageBox.Show("ファイルをコピーできませんでした")
                Me.IsEnabled = True
                Exit Sub
            End Try
            Try
                Dim r As New Bytescout.PDFRenderer.RasterRenderer("registered-user@company.example", "YOUR-BYTESCOUT-REGISTRATION-KEY")
                r.LoadDocumentFromFile(DestFN)
                r.Save(DestJpg, CType(1, RasterImageFormat), 0, -1, 500)


            Catch ex As Exception

            End Try

            ' The XML is written even when thumbnail creation failed. Its path is then added to
            ' MWindow.sXInfo and TpNewFlg is set for the main window.
            GlobalRegistry.NXmlClass.SaveXmlClass(DestXml, II, GetType(ImageInfomation), False, gr)

            MWindow.sXInfo.Add(DestXml)
            MWindow.TpNewFlg = True
            UI.ShowSave(FindResource("BG"), FindResource("BD"), Me, 500)

        End If
        Me.IsEnabled = True
    End Sub

    ''' <summary>
    ''' The newly selected item becomes pp, and the preview is rebuilt from it.
    ''' </summary>
    Private Sub PL_ItemChanged(sender As Object, e As RoutedEventArgs) Handles PL.ItemChanged
        pp = PL.SelectedItem
        Refresh()

    End Sub
End Class
