Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Formatting

' The request and answer records of the TVM web API.
Public Class ReturnData
    Public Property CID As Integer
    Public Property DataList As List(Of DataItem)
    Public Property HasError As Integer
    Public Property LastError As String
    Public Property URL As String
    Public Property Int1 As Integer
    Public Property Int2 As Integer
    Public Property Str1 As String
    Public Property Str2 As String

End Class

Public Class DataItem
    Public Property KARUTE_NO As String
    Public Property SESSION_ID As String
    Public Property VIDEO_ID As String
    Public Property VIDEO_URL As String
    Public Property TOROKUBI As Date
End Class

Public Class RequesutData
    Public Property PID As String
    Public Property CID As Integer
    Public Property Pass As String
    Public Property KaruteNo As String
    Public Property KanjyaMei As String
    Public Property Tanjyobi As String
    Public Property SyosaiText As String
    Public Property DeleteFlg As Integer
    Public Property VideoId As String
    Public Property SeddionId As String
    Public Property Torokubi As Date
End Class

''' <summary>
''' TvmRelay's calls of the TVM web API and the saving of a received video into the patient's
''' folder: the window's work that needs no window (MainWindow shows the results).
''' </summary>
Public Class TvmClient
    Public Property Client As HttpClient = New HttpClient
    Public Property Client2 As HttpClient = New HttpClient
    Private gr As GlobalRegistry

    Public Sub New(gr As GlobalRegistry)
        Me.gr = gr
    End Sub

    ''' <summary>
    ''' Posts ld as JSON to Url, resolved against Client.BaseAddress. A non-success status gives a
    ''' fresh ReturnData (CID 0, HasError 0, Int1 0, DataList Nothing); a failed call throws.
    ''' </summary>
    Public Async Function GetItem(ByVal Url As String, ld As RequesutData) As Task(Of ReturnData)
        Dim response As HttpResponseMessage = Await Client.PostAsJsonAsync(Url, ld)
        If response.IsSuccessStatusCode Then
            Return Await response.Content.ReadAsAsync(Of ReturnData)()
        End If
        Return New ReturnData
    End Function

    ''' <summary>
    ''' Downloads d's video into the patient's Video folder with a film-strip picture and an
    ''' ImageInfomation record, and logs it. Returns the patient, or Nothing when d's karte number
    ''' has no local patient; a failed step throws.
    ''' </summary>
    Public Async Function SaveVideo(d As DataItem) As Task(Of KanjyaItem)
        Dim ii As New ImageInfomation
        Dim k As KanjyaItem = gr.GetKanjya(d.KARUTE_NO, False)

        ' A video whose karte number has no local patient is skipped, and TPComplete is
        ' not sent for it. GetKanjya gives such a number an empty record, with no name.
        If k.KanjyaMei = "" Then
            Return Nothing
        End If

        ii.KNo = gr.GetPatientNo(d.KARUTE_NO)

        ii.ImageDate = d.TOROKUBI
        ii.ID = d.VIDEO_ID
        ii.ExeID = ExeIDEnum.TVM
        ii.ImageType = ImageTypeEnum.Video

        Dim Dfull As String
        Dfull = gr.GetPatientFolder(ii.KNo)
        ' The file stem is "TVM" plus the registration time to the second (14 digits).
        ' The mp4, jpg and xml share it, and a second video with the same time
        ' overwrites the first.
        Dim stm As String = "TVM" & ii.ImageDate.ToString("yyyyMMddHHmmss")
        Dim PicName As String = System.IO.Path.Combine(Dfull, "Video", stm & ".jpg")

        Dim Mov As String = System.IO.Path.Combine(Dfull, "Video", stm & ".mp4")
        Dim XmlName As String = System.IO.Path.Combine(Dfull, "Video", stm & ".xml")
        ' Only the file name is stored, so the record stays valid if the patient
        ' folder moves.
        ii.SourceFile = stm & ".mp4"
        If Directory.Exists(System.IO.Path.Combine(Dfull, "Video")) = False Then
            Try
                Directory.CreateDirectory(System.IO.Path.Combine(Dfull, "Video"))
            Catch ex As Exception

            End Try


        End If

        Dim httpRequest As HttpRequestMessage = New HttpRequestMessage(HttpMethod.Get, New Uri(d.VIDEO_URL))
        Dim httpResponse As HttpResponseMessage
        Dim httpContent As HttpContent

        Using httpRequest
            ' ResponseHeadersRead streams the body to disk instead of buffering the
            ' whole video in memory.
            httpResponse = Await Client2.SendAsync(httpRequest, HttpCompletionOption.ResponseHeadersRead)

            Using httpResponse
                ' With any status other than OK, no video file is written for this
                ' item.
                If httpResponse.StatusCode = System.Net.HttpStatusCode.OK Then
                    httpContent = httpResponse.Content
                    Using httpContent
                        Using contentStream As Stream = Await httpContent.ReadAsStreamAsync()
                            Using ms As FileStream = New FileStream(Mov, FileMode.Create, FileAccess.Write, FileShare.None)
                                contentStream.CopyTo(ms)
                            End Using
                        End Using
                    End Using
                End If
            End Using
        End Using


        Dim img As System.Drawing.Bitmap
        ' The Windows shell extracts the frame from the saved mp4, so the download
        ' must be complete and its stream closed before this line.
        img = Microsoft.WindowsAPICodePack.Shell.ShellFile.FromFilePath(Mov).Thumbnail.ExtraLargeBitmap
        img.Save(PicName, System.Drawing.Imaging.ImageFormat.Jpeg)

        Dim Thumbnail As System.Drawing.Bitmap
        Using fs As New FileStream(PicName, FileMode.Open, FileAccess.Read)
            Thumbnail = CType(System.Drawing.Image.FromStream(fs), System.Drawing.Bitmap)

            fs.Close()
        End Using
        ' A portrait frame is recorded as needing a 90 degree turn.
        If Thumbnail.Height > Thumbnail.Width Then
            ii.RotateAngle = 90
        End If

        Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Thumbnail)
        ' The pen width is 10% of the height and each line is centred at 5% and 95%.
        ' The black bands therefore cover 0–10% and 90–100%, like film edges. For a
        ' 200×100 image: pen 10, bands at y 0–10 and 90–100.
        Dim p As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Brushes.Black, CSng(img.Height / 10))

        g.DrawLine(p, 0, CSng(img.Height * 0.05), img.Width, CSng(img.Height * 0.05))
        g.DrawLine(p, 0, CSng(img.Height * 0.95), img.Width, CSng(img.Height * 0.95))


        Dim r As System.Drawing.Rectangle = New System.Drawing.Rectangle
        ' This step punches ten white sprocket holes into each band. Each hole is 5%
        ' wide and 6% high, set at x = i×10% of the width, y 2% and 92%. For 200×100:
        ' 10×6 holes at x 0, 20, …, 180 and y 2 and 92.
        For i As Integer = 0 To 9

            r.Width = img.Width * 0.05
            r.Height = img.Height * 0.06

            r.X = img.Width * i / 10
            r.Y = img.Height * 0.02
            g.FillRectangle(System.Drawing.Brushes.White, r)
            r.Y = img.Height * 0.92
            g.FillRectangle(System.Drawing.Brushes.White, r)

        Next
        ' This overwrites the plain shell thumbnail with the film-strip version.
        Thumbnail.Save(PicName, System.Drawing.Imaging.ImageFormat.Jpeg)

        GlobalRegistry.NXmlClass.SaveXmlClass(XmlName, ii, GetType(ImageInfomation), False, Nothing)

        SetLog(k.KaruteNo, k.KanjyaMei)
        Return k
    End Function

    ''' <summary>
    ''' Appends one tab-separated line to LOG\yyyyMMdd\TVMyyyyMMdd.txt. All errors are swallowed, so
    ''' logging never stops the download loop.
    ''' </summary>
    Public Sub SetLog(Karute As String, KanjyaName As String)
        Try

            Dim LogFolderName As String
            LogFolderName = Path.Combine(gr.BaseFolder, "LOG\" & Today.ToString("yyyyMMdd"))
            If Not Directory.Exists(LogFolderName) Then
                Directory.CreateDirectory(LogFolderName)
            End If


            Dim FileName As String = Path.Combine(LogFolderName, "TVM" & Today.ToString("yyyyMMdd") & ".txt")
            Using sw As StreamWriter = New StreamWriter(FileName, True)
                sw.WriteLine(Now.ToString("yyyy/MM/dd HH:mm:ss") & vbTab & "TVM" & vbTab & Karute & vbTab & KanjyaName & vbTab & "保存")
                sw.Flush()
                sw.Close()
            End Using

        Catch ex As Exception

        End Try
    End Sub
End Class
