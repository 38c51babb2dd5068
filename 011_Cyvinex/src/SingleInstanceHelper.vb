Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' 多重起動チェック: the first instance of a program holds a loopback port made from the program's
''' and the user's name; a later instance hands its command line to it and is told to end.
''' </summary>
Namespace Global.SingleInstanceHelper
    Public Class SingleInstanceApp
        Public Shared ReadOnly Helper As New InstanceHelper
        Public Shared ReadOnly RemoteObject As New RemoteObject
    End Class

    Public Class InstanceHelper
        Private Listener As TcpListener
        Private First As Boolean?

        ''' <summary>False when the program already runs; its command line has then been handed on.</summary>
        Public ReadOnly Property IsFirstInstance As Boolean
            Get
                If First Is Nothing Then First = Check()
                Return First.Value
            End Get
        End Property

        Private Function Check() As Boolean
            Dim Name As String = Reflection.Assembly.GetEntryAssembly().GetName().Name.ToLowerInvariant & "|" & Environment.UserName
            Dim Port As Integer = 40000
            For Each c As Char In Name
                Port = (Port * 31 + AscW(c)) Mod 10000
            Next
            Port += 40000
            Try
                Listener = New TcpListener(IPAddress.Loopback, Port) With {.ExclusiveAddressUse = True}
                Listener.Start()
            Catch ex As SocketException
                Try
                    Using Client As New TcpClient("127.0.0.1", Port), w As New IO.StreamWriter(Client.GetStream)
                        w.Write(String.Join(vbLf, Environment.GetCommandLineArgs()))
                    End Using
                Catch ex2 As Exception
                End Try
                Return False
            End Try
            Dim t As New Threading.Thread(AddressOf Listen) With {.IsBackground = True}
            t.Start()
            Return True
        End Function

        Private Sub Listen()
            Do
                Using Client As TcpClient = Listener.AcceptTcpClient(), r As New IO.StreamReader(Client.GetStream)
                    SingleInstanceApp.RemoteObject.OnReceived(r.ReadToEnd.Split(ChrW(10)))
                End Using
            Loop
        End Sub

        ''' <summary>Brings the window to the front, restored if it was minimized.</summary>
        Public Sub WindowActivate(w As Window)
            If w.WindowState = WindowState.Minimized Then w.WindowState = WindowState.Normal
            w.Show()
            w.Activate()
        End Sub
    End Class

    ''' <summary>Raises Received, on a worker thread, with each later instance's command line.</summary>
    Public Class RemoteObject
        Public Class RemoteEventArgs
            Inherits EventArgs
            Public ReadOnly CommandArgs As String()
            Public Sub New(CommandArgs As String())
                Me.CommandArgs = CommandArgs
            End Sub
        End Class

        Public Event Received(sender As Object, e As RemoteEventArgs)

        Friend Sub OnReceived(CommandArgs As String())
            RaiseEvent Received(Me, New RemoteEventArgs(CommandArgs))
        End Sub
    End Class
End Namespace
