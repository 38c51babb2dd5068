' Shows the PDF whose path is passed to the constructor and offers printing and closing. The path
' is held until Loaded fires, and only then is it opened in PdfV. On closing, every file directly
' inside the Picture folder under the user's Documents folder is deleted, and then the viewer is
' closed.
Imports System.IO
Imports System.Windows

''' <summary>
''' WinPrintPDF.xaml の相互作用ロジック
''' </summary>
Partial Public Class WinPrintPDF
    Inherits Window
    ''' <summary>
    ''' Set once by the constructor and read only in the Loaded handler.
    ''' </summary>
    Private _FileName As String
    Public Property gr As GlobalRegistry
    Public Sub New(ByVal FileName As String)
        InitializeComponent()

        _FileName = FileName
    End Sub
    '-------------------------------------------------------------------------------
    '	印刷ボタンクリックイベント
    '-------------------------------------------------------------------------------
    Private Sub CmdPrint_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CmdPrint.Click
        ' Unlike WinChartPrint, no check is made that a file is loaded before the print dialog
        ' opens.
        Dim ps As New PrinterSetting()
        ' SetTPPrinter runs before the dialog and SetDefPrinter after it returns or fails.
        ps.SetTPPrinter()
        Try
            PdfV.PrintWithDialog()
        Finally
            ps.SetDefPrinter()
        End Try
    End Sub
    '-------------------------------------------------------------------------------
    '   画面クローズ
    '-------------------------------------------------------------------------------
    Private Sub WinPrint_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' If the folder does not exist, nothing is deleted. Subfolders are not touched, and a
            ' file that fails to delete is skipped so the rest are still removed.
            Dim DirPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Tatsujin6\Picture")
            Dim DirInfo As New DirectoryInfo(DirPath)
            If DirInfo.Exists = True Then
                For Each Finfo As FileInfo In DirInfo.GetFiles()
                    Try
                        Finfo.Delete()
                    Catch ex As Exception

                    End Try
                Next Finfo
            End If
            ' This call is in the same Try block as the cleanup, so an exception while listing the
            ' folder goes to the outer Catch before this line runs.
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
    Private Sub WinPrint_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        PdfV.LoadFile(_FileName)
    End Sub
End Class
