' Implements part of the main window: vertical drag and touch gestures that dock the sub tool
' panel, selection syncing for toggle buttons, a periodic auto-save, and a dialog launch. The
' mouse and touch handlers share SpCheckPoint, which the press or touch-down handler sets and the
' move handler reads and clears. A swipe therefore docks the panel at most once per press. The
' auto-save tick and the dialog both write shared state on IC, and the dialog's results are copied
' into it before the edit view is refreshed.
Imports System.Data.OleDb
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports PdfViewer
Imports System.Windows.Ink
Imports System.Windows.Input
Imports Microsoft.CognitiveServices.Speech
Imports Microsoft.CognitiveServices.Speech.Audio
Imports System.IO
Imports System.Media
Imports System.Windows.Automation.Peers

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub SpSubToolWindow_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles SpSubToolWindow.PreviewMouseDown
        '移動操作のスタート

        If e.LeftButton = Input.MouseButtonState.Pressed Then

            ' The position is relative to the panel itself, so later moves are compared in the
            ' same coordinates.
            SpCheckPoint = e.GetPosition(sender)


        End If
    End Sub

    Private Sub SpSubToolWindow_PreviewMouseMove(sender As Object, e As MouseEventArgs) Handles SpSubToolWindow.PreviewMouseMove
        'ドラグする

        If e.LeftButton = Input.MouseButtonState.Pressed Then

            ' SpCheckPoint is a Point, so Nothing means (0,0); a press exactly at the panel's
            ' top-left corner counts as no start point.
            If Not SpCheckPoint = Nothing Then
                Dim DragPoint = e.GetPosition(sender)

                ' A move upward of more than 15 units docks the panel at the top. For example, a
                ' press at Y=100 and a move to Y=80 gives 100-80=20.
                If SpCheckPoint.Y - DragPoint.Y > 15 Then
                    SpSubToolWindow.VerticalAlignment = VerticalAlignment.Top
                    ' Clearing the start point stops further docking until the next press.
                    SpCheckPoint = Nothing

                    e.Handled = True
                    Exit Sub
                End If

                ' A move downward of more than 15 units docks the panel at the bottom. For
                ' example, a press at Y=100 and a move to Y=120 gives -20.
                If SpCheckPoint.Y - DragPoint.Y < -15 Then
                    SpSubToolWindow.VerticalAlignment = VerticalAlignment.Bottom
                    SpCheckPoint = Nothing

                    e.Handled = True
                    Exit Sub
                End If

            End If
        End If
    End Sub

    Private Sub SpSubToolWindow_PreviewTouchDown(sender As Object, e As TouchEventArgs) Handles SpSubToolWindow.PreviewTouchDown
        Dim TP = e.GetTouchPoint(sender)
        SpCheckPoint = TP.Position
    End Sub

    ''' <summary>
    ''' Applies the same 15-unit rule as the mouse handler, using the start point stored on
    ''' touch-down.
    ''' </summary>
    Private Sub SpSubToolWindow_PreviewTouchMove(sender As Object, e As TouchEventArgs) Handles SpSubToolWindow.PreviewTouchMove
        If SpCheckPoint <> Nothing Then
            Dim TP = e.GetTouchPoint(sender)

            If SpCheckPoint.Y - TP.Position.Y > 15 Then
                SpSubToolWindow.VerticalAlignment = VerticalAlignment.Top
                SpCheckPoint = Nothing

                e.Handled = True
                Exit Sub
            End If

            If SpCheckPoint.Y - TP.Position.Y < -15 Then
                SpSubToolWindow.VerticalAlignment = VerticalAlignment.Bottom
                SpCheckPoint = Nothing

                e.Handled = True
                Exit Sub
            End If

        End If
    End Sub

    ''' <summary>
    ''' Checks every toggle button whose KNItem.No equals ID and unchecks all others. It looks at
    ''' direct children of SpPage and at buttons two StackPanel levels down. With the default ID of
    ''' 0, only buttons numbered 0 stay checked. Each button's DataContext must be a KNItem, or
    ''' DirectCast throws.
    ''' </summary>
    Private Sub ButtonCheckChange(Optional ByVal ID As Integer = 0)

        For Each OBJ In SpPage.Children
            If TypeOf OBJ Is ToggleButton Then
                Dim CMD = CType(OBJ, ToggleButton)

                If DirectCast(CMD.DataContext, KNItem).No = ID Then
                    CMD.IsChecked = True
                Else
                    CMD.IsChecked = False
                End If
            ElseIf TypeOf OBJ Is StackPanel Then

                Dim BC = CType(OBJ, StackPanel)

                For Each CN In BC.Children
                    If TypeOf CN Is StackPanel Then
                        Dim SP = CType(CN, StackPanel)

                        For Each ZN In SP.Children
                            If TypeOf ZN Is ToggleButton Then
                                Dim CMD = CType(ZN, ToggleButton)

                                If DirectCast(CMD.DataContext, KNItem).No = ID Then
                                    CMD.IsChecked = True
                                    ' Collapsed groups are revealed so that the checked button is
                                    ' visible.
                                    If SP.Visibility = Visibility.Collapsed Then SP.Visibility = Visibility.Visible
                                Else
                                    CMD.IsChecked = False
                                End If
                            End If
                        Next

                    End If
                Next

            End If

        Next

    End Sub

    Private Sub TimAutoSave_Tick(sender As Object, e As EventArgs) Handles TimAutoSave.Tick
        ' オートセーブ
        TimAutoSave.Stop()

        ' A save runs only when unsaved changes are flagged.
        If IC.DataChange = True Then
            WriteLog("自動保存開始")

            DataSaveSub(False)

        End If

        TimAutoSave.Start()
    End Sub

    Private Sub CmdShishiki_Click(sender As Object, e As RoutedEventArgs) Handles CmdShishiki.Click, CmdShishiki1.Click
        ' The dialog opens only when CheckKanjya returns True.
        If CheckKanjya() = True Then

            Dim W As New WinShiretsu

            W.FontSize = IC.FontSize
            W.gr = gr
            W.BS = BS
            W.KI = KI
            W.Owner = Me
            W.ShishikiFontSize = ShishikiFontSize

            If W.ShowDialog = True Then

                WriteLog("歯式入力")

                ' The results are copied back only on OK, so a cancelled dialog leaves IC
                ' unchanged.
                ShishikiFontSize = W.ShishikiFontSize

                IC.ImgFile = W.FileName
                IC.Shishiki = W.Shishiki

                ' The edit handler is called directly with CmdMove as the sender, and then
                ' FileMode is set.
                CmdEdit_Click(CmdMove, Nothing)
                IC.FileMode = True

            End If

        End If

    End Sub
End Class
