Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Xunit

Public Class PocketTests

    ''' <summary>
    ''' WinNumPad's exchange with the Selvolia server: the request goes out as a frame of type &amp;H11,
    ''' the answer comes back as &amp;H12 in Shift_JIS and is read back as WinNumPad reads it.
    ''' </summary>
    <Fact>
    Public Sub PatientRequestAndAnswerTravelInTheLinkFrames()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Using client As New TcpClient()
            client.Connect(IPAddress.Loopback, CType(listener.LocalEndpoint, IPEndPoint).Port)
            Using server As TcpClient = listener.AcceptTcpClient()
                Dim rq As New ClsSelvoliaPamLink.PamPatientInformationRequest With {.PatientNo = New ClsSelvoliaPamLink.PamPatientInformationRequest.PatientNoItem With {.value = "0000000012"}}
                Dim sent As Byte() = Nothing
                Assert.True(ClsSelvoliaPamLink.SendMessage(client.GetStream, ClsSelvoliaPamLink.SendTypeEnum.Request, ClsSelvoliaPamLink.GetXmlString(rq, rq.GetType), True, sent))
                Assert.Equal(0, sent.Length Mod 2)
                Assert.Equal({0, 0, CByte(sent.Length >> 8), CByte(sent.Length And &HFF), &H11, 0, 0, 0}, sent.Take(8).ToArray)

                Dim got As ClsSelvoliaPamLink.ReadMessageItem = ClsSelvoliaPamLink.ReadMessage(server.GetStream)
                Assert.Equal(&H11, got.Type)
                Dim asked = CType(ClsSelvoliaPamLink.SetXmlToObj(Encoding.GetEncoding(932).GetString(got.Message), GetType(ClsSelvoliaPamLink.PamPatientInformationRequest)), ClsSelvoliaPamLink.PamPatientInformationRequest)
                Assert.Equal("0000000012", asked.PatientNo.value)

                Dim answer As New ClsSelvoliaPamLink.PamPatientInformationResponse With {.Patient = New ClsSelvoliaPamLink.PamPatientInformationResponse.PatientItem With {.no = "12", .FullName = "山田 花子", .BirthDate = "1980/04/01", .Sex = "F"}}
                ClsSelvoliaPamLink.SendMessage(server.GetStream, ClsSelvoliaPamLink.SendTypeEnum.Response, ClsSelvoliaPamLink.GetXmlString(answer, answer.GetType))

                Dim msg As ClsSelvoliaPamLink.ReadMessageItem = ClsSelvoliaPamLink.ReadMessage(client.GetStream)
                Assert.Equal(&H12, msg.Type)
                Dim pt = CType(ClsSelvoliaPamLink.SetXmlToObj(Encoding.GetEncoding(932).GetString(msg.Message), GetType(ClsSelvoliaPamLink.PamPatientInformationResponse)), ClsSelvoliaPamLink.PamPatientInformationResponse)
                Assert.Equal("山田 花子", pt.Patient.FullName)
                Assert.Equal("1980/04/01", pt.Patient.BirthDate)
            End Using
        End Using
        listener.Stop()
    End Sub

    ''' <summary>
    ''' An answer and the close that follows it at once are read as two frames.
    ''' </summary>
    <Fact>
    Public Sub FramesSentBackToBackAreReadOneByOne()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Using client As New TcpClient()
            client.Connect(IPAddress.Loopback, CType(listener.LocalEndpoint, IPEndPoint).Port)
            client.ReceiveTimeout = 5000
            Using server As TcpClient = listener.AcceptTcpClient()
                Assert.True(ClsSelvoliaPamLink.SendMessage(server.GetStream, ClsSelvoliaPamLink.SendTypeEnum.Response, New Byte() {1, 2}))
                Assert.True(ClsSelvoliaPamLink.SendMessage(server.GetStream, ClsSelvoliaPamLink.SendTypeEnum.Close, Nothing))
                Assert.Equal(New Byte() {1, 2}, ClsSelvoliaPamLink.ReadMessage(client.GetStream).Message)
                Assert.Equal(&HFF, ClsSelvoliaPamLink.ReadMessage(client.GetStream).Type)
            End Using
        End Using
        listener.Stop()
    End Sub

    ''' <summary>
    ''' Clear (AllFlg False) takes the cached chart images of the day and keeps the record's own files;
    ''' AllFlg True takes those too. Another day's images stay.
    ''' </summary>
    <Fact>
    Public Sub PocketImageDeleteTakesTheDaysCachedImages()
        Using base As New TestBase()
            Dim gr As New GlobalRegistry(False, True)
            Dim cp As String = Path.Combine(gr.GetPatientFolder("12"), "CP")
            Directory.CreateDirectory(cp)
            Dim cached = {"POCKET20240501_1.jpg", "POCKET20240501_3.jpg", "POCKET20240501_12.jpg", "FURC20240501_2.jpg", "AL20240501_6.jpg"}
            Dim record = {"POCKET20240501.xml", "POCKET20240501.jpg", "POCKET20240501_4.jpg", "POCKET20240501_4.xml"}
            For Each f In cached.Concat(record).Concat({"POCKET20240502_1.jpg"})
                File.WriteAllText(Path.Combine(cp, f), "")
            Next

            Assert.True(PocketImageDelete.Delete(gr, "12", #5/1/2024#, False))
            Assert.Equal(record.Concat({"POCKET20240502_1.jpg"}).OrderBy(Function(f) f), Directory.GetFiles(cp).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))

            PocketImageDelete.Delete(gr, "12", #5/1/2024#, True)
            Assert.Equal({"POCKET20240502_1.jpg"}, Directory.GetFiles(cp).Select(Function(f) Path.GetFileName(f)))
        End Using
    End Sub
End Class
