' Renders the note selected in the calling MainWindow as a PDF and shows it in the PdfV viewer for
' printing. Loading the window runs Preview, so MWindow and TempFolder must be set before it is
' shown. Preview saves the note image as a timestamped JPEG, reads it back as a bitmap and writes
' a PDF beside it. The PDF is either one page of the note's fixed print size or a run of A4 pages.
' Printing switches the printer through PrinterSetting for the duration of the dialog.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports BaseSetting

Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Shapes
Imports O2S.Components.PDF4NET
Imports System.Drawing
Imports System.Drawing.Imaging
''' <summary>
''' Interaction logic for WinPrint.xaml
''' </summary>
Partial Public Class WinPrint

#Region "宣言"

    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public Property UI As UIHelper

    ''' <summary>
    ''' テンポラリフォルダのフルパス
    ''' </summary>
    ''' <returns></returns>
    Public Property TempFolder As String

    ''' <summary>
    ''' 呼び出し元のウィンドウ
    ''' </summary>
    ''' <returns></returns>
    Public Property MWindow As MainWindow

    ''' <summary>
    ''' 選択されたKarte番号
    ''' </summary>
    ''' <returns></returns>
    Public Property KaruteNo As String

    ''' <summary>
    ''' 患者ID
    ''' </summary>
    ''' <returns></returns>
    Public Property ClinicId As String

#End Region

#Region "Preview"
    Public Sub Preview()
        Try
            If Not MWindow.NowKni Is Nothing Then
                Dim imageFile As String = Path.Combine(TempFolder, Now.ToString("yyyyMMddHHmmss") & ".jpg")
                Dim pdfnFile As String = Path.Combine(TempFolder, Now.ToString("yyyyMMddHHmmss") & ".pdf")
                MWindow.IC.Save(imageFile)

                Dim doc As New PDFDocument
                doc.SerialNumber = "YOUR-PDF4NET-SERIAL-NUMBER"
                Dim tfp As New PDFTextFormatOptions()
                tfp.BreakLongWords = True

                Using fs As FileStream = New FileStream(imageFile, FileMode.Open, FileAccess.Read)

                    '画像Streamから画像を読み込む
                    Dim im As System.Drawing.Bitmap
                    im = Bitmap.FromStream(fs)

                    ' Fixed-size notes become a single page sized by PrintSIze; a value outside
                    ' the listed cases leaves the new page at its default size.
                    If MWindow.NowKni.FixSizeFlg Then
                        doc.Pages.Add(New PDFPage())
                        Select Case MWindow.NowKni.PrintSIze
                            Case KNPrintSizeEnum.短冊
                                doc.Pages(doc.Pages.Count - 1).Size = PDFPageSize.A7
                            Case KNPrintSizeEnum.A6
                                doc.Pages(doc.Pages.Count - 1).Size = PDFPageSize.A6
                            Case KNPrintSizeEnum.A5
                                doc.Pages(doc.Pages.Count - 1).Size = PDFPageSize.A5
                            Case KNPrintSizeEnum.A4
                                doc.Pages(doc.Pages.Count - 1).Size = PDFPageSize.A4
                            Case KNPrintSizeEnum.A3
                                doc.Pages(doc.Pages.Count - 1).Size = PDFPageSize.A3
                        End Select
                        Dim canvas As PDFCanvas = doc.Pages(doc.Pages.Count - 1).Canvas
                        Dim imgx = New PDFImage(im)
                        ' The whole image is fitted to the page's full width and height with its
                        ' aspect ratio kept and no margin.
                        canvas.DrawImage(imgx, 0, 0, doc.Pages(doc.Pages.Count - 1).Width, doc.Pages(doc.Pages.Count - 1).Height, 0, PDFKeepAspectRatio.[Always])
                    Else

                        ' Otherwise the image is cut into horizontal strips, one per A4 page;
                        ' startH is the top row of the current strip in source pixels.
                        Dim startH As Integer = 0
                        Do
                            doc.Pages.Add(New PDFPage())
                            doc.Pages(doc.Pages.Count - 1).Size = PDFPageSize.A4

                            ' Strip height keeps the 555 by 800 ratio of the drawing box used
                            ' below, e.g. a width of 1110 gives strips 1600 pixels tall.
                            Dim w2 As Integer = im.Width * 800 / 555
                            Dim da As New Bitmap(im.Width, w2)
                            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(da)
                                '.NET Framework 1.1以降
                                g.DrawImage(im, New Rectangle(0, 0, da.Width, da.Height), New Rectangle(0, startH, da.Width, da.Height), GraphicsUnit.Pixel)
                            End Using

                            Dim canvas As PDFCanvas = doc.Pages(doc.Pages.Count - 1).Canvas
                            Dim imgd = New PDFImage(da)
                            ' Each strip goes into a 555 by 800 box offset 20 from the page's
                            ' top-left corner.
                            canvas.DrawImage(imgd, 20, 20, 555, 800, 0, PDFKeepAspectRatio.[Always])

                            ' The loop stops once a strip reaches the image bottom: a height of
                            ' 4000 with 1600-pixel strips starts strips at 0, 1600 and 3200,
                            ' giving three pages.
                            If im.Height <= startH + w2 Then Exit Do
                            startH = startH + w2
                        Loop
                    End If
                End Using
                doc.Save(pdfnFile)

                ' CmdPrint_Click prints whatever the viewer has loaded here.
                PdfV.LoadFile(pdfnFile)
            Else
                MessageBox.Show("印刷するノートを選択してください", "エラー", MessageBoxButton.OK, MessageBoxImage.Asterisk)
            End If
        Catch ex As Exception
            MessageBox.Show("エラーが発生し、画像化出来ませんでした。" & vbCrLf & ex.Message.ToString, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click
        Dim ps As New PrinterSetting
        ' The Finally restores the default printer even when printing throws, since SetTPPrinter
        ' has already changed it.
        ps.SetTPPrinter()
        Try
            PdfV.PrintWithDialog()
        Finally
            ps.SetDefPrinter()
        End Try
    End Sub

    Private Sub WinPrint_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' Errors from closing the viewer are ignored so they cannot stop the window from
            ' closing.
            PdfV.Close()
        Catch ex As Exception
        End Try
    End Sub


    Private Sub WinPrint_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Preview()
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

#End Region

End Class
