''' <summary>
''' タスクトレイのアイコン: the program's icon in the notification area, with its name as the tip,
''' the window's context menu on a right click, and balloon notices (a Windows Forms NotifyIcon
''' behind a WPF window).
''' </summary>
Namespace Global.NotifyIconEx
    Public Enum ToolTipIconEx
        None
        Info
        Warning
        [Error]
    End Enum

    Public Class NotifyIconEx
        Implements IDisposable

        Private ReadOnly Icon As New System.Windows.Forms.NotifyIcon

        ''' <summary>IconUri is a pack URI of an .ico resource; Menu opens on a right click.</summary>
        Public Sub New(IconUri As Uri, Text As String, Menu As System.Windows.Controls.ContextMenu)
            Using s As IO.Stream = System.Windows.Application.GetResourceStream(IconUri).Stream
                Icon.Icon = New System.Drawing.Icon(s)
            End Using
            Icon.Text = Text
            AddHandler Icon.MouseUp, Sub(sender, e)
                                         If e.Button = System.Windows.Forms.MouseButtons.Right Then Menu.IsOpen = True
                                     End Sub
            Icon.Visible = True
        End Sub

        Public Sub ShowBalloonTip(Timeout As Integer, Title As String, Text As String, IconEx As ToolTipIconEx)
            Icon.ShowBalloonTip(Timeout, Title, Text, CType(IconEx, System.Windows.Forms.ToolTipIcon))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Icon.Visible = False
            Icon.Dispose()
        End Sub
    End Class
End Namespace
