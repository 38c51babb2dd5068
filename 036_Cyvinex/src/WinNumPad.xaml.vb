' Looks up a patient on a Selvolia server from a number typed on an on-screen numeric pad,
' returning it through the Kanjya property with DialogResult set to True. Digit buttons append to
' tKarute. The Enter button or key calls Search, which connects over TCP to SelvoliaIP and
' SelvoliaPort, sends a zero-padded request through ClsSelvoliaPamLink and decodes the reply. A
' response builds a new KanjyaItem. An error reply or any exception is shown in a message box, and
' the dialog stays open. SelvoliaIP, SelvoliaPort and gr, which is used for the age, must be set
' before a search.
Imports System.Xml.Serialization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

' In a namespace of its own: UIHelper (011) has a WinNumPad too, and Pocket.exe uses both.
Namespace Selvolia
Public Class WinNumPad

    ''' <summary>
    ''' Kanjya is replaced by a new item only on a successful response, so it is the dialog's
    ''' output.
    ''' </summary>
    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public Property Kanjya As KanjyaItem

    Public Property SelvoliaIP As String
    Public Property SelvoliaPort As Integer

    Private Sub B_Click(sender As Object, e As RoutedEventArgs) Handles _
    B0.Click, B1.Click, B2.Click, B3.Click, B4.Click, B5.Click, B6.Click, _
    B7.Click, B8.Click, B9.Click
        ' Each digit button's Tag holds the character it appends, so one handler serves all ten
        ' buttons.
        tKarute.Text &= CStr(CType(sender, Button).Tag)
        LblError.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub BS_Click(sender As Object, e As RoutedEventArgs) Handles CmdBS.Click
        If tKarute.Text = "" Then Return
        ' A single remaining character is cleared on its own path, which returns before LblError
        ' is hidden.
        If tKarute.Text.Length = 1 Then
            tKarute.Text = ""
            Return
        End If
        tKarute.Text = tKarute.Text.Substring(0, tKarute.Text.Length - 1)
        LblError.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub BE_Click(sender As Object, e As RoutedEventArgs) Handles CmdEnter.Click
        Search()
    End Sub

    Private Sub Search()
        If tKarute.Text = "" Then Return
        ' Non-numeric input never opens a connection.
        If IsNumeric(tKarute.Text) Then
            Try
                Using client As New System.Net.Sockets.TcpClient()
                    client.Connect(SelvoliaIP, SelvoliaPort)
                    Using client.GetStream
                        Dim rq As New ClsSelvoliaPamLink.PamPatientInformationRequest()
                        rq.PatientNo = New ClsSelvoliaPamLink.PamPatientInformationRequest.PatientNoItem()
                        ' The text is formatted as ten digits, so 42 is sent as 0000000042. A
                        ' value too large for Long makes CLng throw, and the Catch below reports
                        ' it.
                        rq.PatientNo.value = String.Format("{0:D10}", CLng(tKarute.Text))

                        Dim sData() As Byte = ClsSelvoliaPamLink.GetXmlString(rq, GetType(ClsSelvoliaPamLink.PamPatientInformationRequest))
                        ' A failed send returns at once, and the Using blocks still dispose the
                        ' stream and client.
                        If ClsSelvoliaPamLink.SendMessage(client.GetStream, ClsSelvoliaPamLink.SendTypeEnum.Request, sData, False, Nothing) = False Then
                            Return
                        End If

                        Dim msg As ClsSelvoliaPamLink.ReadMessageItem = ClsSelvoliaPamLink.ReadMessage(client.GetStream)
                        If msg IsNot Nothing Then
                            ' The payload is decoded with code page 932 (Shift_JIS) before being
                            ' parsed as XML.
                            Dim strMsg As String = System.Text.Encoding.GetEncoding(932).GetString(msg.Message)
                            ' Reply types other than &H12 and &HF2 only lead to the Close message
                            ' below.
                            If msg.Type = &H12 Then ' Response
                                Dim pt As ClsSelvoliaPamLink.PamPatientInformationResponse = _
                                    CType(ClsSelvoliaPamLink.SetXmlToObj(strMsg, GetType(ClsSelvoliaPamLink.PamPatientInformationResponse)), ClsSelvoliaPamLink.PamPatientInformationResponse)
                                Kanjya = New KanjyaItem
                                Kanjya.KaruteNo = pt.Patient.no
                                Kanjya.KanjyaMei = pt.Patient.FullName
                                ' Any Sex value other than "M" is mapped to women.
                                If pt.Patient.Sex = "M" Then
                                    Kanjya.Sex = SexEnum.Men
                                    Kanjya.SexName = "男性"
                                Else
                                    Kanjya.Sex = SexEnum.Women
                                    Kanjya.SexName = "女性"
                                End If
                                ' CDate throws on a birth date it cannot parse, which sends
                                ' control to the Catch with Kanjya already replaced but
                                ' DialogResult not set.
                                Kanjya.Tanjyobi = CDate(pt.Patient.BirthDate)
                                Kanjya.Nenrei = gr.GetAge(Kanjya.Tanjyobi)

                                ClsSelvoliaPamLink.SendMessage(client.GetStream, ClsSelvoliaPamLink.SendTypeEnum.Close, Nothing, False, Nothing)

                                ' Setting DialogResult closes a window shown with ShowDialog and
                                ' makes ShowDialog return True.
                                Me.DialogResult = True
                            ElseIf msg.Type = &HF2 Then ' Error
                                Dim er As ClsSelvoliaPamLink.ErrorResponse = _
                                    CType(ClsSelvoliaPamLink.SetXmlToObj(strMsg, GetType(ClsSelvoliaPamLink.ErrorResponse)), ClsSelvoliaPamLink.ErrorResponse)
                                MessageBox.Show(er.Message, er.MessageCode)
                            End If
                            ClsSelvoliaPamLink.SendMessage(client.GetStream, ClsSelvoliaPamLink.SendTypeEnum.Close, Nothing, False, Nothing)
                        End If
                    End Using
                    client.Close()
                End Using
            Catch ex As Exception
                MessageBox.Show("サーバからデータ取得中にエラーが発生しました" & vbCrLf & ex.Message.ToString(), "ペリオスタジオ例外エラー")
            End Try
        Else
            MessageBox.Show("カルテ番号は数字検索です", "", MessageBoxButton.OK)
        End If
    End Sub

    ''' <summary>
    ''' Enter searches and Delete clears the whole number, alongside the on-screen buttons.
    ''' </summary>
    Private Sub NumPad_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Enter Then
            Search()
        ElseIf e.Key = Key.Delete Then
            tKarute.Text = ""
        End If
    End Sub

    Private Sub NumPad_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.tKarute.Focus()
    End Sub

    Private Sub CmdClear_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles CmdClear.Click
        tKarute.Text = ""
        tKarute.Focus()
    End Sub

End Class
End Namespace
