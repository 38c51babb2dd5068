' Stand-in for the Selvolia server, which answers the Pam link of the pocket chart program (036's
' WinNumPad through ClsSelvoliaPamLink) over TCP and is not to be had here. It speaks the link's
' frames on loopback: a 4-byte big-endian length of the whole frame, the type in byte 4 (&H11
' request, &H12 response, &HF2 error, &HFF close), three zero bytes, then the XML body, made even
' with a zero byte and written in Shift_JIS. It answers PamPatientInformationRequest from a file of
' patients:
'   <Patients><Patient no="12"><FullName>…</FullName><KanaFullName>…</KanaFullName>
'   <BirthDate>1980/04/01</BirthDate><Sex>M</Sex></Patient>…</Patients>
' Start: SelvoliaServer.exe <port> <patients file>   (listens on 127.0.0.1 until stopped)
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml

Module SelvoliaServer
    Private ReadOnly SJis As Encoding = Encoding.GetEncoding(932)
    Private PatientsFile As String

    Sub Main(args As String())
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: SelvoliaServer.exe <port> <patients file>")
            Environment.Exit(2)
        End If
        PatientsFile = IO.Path.GetFullPath(args(1))
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("Selvolia stand-in on 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(client))
        Loop
    End Sub

    ''' <summary>Answers each request of one connection until it sends Close or goes.</summary>
    Private Sub Serve(client As TcpClient)
        Try
            Using stream As NetworkStream = client.GetStream()
                Do
                    Dim type As Integer
                    Dim body As Byte() = ReadFrame(stream, type)
                    If body Is Nothing OrElse type = &HFF Then Exit Do
                    If type <> &H11 Then
                        WriteFrame(stream, &HF2, ErrorXml("E002", "要求ではありません"))
                        Continue Do
                    End If
                    Dim reply As Byte() = Answer(body, type)
                    WriteFrame(stream, type, reply)
                Loop
            End Using
        Catch ex As IO.IOException
        Finally
            client.Close()
        End Try
    End Sub

    ''' <summary>One frame's body (padding included) and type, or Nothing when the peer has gone.</summary>
    Private Function ReadFrame(stream As NetworkStream, ByRef type As Integer) As Byte()
        Dim head As Byte() = ReadExactly(stream, 8)
        If head Is Nothing Then Return Nothing
        Dim length As Integer = (CInt(head(0)) << 24) Or (CInt(head(1)) << 16) Or (CInt(head(2)) << 8) Or head(3)
        type = head(4)
        Return If(length > 8, ReadExactly(stream, length - 8), New Byte() {})
    End Function

    Private Function ReadExactly(stream As NetworkStream, count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim done As Integer = 0
        While done < count
            Dim n As Integer = stream.Read(buffer, done, count - done)
            If n = 0 Then Return Nothing
            done += n
        End While
        Return buffer
    End Function

    Private Sub WriteFrame(stream As NetworkStream, type As Integer, body As Byte())
        Dim padded As Integer = body.Length + (body.Length Mod 2)
        Dim frame(padded + 8 - 1) As Byte
        Dim length As Integer = frame.Length
        frame(0) = CByte((length >> 24) And &HFF)
        frame(1) = CByte((length >> 16) And &HFF)
        frame(2) = CByte((length >> 8) And &HFF)
        frame(3) = CByte(length And &HFF)
        frame(4) = CByte(type)
        Buffer.BlockCopy(body, 0, frame, 8, body.Length)
        stream.Write(frame, 0, frame.Length)
    End Sub

    ''' <summary>The reply to one request, with its frame type set in type.</summary>
    Private Function Answer(body As Byte(), ByRef type As Integer) As Byte()
        type = &HF2
        Dim request As New XmlDocument With {.XmlResolver = Nothing}
        Try
            Dim length As Integer = body.Length
            While length > 0 AndAlso body(length - 1) = 0
                length -= 1
            End While
            request.Load(New IO.MemoryStream(body, 0, length))
        Catch ex As XmlException
            Return ErrorXml("E001", "要求を読めません")
        End Try
        If request.DocumentElement.Name <> "PamPatientInformationRequest" Then
            Return ErrorXml("E003", request.DocumentElement.Name & " には応じられません")
        End If
        Dim number As String = request.SelectSingleNode("/*/PatientNo/@value")?.Value
        Dim patient As XmlElement = FindPatient(number)
        If patient Is Nothing Then Return ErrorXml("E004", "患者 " & number & " は登録されていません")

        type = &H12
        Dim reply As New XmlDocument
        reply.AppendChild(reply.CreateElement("PamPatientInformationResponse"))
        reply.DocumentElement.AppendChild(reply.ImportNode(patient, True))
        Return ToBytes(reply)
    End Function

    ''' <summary>The patient of the file whose number has the same value (zeros in front do not count).</summary>
    Private Function FindPatient(number As String) As XmlElement
        Dim wanted As Long
        If Not Long.TryParse(number, wanted) Then Return Nothing
        Dim patients As New XmlDocument
        patients.Load(PatientsFile)
        For Each p As XmlElement In patients.SelectNodes("/Patients/Patient")
            Dim no As Long
            If Long.TryParse(p.GetAttribute("no"), no) AndAlso no = wanted Then Return p
        Next
        Return Nothing
    End Function

    Private Function ErrorXml(code As String, message As String) As Byte()
        Dim doc As New XmlDocument
        Dim root As XmlElement = doc.CreateElement("ErrorResponse")
        doc.AppendChild(root)
        root.AppendChild(doc.CreateElement("MessageCode")).InnerText = code
        root.AppendChild(doc.CreateElement("Message")).InnerText = message
        Return ToBytes(doc)
    End Function

    Private Function ToBytes(doc As XmlDocument) As Byte()
        Using ms As New IO.MemoryStream
            Using w As XmlWriter = XmlWriter.Create(ms, New XmlWriterSettings With {.Encoding = SJis, .Indent = True})
                doc.Save(w)
            End Using
            Return ms.ToArray()
        End Using
    End Function
End Module
