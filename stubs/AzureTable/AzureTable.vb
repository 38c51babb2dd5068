' Stand-in for the Azure Table service as the storage client of 2015 (WindowsAzure.Storage 5.0.0,
' used by part 003) speaks it. azurite, which holds the blobs, answers that client's table lookup
' GET Tables('name') as an entity query and its batch inserts without the entity, which the client
' cannot read. This small server keeps each table as a JSON file in a folder and answers the calls
' part 003 makes: create and look up a table, read one entity, batches of insert, replace and
' delete, and a query on one column. Start: mono AzureTable.exe http://127.0.0.1:10012/ <folder>
Imports System.Net
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Public Module AzureTable
    Private Folder As String

    Sub Main(ByVal args As String())
        Serve(args(0), args(1))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Listens on the prefix and keeps the tables in the folder, one request at a time.</summary>
    Public Function Serve(ByVal Prefix As String, ByVal TableFolder As String) As HttpListener
        Folder = TableFolder
        IO.Directory.CreateDirectory(Folder)
        Dim l As New HttpListener()
        l.Prefixes.Add(Prefix)
        l.Start()
        Dim t As New Threading.Thread(
            Sub()
                Do While l.IsListening
                    Dim c As HttpListenerContext
                    Try
                        c = l.GetContext()
                    Catch ex As Exception
                        Exit Do
                    End Try
                    Handle(c)
                Loop
            End Sub) With {.IsBackground = True}
        t.Start()
        Return l
    End Function

    Private Sub Handle(ByVal c As HttpListenerContext)
        Try
            Answer(c)
        Catch ex As Exception
            c.Response.StatusCode = 500
            c.Response.Close()
        End Try
    End Sub

    Private Sub Answer(ByVal c As HttpListenerContext)
        Dim req = c.Request
        Dim body As String
        Using r As New IO.StreamReader(req.InputStream)
            body = r.ReadToEnd()
        End Using
        Dim path As String = req.RawUrl.Split("?"c)(0)
        Dim account As String = path.Split("/"c)(1)
        Dim resource As String = Uri.UnescapeDataString(path.Substring(account.Length + 2))
        Dim base As String = req.Url.GetLeftPart(UriPartial.Authority) & "/" & account & "/"
        Dim status As Integer, headers As New Dictionary(Of String, String), text As String
        If resource = "$batch" Then
            Dim bb As String = "batchresponse_" & Guid.NewGuid.ToString
            text = Batch(body, base, bb)
            status = 202
            headers("Content-Type") = "multipart/mixed; boundary=" & bb
        Else
            Dim filter As String = req.QueryString("$filter")
            text = Run(req.HttpMethod, resource, body, req.Headers("If-Match"), req.Headers("Prefer"), filter, base, status, headers)
        End If
        c.Response.StatusCode = status
        c.Response.Headers("DataServiceVersion") = "3.0;"
        For Each h In headers
            If h.Key = "Content-Type" Then c.Response.ContentType = h.Value Else c.Response.Headers(h.Key) = h.Value
        Next
        Dim b As Byte() = System.Text.Encoding.UTF8.GetBytes(If(text, ""))
        c.Response.ContentLength64 = b.Length
        c.Response.OutputStream.Write(b, 0, b.Length)
        c.Response.Close()
    End Sub

    ''' <summary>
    ''' One operation on a table or an entity. Returns the body; status and headers go back ByRef.
    ''' </summary>
    Private Function Run(ByVal Method As String, ByVal Resource As String, ByVal Body As String, ByVal IfMatch As String, ByVal Prefer As String, ByVal Filter As String, ByVal Base As String, ByRef Status As Integer, ByVal Headers As Dictionary(Of String, String)) As String
        Const Json As String = "application/json;odata=minimalmetadata;streaming=true;charset=utf-8"
        Dim m = Regex.Match(Resource, "^(Tables|\w+)(?:\((?:'(.*)'|PartitionKey='(.*)',RowKey='(.*)')?\))?$")
        Dim table As String = m.Groups(1).Value
        Headers("Content-Type") = Json
        If table = "Tables" Then
            Dim name As String = If(m.Groups(2).Success, m.Groups(2).Value, CStr(JObject.Parse(If(Body = "", "{}", Body))("TableName")))
            Dim exists As Boolean = IO.File.Exists(TableFile(name))
            Dim t As New JObject From {{"odata.metadata", Base & "$metadata#Tables/@Element"}, {"TableName", name}}
            If Method = "GET" Then
                If exists Then Status = 200 : Return t.ToString
                Return Fail(Status, 404, "TableNotFound", "The table specified does not exist.")
            End If
            If exists Then Return Fail(Status, 409, "TableAlreadyExists", "The table specified already exists.")
            Save(name, New JArray)
            Status = 201
            Return t.ToString
        End If
        If Not IO.File.Exists(TableFile(table)) Then Return Fail(Status, 404, "TableNotFound", "The table specified does not exist.")
        Dim rows = JArray.Parse(IO.File.ReadAllText(TableFile(table)))
        If Method = "GET" AndAlso Not m.Groups(3).Success Then
            Dim q = Regex.Match(If(Filter, ""), "^\s*(\w+)\s+eq\s+'((?:[^']|'')*)'\s*$")
            Dim found As New JArray(rows.Where(Function(e) Filter Is Nothing OrElse (q.Success AndAlso CStr(e(q.Groups(1).Value)) = q.Groups(2).Value.Replace("''", "'"))))
            Status = 200
            Return New JObject From {{"odata.metadata", Base & "$metadata#" & table}, {"value", New JArray(found.Select(Function(e) Entry(Nothing, table, e)))}}.ToString
        End If
        Dim entity As JObject
        If Method = "POST" Then
            entity = JObject.Parse(Body)
        Else
            entity = New JObject From {{"PartitionKey", m.Groups(3).Value.Replace("''", "'")}, {"RowKey", m.Groups(4).Value.Replace("''", "'")}}
        End If
        Dim old As JObject = rows.Cast(Of JObject).FirstOrDefault(Function(e) CStr(e("PartitionKey")) = CStr(entity("PartitionKey")) AndAlso CStr(e("RowKey")) = CStr(entity("RowKey")))
        Select Case Method
            Case "GET"
                If old Is Nothing Then Return Fail(Status, 404, "ResourceNotFound", "The specified resource does not exist.")
                Status = 200
                Headers("ETag") = CStr(old("odata.etag"))
                Return Entry(Base, table, old).ToString
            Case "POST"
                If old IsNot Nothing Then Return Fail(Status, 409, "EntityAlreadyExists", "The specified entity already exists.")
                If Regex.IsMatch(CStr(entity("PartitionKey")) & CStr(entity("RowKey")), "[/\\#?\p{Cc}]") Then Return Fail(Status, 400, "InvalidInput", "One of the request inputs is not valid.")
            Case "PUT", "DELETE"
                If old Is Nothing Then Return Fail(Status, 404, "ResourceNotFound", "The specified resource does not exist.")
                If IfMatch <> "*" AndAlso IfMatch <> CStr(old("odata.etag")) Then Return Fail(Status, 412, "UpdateConditionNotSatisfied", "The update condition specified in the request was not satisfied.")
                rows.Remove(old)
                If Method = "PUT" Then
                    Dim keys As JObject = entity
                    entity = JObject.Parse(Body)
                    entity("PartitionKey") = keys("PartitionKey")
                    entity("RowKey") = keys("RowKey")
                End If
            Case Else
                Return Fail(Status, 501, "NotImplemented", Method)
        End Select
        If Method <> "DELETE" Then
            Dim stamp As String = Now.ToUniversalTime.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ")
            entity("Timestamp") = stamp
            entity("odata.etag") = "W/""datetime'" & Uri.EscapeDataString(stamp) & "'"""
            rows.Add(entity)
            Headers("ETag") = CStr(entity("odata.etag"))
        End If
        Save(table, rows)
        Status = 204
        If Method = "POST" AndAlso Prefer <> "return-no-content" Then
            Status = 201
            Return Entry(Base, table, entity).ToString
        End If
        Headers.Remove("Content-Type")
        Return ""
    End Function

    ''' <summary>
    ''' Runs the operations of a batch's change set in order; the first failure leaves every table
    ''' as it was and is the only answer, its message led by the operation's index.
    ''' </summary>
    Private Function Batch(ByVal Body As String, ByVal Base As String, ByVal Boundary As String) As String
        Body = Body.Replace(vbCrLf, vbLf)
        Dim cs As String = Regex.Match(Body, "boundary=(changeset_[^\s;]+)").Groups(1).Value
        Dim parts = Body.Split({"--" & cs}, StringSplitOptions.None).Skip(1).TakeWhile(Function(p) Not p.StartsWith("--")).ToArray
        Dim saved As New Dictionary(Of String, String)
        Dim answers As New List(Of String)
        For i = 0 To parts.Length - 1
            Dim http As String = parts(i).Substring(parts(i).IndexOf(vbLf & vbLf) + 2)
            Dim head As String = http.Split({vbLf & vbLf}, 2, StringSplitOptions.None)(0)
            Dim reqBody As String = If(http.Contains(vbLf & vbLf), http.Split({vbLf & vbLf}, 2, StringSplitOptions.None)(1).Trim, "")
            Dim lines = head.Split(vbLf(0))
            Dim first = lines(0).Split(" "c)
            Dim hs = lines.Skip(1).Where(Function(x) x.Contains(":")).ToDictionary(Function(x) x.Split(":"c)(0).Trim, Function(x) x.Substring(x.IndexOf(":") + 1).Trim, StringComparer.OrdinalIgnoreCase)
            Dim target As String = New Uri(first(1)).AbsolutePath
            Dim resource As String = Uri.UnescapeDataString(target.Substring(target.IndexOf("/", 1) + 1))
            Dim table As String = Regex.Match(resource, "^\w+").Value
            If Not saved.ContainsKey(table) AndAlso IO.File.Exists(TableFile(table)) Then saved(table) = IO.File.ReadAllText(TableFile(table))
            Dim status As Integer, headers As New Dictionary(Of String, String)
            Dim text As String = Run(first(0), resource, reqBody, If(hs.ContainsKey("If-Match"), hs("If-Match"), Nothing), If(hs.ContainsKey("Prefer"), hs("Prefer"), Nothing), Nothing, Base, status, headers)
            Dim answer As String = "HTTP/1.1 " & status & " " & CType(status, HttpStatusCode).ToString & vbCrLf & "DataServiceVersion: 3.0;" & vbCrLf &
                String.Concat(headers.Select(Function(h) h.Key & ": " & h.Value & vbCrLf)) & vbCrLf & text
            If status >= 400 Then
                For Each s In saved
                    IO.File.WriteAllText(TableFile(s.Key), s.Value)
                Next
                answers.Clear()
                answers.Add(answer.Replace("""value"":""", """value"":""" & i & ":"))
                Exit For
            End If
            answers.Add(answer)
        Next
        Dim cr As String = "changesetresponse_" & Guid.NewGuid.ToString
        Return "--" & Boundary & vbCrLf & "Content-Type: multipart/mixed; boundary=" & cr & vbCrLf & vbCrLf &
            String.Concat(answers.Select(Function(a) "--" & cr & vbCrLf & "Content-Type: application/http" & vbCrLf & "Content-Transfer-Encoding: binary" & vbCrLf & vbCrLf & a & vbCrLf)) &
            "--" & cr & "--" & vbCrLf & "--" & Boundary & "--" & vbCrLf
    End Function

    ''' <summary>An entity as the client reads it: its annotations first, then its properties.</summary>
    Private Function Entry(ByVal Base As String, ByVal Table As String, ByVal Entity As JObject) As JObject
        Dim e As New JObject
        If Base IsNot Nothing Then e("odata.metadata") = Base & "$metadata#" & Table & "/@Element"
        e("odata.etag") = Entity("odata.etag")
        For Each p In Entity.Properties.Where(Function(x) x.Name <> "odata.etag")
            e(p.Name) = p.Value
        Next
        Return e
    End Function

    Private Function Fail(ByRef Status As Integer, ByVal Code As Integer, ByVal ErrorCode As String, ByVal Message As String) As String
        Status = Code
        Return New JObject From {{"odata.error", New JObject From {{"code", ErrorCode}, {"message", New JObject From {{"lang", "en-US"}, {"value", Message}}}}}}.ToString(Newtonsoft.Json.Formatting.None)
    End Function

    Private Function TableFile(ByVal Name As String) As String
        Return IO.Path.Combine(Folder, Name.ToLowerInvariant & ".json")
    End Function

    Private Sub Save(ByVal Name As String, ByVal Rows As JArray)
        IO.File.WriteAllText(TableFile(Name), Rows.ToString)
    End Sub
End Module
