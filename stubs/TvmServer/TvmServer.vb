' Stand-in for the TVM web service ("お口を録画": a patient records a video of the mouth with a
' phone app, and the clinic's TvmRelay, part 015, fetches it), reached at the address that HKLM
' Software\Cyvinex\DE TvmUrl gives. A small HTTP service on this machine that answers the calls
' TvmRelay makes, JSON posted under its address: TPLogin, TPCheck, TPSend, TPGetList, TPComplete,
' and the download of a video (GET video/...). The clinics are listed in its settings file
' (TvmServer.xml); a patient's registration is <folder>\<clinic ID>\<karte no.>\Patient.json, and
' the recordings that the phone app sends are the .mp4 files beside it (here they are copied in by
' hand); a completed one is moved into Done\ there. Start: mono TvmServer.exe [settings file].
Imports System.IO
Imports System.Net
Imports System.Xml.Serialization
Imports Newtonsoft.Json.Linq

Public Class TvmSetting
    <XmlElement> Public Property Url As String
    <XmlElement> Public Property Folder As String
    <XmlElement("Clinic")> Public Property Clinics As New List(Of TvmClinic)
End Class

Public Class TvmClinic
    <XmlAttribute> Public Property PID As String
    <XmlAttribute> Public Property Pass As String
    <XmlAttribute> Public Property CID As Integer
End Class

Public Module TvmServer
    Sub Main(ByVal args As String())
        Dim l As HttpListener = Start(If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TvmServer.xml")))
        Console.WriteLine("TvmServer: " & l.Prefixes.First)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Starts answering at the address that the settings file names.</summary>
    Public Function Start(ByVal SettingFile As String) As HttpListener
        Dim s As TvmSetting
        Using r As New StreamReader(SettingFile)
            s = CType(New XmlSerializer(GetType(TvmSetting)).Deserialize(r), TvmSetting)
        End Using
        s.Folder = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(SettingFile)), s.Folder)
        Dim l As New HttpListener
        l.Prefixes.Add(s.Url)
        l.Start()
        Dim t As New Threading.Thread(Sub() Serve(l, s)) With {.IsBackground = True}
        t.Start()
        Return l
    End Function

    Private Sub Serve(l As HttpListener, s As TvmSetting)
        Do
            Dim c As HttpListenerContext
            Try
                c = l.GetContext()
            Catch ex As Exception
                Exit Do
            End Try
            Try
                Answer(c, s)
            Catch ex As Exception
                c.Response.StatusCode = 500
            End Try
            c.Response.Close()
        Loop
    End Sub

    Private Sub Answer(c As HttpListenerContext, s As TvmSetting)
        Dim Name As String = Uri.UnescapeDataString(c.Request.Url.AbsolutePath.Substring(New Uri(s.Url).AbsolutePath.Length))
        If c.Request.HttpMethod = "GET" AndAlso Name.StartsWith("video/") Then
            Dim f As String = Path.Combine(s.Folder, Name.Substring(6))
            If Not File.Exists(f) Then
                c.Response.StatusCode = 404
                Return
            End If
            c.Response.ContentType = "video/mp4"
            Using fs As FileStream = File.OpenRead(f)
                fs.CopyTo(c.Response.OutputStream)
            End Using
            Return
        End If

        Dim rq As JObject
        Using r As New StreamReader(c.Request.InputStream)
            rq = JObject.Parse(r.ReadToEnd)
        End Using
        Dim rt As New JObject From {{"CID", 0}, {"HasError", 0}, {"Int1", 0}}
        Dim cl As TvmClinic = s.Clinics.FirstOrDefault(Function(x) x.PID = rq.Value(Of String)("PID") AndAlso x.Pass = rq.Value(Of String)("Pass"))
        If cl Is Nothing OrElse (Name <> "TPLogin" AndAlso rq.Value(Of Integer)("CID") <> cl.CID) Then
            rt("HasError") = 1
            rt("LastError") = "認証できません"
        Else
            Dim Clinic As String = Path.Combine(s.Folder, cl.CID.ToString)
            Dim Patient As String = Path.Combine(Clinic, If(rq.Value(Of String)("KaruteNo"), ""), "Patient.json")
            Select Case Name
                Case "TPLogin"
                    rt("CID") = cl.CID
                Case "TPCheck"
                    If File.Exists(Patient) Then
                        Dim p As JObject = JObject.Parse(File.ReadAllText(Patient))
                        rt("Int1") = 1
                        rt("Str1") = p("SyosaiText")
                        rt("Str2") = p("Registered")
                    End If
                Case "TPSend"
                    If rq.Value(Of Integer)("DeleteFlg") = 1 Then
                        File.Delete(Patient)
                    Else
                        Directory.CreateDirectory(Path.GetDirectoryName(Patient))
                        rq.Remove("Pass")
                        rq("Registered") = Today.ToString("yyyy/MM/dd")
                        File.WriteAllText(Patient, rq.ToString)
                    End If
                Case "TPGetList"
                    ' The session is the patient's registration (its karte no.), the video its file name.
                    Dim List As New JArray
                    For Each f As String In If(Directory.Exists(Clinic), Directory.GetFiles(Clinic, "*.mp4", SearchOption.AllDirectories), {})
                        Dim Karute As String = Path.GetFileName(Path.GetDirectoryName(f))
                        If Karute = "Done" Then Continue For
                        List.Add(New JObject From {{"KARUTE_NO", Karute}, {"SESSION_ID", Karute}, {"VIDEO_ID", Path.GetFileNameWithoutExtension(f)},
                                                   {"VIDEO_URL", New Uri(New Uri(s.Url), "video/" & cl.CID & "/" & Karute & "/" & Path.GetFileName(f)).ToString},
                                                   {"TOROKUBI", File.GetLastWriteTime(f)}})
                    Next
                    rt("DataList") = List
                Case "TPComplete"
                    Dim f As String = Path.Combine(Clinic, If(rq.Value(Of String)("SeddionId"), ""), rq.Value(Of String)("VideoId") & ".mp4")
                    If File.Exists(f) Then
                        Directory.CreateDirectory(Path.Combine(Path.GetDirectoryName(f), "Done"))
                        File.Move(f, Path.Combine(Path.GetDirectoryName(f), "Done", Path.GetFileName(f)))
                    Else
                        rt("HasError") = 1
                        rt("LastError") = "ビデオがありません"
                    End If
                Case Else
                    c.Response.StatusCode = 404
                    Return
            End Select
        End If
        Dim b As Byte() = Text.Encoding.UTF8.GetBytes(rt.ToString)
        c.Response.ContentType = "application/json; charset=utf-8"
        c.Response.OutputStream.Write(b, 0, b.Length)
    End Sub
End Module
