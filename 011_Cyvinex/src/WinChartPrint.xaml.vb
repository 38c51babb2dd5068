' Shows a PDF in the PdfV viewer and lets the user print it or store it with a patient's records.
' The caller must set gr, KI, UI and IInfo before Save is clicked, because the save handler reads
' them; printing uses only PdfV. Saving copies the PDF into the PDF subfolder of the patient
' folder, renders a JPEG of it there, and writes an ImageInfomation XML record beside them. When a
' registry switch allows, it also mirrors these files to a second data folder. A completed save
' sets ImageSaveFlg and XMLFileName for the caller to read, and closing the window closes the
' viewer.
Imports System.IO
Imports System.Windows
Imports System.Xml.Serialization
Imports System.Xml
Imports Bytescout.PDFRenderer

''' <summary>
''' WinChartPrint.xaml の相互作用ロジック
''' </summary>
Partial Public Class WinChartPrint
    Inherits Window
    '-------------------------------------------------------------------------------
    '	プロパティ
    '　//WK201806↓
    '-------------------------------------------------------------------------------
    Public Property gr As GlobalRegistry
    '-------------------------------------------------------------------------------
    '	基本設定情報
    '-------------------------------------------------------------------------------
    Public Property BS As BaseSettingInfo
    '-------------------------------------------------------------------------------
    '	患者情報
    '-------------------------------------------------------------------------------
    Public Property KI As KanjyaItem
    '-------------------------------------------------------------------------------
    '	ユーザー設定クラス
    '-------------------------------------------------------------------------------
    Public Property UI As UIHelper
    Public Property MWindow As System.Windows.Window
    Public Property IInfo As IINInfo
    ''' <summary>
    ''' Becomes True only after the patient-folder copy, JPEG and XML record are all written; failed
    ''' or cancelled saves leave it as it was.
    ''' </summary>
    Public Property ImageSaveFlg As Boolean
    Public Property tempPDFFileName As String
    Public Property XMLFileName As String
    '-------------------------------------------------------------------------------
    '	印刷ボタンクリックイベント
    '-------------------------------------------------------------------------------
    Private Sub CmdPrint_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CmdPrint.Click
        ' Printing is offered only when the viewer has a file name and NFil.FileExt returns True
        ' for it; otherwise the click does nothing.
        If String.IsNullOrEmpty(PdfV.FileName) = False AndAlso NFil.FileExt(PdfV.FileName) = True Then
            Dim ps As New PrinterSetting()
            ' SetTPPrinter runs before the dialog and SetDefPrinter after it returns or fails, so
            ' keep PrintWithDialog between the two calls.
            ps.SetTPPrinter()
            Try
                PdfV.PrintWithDialog()
            Finally
                ps.SetDefPrinter()
            End Try
        End If
    End Sub
    '-------------------------------------------------------------------------------
    '   画面クローズ
    '-------------------------------------------------------------------------------
    Private Sub WinPrint_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' Any exception from closing the viewer is ignored, so it never stops the window from
            ' closing.
            PdfV.Close()
        Catch ex As Exception

        End Try
    End Sub
    '-------------------------------------------------------------------------------
    '   閉じるボタンクリックイベント
    '-------------------------------------------------------------------------------
    Private Sub CmdClose_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub
    '-------------------------------------------------------------------------------
    '   保存ボタンクリックイベント
    '   //Wk201304
    '-------------------------------------------------------------------------------
    Private Sub CmdSave_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CmdSave.Click
        ' The window stays disabled for the whole save to block repeat clicks, so every early exit
        ' below must set IsEnabled back to True.
        Me.IsEnabled = False
        If PdfV.FileName = "" Then '//WK201903
            Me.IsEnabled = True
            Exit Sub
        End If
        ' All three targets share the viewer file's base name; for example, C:\tmp\scan.pdf
        ' becomes PDF\scan.pdf, PDF\scan.xml and PDF\scan.jpg in the folder gr returns for
        ' KI.KaruteNo.
        Dim pdffile As String = Path.GetFileName(PdfV.FileName)
        Dim newfile As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & pdffile)
        Dim newxmlfile As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & Path.GetFileNameWithoutExtension(pdffile) & ".xml")
        Dim newimgfile As String = NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "PDF\" & Path.GetFileNameWithoutExtension(pdffile) & ".jpg")

        ' The PDF folder is created on first use, and a failure aborts the save before any file is
        ' written.
        If NFil.FileExt(Path.GetDirectoryName(newfile)) = False Then
            Try
                Directory.CreateDirectory(Path.GetDirectoryName(newfile))
            Catch ex As Exception
                MessageBox.Show("フォルダを作成できませんでした")
                Me.IsEnabled = True
                Exit Sub
            End Try
        End If

        ' ID and SourceFile both hold only the bare file name, and ImageDate is today's date as
        ' yyyy/MM/dd text.
        Dim Info As New ImageInfomation
        Info.ExeID = ExeIDEnum.Other
        Info.PDFType = PDFTypeEnum.Other
        Info.ID = pdffile
        Info.ImageDate = Today.ToString("yyyy/MM/dd")
        Info.ImageType = ImageTypeEnum.PDF
        Info.SourceFile = pdffile
        Info.KNo = KI.KaruteNo
        Try


            ' Overwrite is True, so saving a file with the same name again replaces the earlier
            ' copy and its JPEG.
            File.Copy(PdfV.FileName, newfile, True)
            Using PDF As New RasterRenderer("YOUR_BYTESCOUT_REGISTRATION_NAME", "YOUR_BYTESCOUT_REGISTRATION_KEY")
                ' The JPEG is rendered from the copy in the patient folder, not from the viewer's
                ' source path.
                PDF.LoadDocumentFromFile(newfile)
                PDF.Save(newimgfile, RasterImageFormat.JPEG, 0, -1, 500)
            End Using
        Catch ex As Exception
            MessageBox.Show("保存できませんでした")
            Me.IsEnabled = True
            Exit Sub
        End Try
        ' The XML record is written only when the copy and preview above succeeded.
        GlobalRegistry.NXmlClass.SaveXmlClass(newxmlfile, Info, GetType(ImageInfomation), False, gr)

        'Wk201611↓
        Try
            ' Mirroring needs three things: the registry value AG_MYPAGE equal to 1,
            ' IInfo.LightFlg False, and a non-empty data folder. Any exception in this block is
            ' ignored, so the local save above still stands and is reported as done.
            If gr.regkey.GetValue("AG_MYPAGE", 0) = 1 Then
                If IInfo.LightFlg = False Then
                    Dim dtaDir As String = Functions.GetAGDataFolder(gr, KI.KaruteNo)
                    If dtaDir <> "" Then
                        Call NFil.FileCopy(newxmlfile, NFil.GetFullPath(dtaDir, Path.GetFileName(newxmlfile)), True)
                        Call NFil.FileCopy(newfile, NFil.GetFullPath(dtaDir, Path.GetFileName(newfile)), False)
                        Try
                            ' The data-folder JPEG is rendered again from the local PDF rather
                            ' than copied; a failure here leaves the mirrored XML and PDF in
                            ' place.
                            Using PDF As New RasterRenderer("YOUR_BYTESCOUT_REGISTRATION_NAME", "YOUR_BYTESCOUT_REGISTRATION_KEY")
                                PDF.LoadDocumentFromFile(newfile)
                                PDF.Save(NFil.GetFullPath(dtaDir, Path.GetFileName(newimgfile)), RasterImageFormat.JPEG, 0, -1, 750)
                            End Using
                        Catch ex As Exception

                        End Try
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        'Wk201611↑

        ImageSaveFlg = True
        ' This holds the record's path in the patient folder, not the mirrored copy.
        XMLFileName = newxmlfile

        ' The save notice uses the window's BG and BD resources, and the window is enabled again
        ' only after it is shown.
        UI.ShowSave(Me.FindResource("BG"), Me.FindResource("BD"), Me, 500)
        Me.IsEnabled = True
    End Sub

End Class
