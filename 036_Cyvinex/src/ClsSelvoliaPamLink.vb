' Sends and receives length-prefixed binary frames over a NetworkStream, and converts the request
' and response classes to and from XML for the frame body. Each frame is a 4-byte big-endian total
' length, then a 4-byte type field holding a one-byte code, then the body. A sender serializes an
' object with GetXmlString or GetXmlStringUTF and passes the bytes to SendMessage with a
' SendTypeEnum. A receiver gets the type and body from ReadMessage, decodes the body to a string
' and hands it to SetXmlToObj with the expected class. All methods are Shared and keep no state
' between calls.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Net.Sockets
Public Class ClsSelvoliaPamLink
#Region "電子カルテデータ連携"
    ''' <summary>
    ''' Picks the one-byte wire code that SendMessage writes: Request 0x11, Response 0x12, Error
    ''' 0xF2, Close 0xFF.
    ''' </summary>
    Public Enum SendTypeEnum
        Request '//1 データ要求
        Response '//2 データ要求返信
        [Error] '//3 エラー（データ実行失敗・またはエラーが発生した場合に送信）
        Close '//4 終了
    End Enum

    ''' <summary>
    ''' AllMessage is the whole frame including the 8-byte header, and Message is the body only.
    ''' Type is the second header field read as a little-endian integer, so it holds the raw wire
    ''' code (17 for a request, 255 for close), not a SendTypeEnum value.
    ''' </summary>
    Public Class ReadMessageItem
        Public Property Message As Byte()
        Public Property Type As Integer = 0
        Public Property AllMessage As Byte()
    End Class


    ''' <summary>
    ''' Blocks until one whole frame has been read. It first pulls exactly the 4 length bytes, then
    ''' asks only for the bytes still missing, at most 8193 per Read, so it never consumes bytes
    ''' beyond the frame's end. A dropped connection throws instead of returning Nothing.
    ''' </summary>
    Public Shared Function ReadMessage(ByRef objStm As NetworkStream) As ReadMessageItem
        Dim byteStx = New Byte(8192) {}
        Dim intLoopCnt As Integer = 0
        Dim intRecvLen As Integer = 0
        Dim mstream As New IO.MemoryStream
        Do
            Dim intWant As Integer
            ' The length prefix is big-endian and counts the whole frame, header included.
            ' Reversing puts it in the little-endian order BitConverter expects on usual hosts.
            ' Example: bytes 00 00 00 0E give 14, so after the first 4 bytes, 10 more are
            ' requested.
            If mstream.Length > 3 Then
                Dim lenbuf(3) As Byte
                System.Buffer.BlockCopy(mstream.GetBuffer, 0, lenbuf, 0, 4)
                Array.Reverse(lenbuf)
                intWant = Math.Min(byteStx.Length, BitConverter.ToInt32(lenbuf, 0) - CInt(mstream.Length))
            Else
                ' Until the prefix is complete, only the missing prefix bytes are requested, so a
                ' short read of 1 to 3 bytes gets topped up on the next pass.
                intWant = 4 - CInt(mstream.Length)
            End If
            intRecvLen = objStm.Read(byteStx, 0, intWant)
            If intRecvLen = 0 Then
                Throw New Exception("サーバとの通信が切断されました")
            End If
            mstream.Write(byteStx, 0, intRecvLen)
            intLoopCnt = 0

            If mstream.Length > 3 Then
                Dim headbuf(3) As Byte
                System.Buffer.BlockCopy(mstream.GetBuffer, 0, headbuf, 0, 4)
                Array.Reverse(headbuf)

                ' The loop ends once the buffered count reaches the declared length. Because
                ' intWant never exceeds the missing bytes, the buffer then holds exactly one
                ' frame.
                If BitConverter.ToInt32(headbuf, 0) <= mstream.Length Then
                    Exit Do
                End If
            End If
            intLoopCnt = intLoopCnt + 1
            System.Threading.Thread.Sleep(10)
            ' Each pass that still lacks a full frame sleeps 10 ms. The count restarts whenever
            ' bytes arrive, so only passes without new data count toward the limit.
            If intLoopCnt > 100 Then
                Throw New Exception("サーバータイムアウト")
            End If
        Loop
        ' GetBuffer exposes the stream's internal array, which can be longer than the data, so
        ' only intRecvLen bytes are carried over into a fresh array.
        byteStx = New Byte(Math.Max(8192, CInt(mstream.Length))) {}
        intRecvLen = mstream.Length
        '//取得データ移送
        System.Buffer.BlockCopy(mstream.GetBuffer, 0, byteStx, 0, intRecvLen)

        Try
            Dim sendByte As Byte() = New Byte(intRecvLen - 1) {}
            Dim ret = New ReadMessageItem
            System.Buffer.BlockCopy(byteStx, 0, sendByte, 0, intRecvLen)
            ret.AllMessage = sendByte
            Dim tyearray As Byte() = New Byte(3) {}
            ' Bytes 4 to 7 are read without reversal, unlike the length. This matches SendMessage,
            ' which writes the code's low byte at offset 4 and leaves bytes 5 to 7 zero.
            System.Buffer.BlockCopy(byteStx, 4, tyearray, 0, 4)
            ret.Type = BitConverter.ToInt32(tyearray, 0)
            ' Message gets intRecvLen - 8 elements and holds everything after the header. Reading
            ' stops at the declared length, so no bytes of a following frame are included. A frame
            ' under 8 bytes makes the copy throw, and Nothing is returned.
            ReDim ret.Message(intRecvLen - 9)
            System.Buffer.BlockCopy(byteStx, 8, ret.Message, 0, intRecvLen - 8)
            Return ret
        Catch ex As Exception
            GoTo ErrEnd
        End Try

ErrEnd:
        Return Nothing

    End Function


    Public Shared Function SendMessage(ByRef objStm2 As NetworkStream, ByVal SendType As SendTypeEnum, ByVal Honbun As Byte(), Optional ByVal CopyFlg As Boolean = False, Optional ByRef SendByte As Byte() = Nothing) As Boolean
        Dim sendLen As Integer
        Try
            Dim TypeByte As Byte() = Nothing
            Select Case SendType
                Case SendTypeEnum.Close
                    ' On usual little-endian hosts, element 0 of these bytes holds the whole code,
                    ' and only that byte is copied into the frame.
                    TypeByte = BitConverter.GetBytes(Convert.ToInt32("FF", 16))
                Case SendTypeEnum.Error
                    TypeByte = BitConverter.GetBytes(Convert.ToInt32("F2", 16))
                Case SendTypeEnum.Request
                    TypeByte = BitConverter.GetBytes(Convert.ToInt32("11", 16))
                Case SendTypeEnum.Response
                    TypeByte = BitConverter.GetBytes(Convert.ToInt32("12", 16))
            End Select


            ' A Nothing body produces an 8-byte, header-only frame.
            If Honbun Is Nothing Then
                sendLen = 8
            Else
                ' The body is padded to an even length. ReDim Preserve adds one zero byte in a new
                ' array bound to the local parameter, so the caller's array is untouched. Example:
                ' a 5-byte body becomes 6 bytes, giving a frame length of 14.
                If Honbun.Length Mod 2 = 1 Then
                    '奇数の場合１文字追加
                    ReDim Preserve Honbun(Honbun.Length)
                End If
                sendLen = (Honbun.Length) + 8
            End If
            ' The total length is written big-endian, the mirror of ReadMessage: 14 becomes 00 00
            ' 00 0E.
            Dim HeadByte As Byte() = BitConverter.GetBytes(sendLen)
            Array.Reverse(HeadByte)


            ' A new array starts zeroed, which keeps bytes 5 to 7 of the type field at zero.
            Dim sendData As Byte() = New Byte(sendLen - 1) {}

            System.Buffer.BlockCopy(HeadByte, 0, sendData, 0, 4)
            System.Buffer.BlockCopy(TypeByte, 0, sendData, 4, 1)
            If Honbun IsNot Nothing Then
                System.Buffer.BlockCopy(Honbun, 0, sendData, 8, Honbun.Length)
            End If
            ' When CopyFlg is set, the caller receives a copy of the exact frame that is written.
            If CopyFlg Then
                SendByte = sendData.ToArray
            End If
            objStm2.Write(sendData, 0, sendData.Length)
            SendMessage = True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each class is serialized with its own name as the root element, and XmlAttribute properties
    ''' become attributes. For example, this one yields a PamPatientInformationRequest root holding
    ''' a PatientNo element with a value attribute. The nested item classes are separate types in
    ''' each class, so changing one leaves the others alone.
    ''' </summary>
    Public Class PamPatientInformationRequest
        <XmlElement()> _
         Public Property PatientNo As PatientNoItem
        Public Class PatientNoItem
            <XmlAttribute()> _
            Public Property value As String
        End Class

    End Class
    Public Class PamPatientInformationResponse
        <XmlElement()> _
         Public Property Patient As PatientItem
        Public Class PatientItem
            <XmlAttribute()> _
            Public Property no As String
            <XmlElement()> _
             Public Property FullName As String
            <XmlElement()> _
             Public Property KanaFullName As String
            <XmlElement()> _
             Public Property BirthDate As String
            <XmlElement()> _
             Public Property Sex As String
        End Class
    End Class

    Public Class PamOralStateRequest
        <XmlElement()> _
         Public Property PatientNo As PatientNoItem
        <XmlElement()> _
         Public Property ClinicDate As ClinicDateItem
        Public Class PatientNoItem
            <XmlAttribute()> _
            Public Property value As String
        End Class
        Public Class ClinicDateItem
            <XmlAttribute()> _
            Public Property value As String
        End Class
    End Class
    Public Class PamOralStateResponse
        <XmlElement()> _
         Public Property Patient As PatientItem
        Public Class PatientItem
            <XmlAttribute()> _
            Public Property no As String
            <XmlElement()> _
             Public Property OralState As String
        End Class
    End Class

    Public Class PamInspectionDataRequest
        <XmlElement()> _
         Public Property PatientNo As PatientNoItem
        <XmlElement()> _
         Public Property ClinicDate As ClinicDateItem
        Public Class PatientNoItem
            <XmlAttribute()> _
            Public Property value As String
        End Class
        Public Class ClinicDateItem
            <XmlAttribute()> _
            Public Property value As String
        End Class
    End Class
    Public Class PamInspectionDataResponse
        <XmlElement()> _
         Public Property Patient As PatientItem
        Public Class PatientItem
            <XmlAttribute()> _
            Public Property no As String
            <XmlElement()> _
             Public Property InspectionData As InspectionDataItem
        End Class
    End Class
  Public Class PamPastInspectionDataRequest
        <XmlElement()> _
         Public Property PatientNo As PatientNoItem
        <XmlElement()> _
         Public Property ClinicDate As ClinicDateItem
        Public Class PatientNoItem
            <XmlAttribute()> _
            Public Property value As String
        End Class
        Public Class ClinicDateItem
            <XmlAttribute()> _
            Public Property value As String
        End Class
    End Class
    Public Class PamPastInspectionDataResponse
        <XmlElement()> _
         Public Property Patient As PatientItem
        Public Class PatientItem
            <XmlAttribute()> _
            Public Property no As String
            <XmlElement()> _
             Public Property InspectionData As InspectionDataItem
        End Class
    End Class

     Public Class PamInspectionDataUpdateRequest
        <XmlElement()> _
         Public Property Patient As PatientItem
        Public Class PatientItem
            <XmlAttribute()> _
            Public Property no As String
            <XmlElement()> _
             Public Property InspectionData As InspectionDataItem
        End Class
    End Class

     ''' <summary>
     ''' Having no properties, this serializes to an empty root element.
     ''' </summary>
     Public Class PamInspectionDataUpdateResponse
    End Class

    Public Class ErrorResponse
        <XmlElement()> _
         Public Property MessageCode As String
        <XmlElement()> _
         Public Property Message As String
    End Class
    ''' <summary>
    ''' Each list writes one element per item. Two Pocket entries give two PocketSave elements, each
    ''' with a point attribute and the value as text. The date and mode properties become attributes
    ''' on the enclosing element.
    ''' </summary>
    Public Class InspectionDataItem
        <XmlElement("PocketSave")> _
        Public Property Pocket As List(Of DataItem)
        <XmlElement("SyuketsuSave")> _
        Public Property Syuketsu As List(Of DataItem)
        <XmlElement("HainoSave")> _
        Public Property Haino As List(Of DataItem)
        <XmlElement("DoyoSave")> _
        Public Property Doyo As String
        <XmlElement("KensashiSave")> _
        Public Property Kensashi As String
        <XmlAttribute()> _
                Public Property [date] As String
        <XmlAttribute()> _
        Public Property mode As String

        Public Class DataItem
            <XmlAttribute()> _
            Public Property point As String
            <System.Xml.Serialization.XmlTextAttribute()> _
            Public Property value As String
            ''' <summary>
            ''' XmlSerializer needs a public parameterless constructor, which the two-argument one
            ''' would otherwise hide.
            ''' </summary>
            Public Sub New()
            End Sub

            Public Sub New(ByVal pos As String, ByVal v As String)
                Me.point = pos
                Me.value = v
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' オブジェクトをXML文字列に変換する
    ''' </summary>
    ''' <param name="ClassType">クラス型</param>
    ''' <param name="Obj">オブジェクト</param>
    Public Shared Function GetXmlString(ByVal Obj As Object, ByVal ClassType As Type) As Byte()
        ' Any failure returns Nothing. Passing that result to SendMessage would send a header-only
        ' frame.
        Try
            Dim XmlSerializ As XmlSerializer = New XmlSerializer(ClassType)
            Dim sw As New IO.MemoryStream
            ' The empty prefix and namespace pair stop the serializer from adding xsi and xsd
            ' namespace declarations to the root.
            Dim xns As XmlSerializerNamespaces = New XmlSerializerNamespaces
            xns.Add(String.Empty, String.Empty)
            ' The output uses code page 932, which the XML declaration names, and is indented.
            Using Writer As XmlTextWriter = New XmlTextWriter(sw, System.Text.Encoding.GetEncoding(932))
                Writer.Formatting = System.Xml.Formatting.Indented
                XmlSerializ.Serialize(Writer, Obj, xns)
            End Using
            ' ToArray still returns the content after disposing the writer has closed the
            ' MemoryStream.
            Return sw.ToArray
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' オブジェクトをXML文字列に変換する（UTF8Encoding）
    ''' </summary>
    ''' <param name="ClassType">クラス型</param>
    ''' <param name="Obj">オブジェクト</param>
    Public Shared Function GetXmlStringUTF(ByVal Obj As Object, ByVal ClassType As Type) As Byte()
        Try
            Dim XmlSerializ As XmlSerializer = New XmlSerializer(ClassType)
            Dim sw As New IO.MemoryStream
            Dim xns As XmlSerializerNamespaces = New XmlSerializerNamespaces
            xns.Add(String.Empty, String.Empty)
            ' This writes UTF-8 without a byte order mark and without indentation.
            Using Writer As XmlTextWriter = New XmlTextWriter(sw, New UTF8Encoding(False))
                XmlSerializ.Serialize(Writer, Obj, xns)
            End Using
            Return sw.ToArray
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' XML文字列をオブジェクトに変換する
    ''' </summary>
    ''' <param name="ClassType">クラス型</param>
    ''' <param name="XML">XML文字列</param>
    ''' <returns>Objectにあるのでキャストしてください</returns>
    Public Shared Function SetXmlToObj(ByVal XML As String, ByVal ClassType As Type) As Object
        Try
            Dim XmlSerializ As XmlSerializer = New XmlSerializer(ClassType)
            Using Reader As IO.StringReader = New IO.StringReader(XML)
                Dim xmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument
                ' With no resolver, external references such as a DTD are not fetched while
                ' loading.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.PreserveWhitespace = True

                xmlDoc.Load(Reader)
                Dim deserializedObject As Object
                ' Deserialization starts at the root element. If its name does not match
                ' ClassType's root, Deserialize throws and Nothing is returned.
                Using nodeReader As System.Xml.XmlNodeReader = New System.Xml.XmlNodeReader(xmlDoc.DocumentElement)

                    deserializedObject = XmlSerializ.Deserialize(nodeReader)
                    nodeReader.Close()
                End Using
                xmlDoc = Nothing
                Return deserializedObject
            End Using
        Catch ex As Exception
            ' Malformed XML or a type mismatch returns Nothing, so callers must check the result
            ' before casting.
            Return Nothing
        End Try
    End Function

#End Region
    ''' <summary>
    ''' 指定した文字数区切り改行コードを追加する
    ''' </summary>
    ''' <param name="self">処理対象文字列</param>
    ''' <param name="count">カウント</param>
    ''' <returns>変換した文字列</returns>
    Public Shared Function SubstringAtCount(ByVal self As String, ByVal count As Integer) As String
        Dim tmp As List(Of String) = New List(Of String)
        ' Example: "ABCDEFG" with count 3 runs Ceiling(7/3) = 3 passes, giving ABC, DEF and G. An
        ' empty string gives no pieces and an empty result. count must be positive: zero makes the
        ' bound infinite or NaN, and converting it for the loop throws.
        For i As Integer = 0 To Math.Ceiling(self.Length / count) - 1
            Dim S As Integer
            S = count * i
            If self.Length <= S Then
                Exit For
            End If
            If self.Length < S + count Then
                tmp.Add(self.Substring(S))
            Else
                tmp.Add(self.Substring(S, count))
            End If
        Next
        Dim ret As System.Text.StringBuilder = New StringBuilder
        ' Every piece is followed by a CRLF, including the last, so the example returns ABC, DEF
        ' and G, each on its own line, with a trailing line break.
        For Each Str As String In tmp
            ret.Append(Str)
            ret.Append(vbNewLine)
        Next

        Return ret.ToString
    End Function
End Class
