Imports System.IO
Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics

''' <summary>
''' 印刷: the patient's sheet of the mouth-video service (clinic ID, karte number, name,
''' registration date and the explanation text that MWindow shows), previewed and printed.
''' </summary>
Partial Public Class WinPrint
    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public Property UI As UIHelper
    Public Property MWindow As MainWindow
    Public Property KaruteNo As Integer
    Public Property ClinicId As String

    ''' <summary>Makes the sheet as a PDF in the temporary folder and shows it.</summary>
    Public Sub Preview()
        Try
            Dim PdfFile As String = Path.Combine(Path.GetTempPath(), "TVM" & Now.ToString("yyyyMMddHHmmss") & ".pdf")
            TvmSheet.MakePdf(PdfFile, ClinicId, KaruteNo, MWindow.tKanjyaMei.Text, MWindow.tTorokubi.Text, MWindow.tSyosai.Text)
            PdfV.LoadFile(PdfFile)
        Catch ex As Exception
            MessageBox.Show("印刷データを作成できませんでした。" & vbCrLf & ex.Message, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click
        Dim ps As New PrinterSetting
        ps.SetTPPrinter()
        Try
            PdfV.PrintWithDialog()
        Finally
            ps.SetDefPrinter()
        End Try
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    Private Sub WinPrint_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            PdfV.Close()
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>The printed sheet, one A4 page (no window, so that it is made under Mono too).</summary>
Public Module TvmSheet
    Public Sub MakePdf(PdfFile As String, ClinicId As String, KaruteNo As Integer, Kanjya As String, Torokubi As String, Syosai As String)
        Using doc As New PDFDocument
            doc.Pages.Add(New PDFPage)
            Dim canvas As PDFCanvas = doc.Pages(0).Canvas
            Dim Black As New PDFBrush(New PDFRgbColor(0, 0, 0))
            canvas.DrawText("お口を録画", New Fonts.TrueTypeFont(New System.Drawing.Font("MS Gothic", 20), True, True), Black, 50, 50)
            Dim f As New Fonts.TrueTypeFont(New System.Drawing.Font("MS Gothic", 12), True, True)
            canvas.DrawText("クリニックID：" & ClinicId & vbLf & "カルテ番号：" & KaruteNo & vbLf & "患者：" & Kanjya & vbLf & Torokubi, f, Black, 50, 100)
            canvas.DrawTextBox(Syosai, f, Black, 50, 190, 495, 600, New Shapes.PDFTextFormatOptions With {.BreakLongWords = True})
            doc.Save(PdfFile)
        End Using
    End Sub
End Module
