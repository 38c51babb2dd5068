' Shows a bitmap preview and records which of three buttons the user chose. Each button handler
' sets Result before setting DialogResult, which closes the window, so callers should read Result.
Imports System.Windows.Media.Imaging

Public Class PictureSaveDialog

    Enum DialogResultEnum
        Yes
        No
        Cancel
    End Enum
    ''' <summary>
    ''' Defaults to Cancel, so closing the window without pressing a button still reports Cancel.
    ''' </summary>
    Public Property Result As DialogResultEnum = DialogResultEnum.Cancel
    Sub New(ByVal Bmp As BitmapImage)
        InitializeComponent()
        Me.Img.Source = Bmp
        Me.Img.Stretch = System.Windows.Media.Stretch.Uniform
    End Sub
    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdCancel.Click
        Result = DialogResultEnum.Cancel
        ' ShowDialog returns True even for Cancel, so it cannot tell the buttons apart.
        Me.DialogResult = True
    End Sub

    Private Sub CmdYes_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdYes.Click
        Result = DialogResultEnum.Yes
        Me.DialogResult = True
    End Sub

    Private Sub CmdNo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdNo.Click
        Result = DialogResultEnum.No
        Me.DialogResult = True
    End Sub
End Class
