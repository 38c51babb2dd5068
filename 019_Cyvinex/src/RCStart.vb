Imports System.Runtime.CompilerServices
Imports Leadtools.Codecs
Imports Leadtools.ImageProcessing

''' <summary>
''' The start of RC.exe and what it does without a window. GR and BS are the registry and the
''' settings that MainWindow reads. With -a (004's image rebuild asks for an exam's chart picture
''' this way) the chart JPEG is made here and the program ends without opening a window, so that
''' it also runs where WPF does not (Mono); any other start opens MainWindow through Application.
''' </summary>
Public Module RCStart
    Public GR As New GlobalRegistry(False, True, False, False)
    Public BS As BaseSettingInfo = GR.BS
    Private Codec As New RasterCodecs         '//image保存用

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
    ''' -a: writes CP\RC&lt;yyyyMMdd&gt;.jpg for the exam of patient -c on date -d (today without
    ''' one), from the saved record or a blank one as MainWindow would open it, after the same checks
    ''' as the window's start. Returns 0 when the picture is written and -1 when it is not; a missing
    ''' setting, licence, patient or master gives 0 with the window's message on the error output.
    ''' </summary>
    Friend Function MakePicture(ByVal args As String()) As Integer
        If BS Is Nothing Then Return Refuse("初期設定を読めませんでした。")
        If Not GR.CheckLicense(Nothing) Then Return Refuse("ライセンス登録を行ってください")
        Dim KNo As String = ""
        Dim TargetDate As Date = Today
        For i = 1 To args.Length - 1
            Select Case args(i - 1).ToLower
                Case "-c", "/c"
                    KNo = args(i)
                Case "-d", "/d"
                    TargetDate = CDate(args(i))
            End Select
        Next
        If KNo = "" Then Return Refuse("患者が指定されていません")
        Dim KI As KanjyaItem = GR.GetKanjya(KNo, False)
        If KI.KanjyaMei = "" Then Return Refuse("この患者は登録されていません")
        If Not NFil.FileExt(GR.GetBaseFolder, "Master\RCMaster.xml") Then Return Refuse("リスク管理マスタを作成して下さい")
        Dim RD As RCItem = Nothing
        Dim CP As New IO.DirectoryInfo(IO.Path.Combine(GR.GetPatientFolder(KNo), "Clinical"))
        If CP.Exists Then
            RD = (From fl In CP.GetFiles("RC*.xml") Let c = CType(GR.NXmlClass.LoadXmlClass(fl.FullName, GetType(RCItem)), RCItem)
                  Where c IsNot Nothing AndAlso c.Kensabi = TargetDate Select c).FirstOrDefault
        End If
        If RD Is Nothing Then
            RD = New RCItem With {.Kensabi = TargetDate, .KNo = GR.GetPatientNo(KI.KaruteNo), .Items = New List(Of RCSubItem)}
            For i = 0 To BS.RCCount - 1
                RD.Items.Add(New RCSubItem)
            Next
        End If
        Dim ImageFile = NFil.GetFullPath(GR.GetPatientFolder(RD.KNo), "CP\RC" & RD.Kensabi.ToString("yyyyMMdd") & ".jpg")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(ImageFile))
        Return If(SetImage(RD, ImageFile), 0, -1)
    End Function

    Private Function Refuse(ByVal Message As String) As Integer
        Console.Error.WriteLine(Message)
        Return 0
    End Function

    ''' <summary>
    ''' The window's message box, apart from SetImage so that the windowless start runs SetImage
    ''' without loading WPF.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Sub ShowMessage(ByVal Message As String)
        MessageBox.Show(Message)
    End Sub
    ''' <summary>
    ''' Renders the radar chart for the record into a 24-bit JPEG at Fn, independently of the
    ''' on-screen chart. It returns False on any failure.
    ''' </summary>
    Friend Function SetImage(ByVal rd As RCItem, ByVal Fn As String) As Boolean

        Dim Rx As Integer = 2000
        Dim Ry As Integer = 1140
        Dim R As Integer = 500
        Dim Ct As New System.Drawing.Point(Rx / 2, Ry / 2)
        Dim ItemMargin As String = 5
        Dim MeisyoMargin As String = 3
        Dim ItemCount = rd.Items.Count
        Try
            Dim RI As New Leadtools.RasterImage(Leadtools.RasterMemoryFlags.Conventional, Rx, Ry, 24, Leadtools.RasterByteOrder.Bgr, Leadtools.RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)
            Try
                Dim Fil As New FillCommand
                Fil.Color = Leadtools.Drawing.RasterColorConverter.FromColor(System.Drawing.ColorTranslator.FromHtml("#FFF"))
                Fil.Run(RI)
            Catch ex As Exception
                ShowMessage("背景色設定が正しくありません。")
                Return False
            End Try
            Using gc As Leadtools.Drawing.RasterImageGdiPlusGraphicsContainer = New Leadtools.Drawing.RasterImageGdiPlusGraphicsContainer(RI)
                Using g = gc.Graphics
                    Using p = New System.Drawing.Pen(System.Drawing.ColorTranslator.FromHtml("#000"), 2)
                        Using p2 = New System.Drawing.Pen(System.Drawing.ColorTranslator.FromHtml("#0080FF"), 2)
                            Using sb = New System.Drawing.SolidBrush(System.Drawing.ColorTranslator.FromHtml("#0080FF"))
                                Using f = New System.Drawing.Font("ＭＳ ゴシック", 60, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
                                    Dim pi1(ItemCount - 1) As System.Drawing.Point
                                    Dim pi2(ItemCount - 1) As System.Drawing.Point
                                    For i = 0 To ItemCount - 1
                                        ' Spoke i sits at angle PI - i*2*PI/n, so item 0 points
                                        ' straight up and the items run clockwise. With 4 items on
                                        ' the 2000x1140 canvas (centre 1000,570, radius 500), the
                                        ' tips are at (1000,70), (1500,570), (1000,1070) and
                                        ' (500,570).
                                        pi1(i).X = Math.Sin(Math.PI - i * 2 * Math.PI / ItemCount) * R + Ct.X
                                        pi1(i).Y = Math.Cos(Math.PI - i * 2 * Math.PI / ItemCount) * R + Ct.Y
                                        Dim HyokaChart = rd.Items(i).HyokaChart
                                        If HyokaChart = 0.0 Then
                                            HyokaChart = 0.1
                                        End If
                                        ' The score point lies on the same spoke, scaled by
                                        ' HyokaChart. A score of 0 is drawn at 0.1 of the radius,
                                        ' the same floor SetData uses, so the shape never
                                        ' collapses into the centre.
                                        pi2(i).X = Math.Sin(Math.PI - i * 2 * Math.PI / ItemCount) * R * HyokaChart + Ct.X
                                        pi2(i).Y = Math.Cos(Math.PI - i * 2 * Math.PI / ItemCount) * R * HyokaChart + Ct.Y
                                    Next

                                    ' The filled score polygon is drawn first, so the outline,
                                    ' spokes and labels stay visible on top of it.
                                    g.FillPolygon(sb, pi2)
                                    g.DrawPolygon(p, pi1)
                                    For i = 0 To ItemCount - 1
                                        Dim Msize = g.MeasureString(rd.Items(i).Meisyo, f)
                                        Dim NewP As New System.Drawing.Point
                                        ' Labels are placed by which side of the centre the tip
                                        ' lies on. A tip level with the centre gets a vertically
                                        ' centred label. A tip below the centre gets a label
                                        ' underneath it, and a tip above gets one on top. The
                                        ' exact comparisons work because the coordinates are whole
                                        ' numbers, so a near-zero sine times the radius rounds to
                                        ' the centre value.
                                        If pi1(i).Y = Ct.Y Then
                                            NewP.Y = (pi1(i).Y - Msize.Height / 2)
                                        Else
                                            If pi1(i).Y > Ct.Y Then
                                                NewP.Y = pi1(i).Y + MeisyoMargin
                                            Else
                                                NewP.Y = pi1(i).Y - Msize.Height - MeisyoMargin
                                            End If
                                        End If
                                        If pi1(i).X = Ct.X Then
                                            NewP.X = (pi1(i).X - Msize.Width / 2)
                                        Else
                                            If pi1(i).X > Ct.X Then
                                                NewP.X = pi1(i).X + ItemMargin
                                            Else
                                                NewP.X = pi1(i).X - Msize.Width - ItemMargin
                                            End If
                                        End If
                                        g.DrawString(rd.Items(i).Meisyo, f, System.Drawing.Brushes.Black, NewP)
                                        g.DrawLine(p, Ct, pi1(i))
                                    Next

                                    Codec.Save(RI, Fn, Leadtools.RasterImageFormat.Jpg, 24)
                                End Using
                            End Using
                        End Using
                    End Using
                End Using
            End Using

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
End Module
