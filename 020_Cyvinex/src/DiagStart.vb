Imports System.IO
Imports System.Runtime.CompilerServices

''' <summary>
''' The start of Diagnodent.exe and its exam work that needs no window. With -a (004's image
''' rebuild asks for an exam's chart this way) the exam is saved again with its chart picture here
''' and the program ends without opening a window, so that it also runs where WPF does not (Mono);
''' any other start opens MainWindow through Application.
''' </summary>
Public Module DiagStart
    <STAThread()>
    Public Sub Main(ByVal args As String())
        If args.Any(Function(a) a.ToLower = "-a" Or a.ToLower = "/a") Then
            Environment.Exit(MakePicture(args))
        End If
        StartWindow()
    End Sub

    ''' <summary>
    ''' Kept apart from Main, so that the windowless start never loads WPF.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Sub StartWindow()
        Dim app As New Application
        app.InitializeComponent()
        app.Run()
    End Sub

    ''' <summary>
    ''' -a: saves the exam of patient -c on date -d (today without one) again, as MainWindow's
    ''' picture mode does: the saved exam, or a new one from the patient's chart, with its points,
    ''' CP\DIAG&lt;yyyyMMdd&gt;.jpg and its XML. Returns 0 when saved and -1 when not; a missing
    ''' setting, licence or patient gives 0 with the window's message on the error output.
    ''' </summary>
    Friend Function MakePicture(ByVal args As String()) As Integer
        Dim gr As New GlobalRegistry(False, True, False, False)
        Dim BS As BaseSettingInfo = gr.BS
        If BS Is Nothing Then Return Refuse("初期設定を読めませんでした。")
        If Not gr.CheckLicense(Nothing) Then Return Refuse("ライセンス登録を行ってください")
        Dim KNo As String = ""
        Dim PDate As Date = Today
        For i = 1 To args.Length - 1
            Select Case args(i - 1).ToLower
                Case "-c", "/c"
                    KNo = args(i)
                Case "-d", "/d"
                    PDate = CDate(args(i))
            End Select
        Next
        If KNo = "" Then Return Refuse("患者が指定されていません")
        Dim KI As KanjyaItem = gr.GetKanjya(KNo, False)
        If KI.KanjyaMei = "" Then Return Refuse("この患者は登録されていません")
        Dim DD As DiagItem = (From p In LoadExams(gr, KNo) Where p.Kensabi = PDate).FirstOrDefault
        If DD Is Nothing Then
            DD = NewExam(KI, PDate)
        End If
        Try
            For ii As Integer = 1 To 50
                DD.Kensashi(ii) = DD.KensashiSave.Substring(ii - 1, 1)
            Next
            Directory.CreateDirectory(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "CP"))
            Directory.CreateDirectory(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "Clinical"))
            Return If(SaveExam(gr, BS, KI, KNo, DD, Nothing, New Diag), 0, -1)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Private Function Refuse(ByVal Message As String) As Integer
        Console.Error.WriteLine(Message)
        Return 0
    End Function

    ''' <summary>
    ''' Every DIAG*.xml in the patient's Clinical folder that loads; none when the folder is missing.
    ''' </summary>
    Friend Function LoadExams(ByVal gr As GlobalRegistry, ByVal KNo As String) As List(Of DiagItem)
        Dim DL As New List(Of DiagItem)
        Dim DrInfo As New DirectoryInfo(Path.Combine(gr.GetPatientFolder(KNo), "Clinical"))
        If DrInfo.Exists Then
            For Each FI As FileInfo In DrInfo.GetFiles("DIAG*.xml")
                Dim KD As DiagItem = GlobalRegistry.NXmlClass.LoadXmlClass(FI.FullName, GetType(DiagItem))
                If KD IsNot Nothing Then
                    DL.Add(KD)
                End If
            Next
        End If
        Return DL
    End Function

    ''' <summary>
    ''' A blank exam for date D. KensashiSave is derived from the patient's ShishikiSave, one
    ''' character per position: 0→0, 1→1, 2→2, 3→1 and 4–7→3. For example, "1117" becomes "1113".
    ''' Any other character adds nothing, so ShishikiSave must hold only the digits 0–7.
    ''' </summary>
    Friend Function NewExam(ByVal KI As KanjyaItem, ByVal D As Date) As DiagItem
        Dim DD1 As New DiagItem
        DD1.Kensabi = D
        DD1.Point = 0
        DD1.Biko = ""
        DD1.Data = New List(Of DiagSubItem)

        DD1.KNo = KI.KaruteNo
        If KI.ShishikiSave = "" Or KI.ShishikiSave = Nothing Then
            ' Default chart used when the patient has none. It is also written back into KI.
            KI.ShishikiSave = "00000000001111111700111111170011111117001111111700"
        End If
        For ii As Integer = 1 To 50
            Dim S As String = KI.ShishikiSave.Substring(ii - 1, 1)
            If S = "0" Then
                DD1.KensashiSave &= "0"
            ElseIf S = "1" Then
                DD1.KensashiSave &= "1"
            ElseIf S = "2" Then
                DD1.KensashiSave &= "2"
            ElseIf S = "3" Then
                DD1.KensashiSave &= "1"
            ElseIf S = "4" Then
                DD1.KensashiSave &= "3"
            ElseIf S = "5" Then
                DD1.KensashiSave &= "3"
            ElseIf S = "6" Then
                DD1.KensashiSave &= "3"
            ElseIf S = "7" Then
                DD1.KensashiSave &= "3"
            End If
        Next

        DD1.NewFlg = True
        Return DD1
    End Function

    ''' <summary>
    ''' Saves exam DD of patient KNo as Clinical\DIAG&lt;yyyyMMdd&gt;.xml with its points, its chart
    ''' picture CP\DIAG&lt;yyyyMMdd&gt;.jpg drawn by DMI and the picture's XML, after removing the
    ''' files of OldDate (a date change) and the stale variants of this date. DD.Kensashi must be set.
    ''' </summary>
    Friend Function SaveExam(ByVal gr As GlobalRegistry, ByVal BS As BaseSettingInfo, ByVal KI As KanjyaItem, ByVal KNo As String, ByVal DD As DiagItem, ByVal OldDate As Date, ByVal DMI As Diag) As Boolean
        DD.KNo = gr.GetPatientNo(KNo)
        ' Names are keyed by exam date, so saving onto a date that already has a file overwrites
        ' it.
        Dim FileSaveName As String = Path.Combine(gr.GetPatientFolder(KNo), "Clinical\DIAG" & DD.Kensabi.ToString("yyyyMMdd") & ".xml")
        Dim JpegSaveName As String = Path.Combine(gr.GetPatientFolder(KNo), "CP\DIAG" & DD.Kensabi.ToString("yyyyMMdd") & ".jpg")
        Dim ImageSaveName As String = Path.Combine(gr.GetPatientFolder(KNo), "CP\DIAG" & DD.Kensabi.ToString("yyyyMMdd") & ".xml")

        ' Writes back one character per position 1–50, with zero stored as "0".
        DD.KensashiSave = ""
        For ii As Integer = 1 To 50
            If DD.Kensashi(ii) = 0 Then
                DD.KensashiSave &= "0"
            Else
                DD.KensashiSave &= DD.Kensashi(ii)
            End If
        Next
        ' Holds the highest reading per tooth number, indexed 0 to 50. A DiagSubItem with sNo
        ' outside that range throws here.
        Dim IBs(50) As Integer
        For Each DS1 In DD.Data
            If IBs(DS1.sNo) < DS1.Value Then
                IBs(DS1.sNo) = DS1.Value
            End If
        Next
        ' Each tooth adds the points of one band only, chosen from its highest reading, and the
        ' bands are tested from 3 down with strict greater-than. For example, with Diag1/2/3Value
        ' at 10/20/30 and points 1/2/3, teeth whose maxima are 25 and 31 give 2 + 3 = 5. A tooth
        ' at exactly 10 adds nothing.
        Dim ITotal As Integer = 0
        For ii As Integer = 0 To 50
            If IBs(ii) > 0 Then
                If IBs(ii) > BS.Diag3Value Then
                    ITotal += BS.Diag3Point

                ElseIf IBs(ii) > BS.Diag2Value Then
                    ITotal += BS.Diag2Point

                ElseIf IBs(ii) > BS.Diag1Value Then
                    ITotal += BS.Diag1Point
                End If
            End If
        Next
        DD.Point = ITotal
        If GlobalRegistry.NXmlClass.SaveXmlClass(FileSaveName, DD, GetType(DiagItem), False) = False Then
            Return False
        End If
        ' OldDate is set only by a date change. The old date's files are removed after the new XML
        ' is written, so a failed write keeps the old exam, and a success leaves the exam under
        ' one date only.
        If OldDate <> Nothing Then
            NFil.FileDelete(Path.Combine(gr.GetPatientFolder(KNo), "Clinical\DIAG" & OldDate.ToString("yyyyMMdd") & ".xml"))
            NFil.FileDelete(Path.Combine(gr.GetPatientFolder(KNo), "CP\DIAG" & OldDate.ToString("yyyyMMdd") & ".jpg"))
            NFil.FileDelete(Path.Combine(gr.GetPatientFolder(KNo), "CP\Thumbnail\DIAG" & OldDate.ToString("yyyyMMdd") & ".jpg"))
            NFil.FileDelete(Path.Combine(gr.GetPatientFolder(KNo), "CP\Thumbnail500\DIAG" & OldDate.ToString("yyyyMMdd") & ".jpg"))
            NFil.FileDelete(Path.Combine(gr.GetPatientFolder(KNo), "CP\DIAG" & OldDate.ToString("yyyyMMdd") & "_1.jpg"))
            NFil.FileDelete(Path.Combine(gr.GetPatientFolder(KNo), "CP\DIAG" & OldDate.ToString("yyyyMMdd") & ".xml"))
            NFil.FileDelete(MakeThumbnail.GetThumFileName(Path.Combine(gr.GetPatientFolder(KNo), "CP\DIAG" & OldDate.ToString("yyyyMMdd") & ".jpg")))
            NFil.FileDelete(MakeThumbnail.GetThumFileName500(Path.Combine(gr.GetPatientFolder(KNo), "CP\DIAG" & OldDate.ToString("yyyyMMdd") & ".jpg")))
            gr.SetLog("Diagnodent", KI.KaruteNo, KI.KanjyaMei, "(日付変更削除)" & OldDate.ToString("yyyyMMdd"))
        End If
        ' Stale variants and thumbnails for this date are removed so they do not show the previous
        ' chart.
        NFil.FileDelete(Path.Combine(gr.GetPatientFolder(KNo), "CP\DIAG" & DD.Kensabi.ToString("yyyyMMdd") & "_1.jpg"))
        NFil.FileDelete(MakeThumbnail.GetThumFileName(JpegSaveName))
        NFil.FileDelete(MakeThumbnail.GetThumFileName500(JpegSaveName))

        DMI.NowsNo = 0
        DMI.MakeImage(gr, BS, DD, False)
        DMI.Save(JpegSaveName)
        Dim IMI As New ImageInfomation
        IMI.SourceFile = "Clinical\DIAG" & DD.Kensabi.ToString("yyyyMMdd") & ".xml"
        IMI.ImageDate = DD.Kensabi
        IMI.KNo = gr.GetPatientNo(KNo)

        IMI.ExeID = ExeIDEnum.Other
        IMI.ImageType = ImageTypeEnum.Other
        IMI.KNo = gr.GetPatientNo(KNo)
        ' True only when the image-info XML also saves. If it fails, this returns False even though
        ' the exam XML has already been written.
        If GlobalRegistry.NXmlClass.SaveXmlClass(ImageSaveName, IMI, GetType(ImageInfomation), False) Then
            gr.SetLog("Diagnodent", KI.KaruteNo, KI.KanjyaMei, "(保存)" & DD.Kensabi.ToString("yyyyMMdd"))
            Return True
        End If

        Return False
    End Function
End Module
