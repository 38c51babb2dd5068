' Imports photos from per-patient source folders into the output folder. Each subfolder whose name
' parses as a patient number in range gets an Import folder, and each image under it is dated,
' sorted, re-saved as a JPEG, and paired with an XML description. The UI thread builds the work
' list and starts a worker thread that runs Parallel.ForEach over it, then polls a shared counter
' every 500 ms to move the progress bar. Worker errors go into a locked shared list, which is
' written to a numbered log file after the run, and then the form closes.
Imports System.IO
Imports Leadtools.Codecs
Imports BaseSetting

Public Class FrmMain
    ''' <summary>
    ''' One codec instance is shared by all parallel find calls, so every read, load and save goes
    ''' through SyncLock Codec.
    ''' </summary>
    Dim Codec As New RasterCodecs
    Dim gr As New GlobalRegistry(False, True, False, False)

    Public Sub New()

        ' デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Dim AppFol As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        ' The licence file is looked up beside the running executable, so it must be deployed in
        ' that folder.
        Leadtools.RasterSupport.SetLicense(System.IO.Path.Combine(AppFol, "lead.lic"), "YOUR_LEADTOOLS_DEVELOPER_KEY")
        TxtDcf.Text = gr.GetBaseFolder()
    End Sub

    Private Sub BtnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnImport.Click
        If String.IsNullOrEmpty(TxtParent.Text) Then
            MessageBox.Show("コピー元フォルダを指定してください")
            Exit Sub
        End If
        If String.IsNullOrEmpty(TxtDcf.Text) Then
            MessageBox.Show("出力先フォルダを指定してください")
            Exit Sub
        End If

        ' In batch mode the confirmation is skipped and the import proceeds as if Yes was chosen.
        Dim DR As DialogResult = If(Batch, DialogResult.Yes, MessageBox.Show("コピー処理を開始します。コピー元と出力先は正しいですか？", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question))
        If DR <> Windows.Forms.DialogResult.Yes Then Exit Sub

        ' A failure to create the log folder is ignored here. It only surfaces later, as the
        ' message shown when the log cannot be written.
        If Not NFol.FolderExt(NFil.GetFullPath(gr.GetBaseFolder, "LOG\Import")) Then
            Try
                System.IO.Directory.CreateDirectory(NFil.GetFullPath(gr.GetBaseFolder, "LOG\Import"))
            Catch ex As Exception

            End Try
        End If
        ' The form stays disabled while this handler polls the worker, so the import cannot be
        ' started twice.
        Me.Enabled = False
        PBValue = 0
        ' The output path is copied into a field so the worker threads never read the text box.
        DcfPath = TxtDcf.Text
        Try
            Dim di As New DirectoryInfo(TxtParent.Text)
            For Each d As DirectoryInfo In di.GetDirectories
                Dim kno As Long = -1
                ' StrConv Narrow turns full-width digits into half-width ones, so a folder named
                ' "１２３" parses as 123. Without command-line bounds the range covers every Long, so
                ' any numeric name is accepted.
                If Long.TryParse(StrConv(d.Name, VbStrConv.Narrow), kno) AndAlso kno >= FromKno AndAlso kno <= ToKno Then
                    If Not Directory.Exists(Path.Combine(TxtDcf.Text, gr.GetPatientNo(kno), "Import")) Then
                        Directory.CreateDirectory(Path.Combine(TxtDcf.Text, gr.GetPatientNo(kno), "Import"))
                    End If
                    Dim k As New KItem
                    kiLst.Add(k)
                    k.D = d
                    k.Kno = kno
                End If
            Next
            ' The maximum is one step per patient folder, because find increments PBValue once per
            ' folder whether it succeeds or fails.
            PB.Maximum = kiLst.Count
            Dim T As New System.Threading.Thread(AddressOf TStart)

            T.Start()
            ' DoEvents keeps the window painting while the form stays disabled. PB.Value is only
            ' set on the UI thread from the counter the workers update.
            Do While T.IsAlive
                System.Threading.Thread.Sleep(500)
                PB.Value = PBValue
                Application.DoEvents()
            Loop
            ' This line is reached only if listing the folders and waiting for the worker did not
            ' throw. An exception skips it and leaves the exit code unchanged.
            Environment.ExitCode = 1
        Catch ex As Exception
            LogList.Add(ex.Message)
        End Try


        Me.Enabled = True
        PB.Value = PB.Maximum
        If Not Batch Then MessageBox.Show("コピーが終了しました")
        If LogList.Count > 0 Then
            Dim i As Integer = 1
            Dim logPath As String
            Try
                'ログファイルが存在する場合ナンバリング
NextLogName:
                ' Log files are named Pic<yyyyMMdd>-<i>.txt. If -1 and -2 already exist, the GoTo
                ' loop raises i until it reaches the unused -3.
                logPath = Path.Combine(gr.GetBaseFolder, "LOG\Import\" & "Pic" & Today.ToString("yyyyMMdd") & "-" & i & ".txt")
                If Not NFil.FileExt(logPath) Then
                    '使用していないファイル名を獲得した場合ログファイル書き込み
                    Using sw As New StreamWriter(logPath)
                        For Each s As String In LogList
                            sw.WriteLine(s)
                        Next
                        sw.Close()
                        sw.Dispose()
                    End Using
                    If Not Batch AndAlso MessageBox.Show("エラーが発生しています。ログファイルを開きますか", "", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Yes Then
                        Process.Start(logPath)
                    End If
                Else
                    i += 1
                    GoTo NextLogName
                End If
            Catch ex As Exception
                MessageBox.Show("ログファイルを開けませんでした")
            End Try
        End If
        LogList.Clear()
        ' The form closes after every run, interactive or batch, so each launch performs one
        ' import.
        Me.Close()
    End Sub
    ''' <summary>
    ''' Filled on the UI thread before the worker starts, and afterwards only read by
    ''' Parallel.ForEach.
    ''' </summary>
    Dim kiLst As New List(Of KItem)
    ''' <summary>
    ''' Written by Interlocked.Increment in the workers and read by the UI polling loop.
    ''' </summary>
    Private PBValue As Integer = 0
    ''' <summary>
    ''' The patient numbers imported (both included), and whether the batch import started it.
    ''' </summary>
    Dim FromKno As Long = Long.MinValue, ToKno As Long = Long.MaxValue, Batch As Boolean

    ''' <summary>
    ''' Started by the batch import (034) as PicImport2.exe /f &lt;from&gt; /t &lt;to&gt; /fp "&lt;source&gt;" /tp "&lt;base&gt;":
    ''' imports that range of patient folders without asking, closes, and ends with exit code 1
    ''' once the import has run.
    ''' </summary>
    Private Sub FrmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim args = Environment.GetCommandLineArgs().ToList
        If Not args.Contains("/fp") Then Exit Sub
        FromKno = CLng(args(args.IndexOf("/f") + 1))
        ToKno = CLng(args(args.IndexOf("/t") + 1))
        TxtParent.Text = args(args.IndexOf("/fp") + 1)
        TxtDcf.Text = args(args.IndexOf("/tp") + 1)
        Batch = True
        BtnImport.PerformClick()
    End Sub
    Dim DcfPath As String
    Private Sub TStart()
        Try
            ' Each KItem is handled by find on a pool thread. Since find catches its own
            ' exceptions, this catch mainly receives errors raised by ForEach itself.
            System.Threading.Tasks.Parallel.ForEach(kiLst, AddressOf Me.find)

        Catch ex As Exception
            SyncLock LogList
                LogList.Add(ex.Message)
            End SyncLock
        End Try
    End Sub
    ''' <summary>
    ''' Workers add to this list only inside SyncLock. The UI thread reads it after the worker
    ''' thread has ended.
    ''' </summary>
    Dim LogList As New List(Of String)
    Private Sub find(ByVal ki As KItem)
        Try

            Dim PicLst As New List(Of PicItem)
            For Each f As FileInfo In ki.D.GetFiles("*", SearchOption.AllDirectories)

                ' The comparison is case-insensitive through ToLower. Files with any other
                ' extension are skipped.
                If Not (Path.GetExtension(f.FullName.ToLower()) = ".jpg" Or _
                        Path.GetExtension(f.FullName.ToLower()) = ".jpeg" Or _
                        Path.GetExtension(f.FullName.ToLower()) = ".png" Or _
                        Path.GetExtension(f.FullName.ToLower()) = ".bmp" Or _
                        Path.GetExtension(f.FullName.ToLower()) = ".tif" Or _
                        Path.GetExtension(f.FullName.ToLower()) = ".gif") Then
                    Continue For
                End If
                '撮影日

                Dim sDate As Date = Nothing
                Try
                    SyncLock Codec
                    ' Only page 1's comments are read. An EXIF-style value "2020:05:17 10:20:30"
                    ' becomes "2020" & "/" & "05" & "/" & "17 10:20:30" = "2020/05/17 10:20:30"
                    ' (Substring(8, 11) takes the day and time).
                    Dim RCM As Leadtools.RasterCommentMetadataCollection = Codec.ReadComments(f.FullName, 1)
                    For Each meta As Leadtools.RasterCommentMetadata In RCM
                        If meta.Type = Leadtools.RasterCommentMetadataType.DateTimeOriginal Then
                            Dim tStr As String = meta.ToAscii

                            If IsDate(tStr.Substring(0, 4) & "/" & tStr.Substring(5, 2) & "/" & tStr.Substring(8, 11)) Then
                                sDate = tStr.Substring(0, 4) & "/" & tStr.Substring(5, 2) & "/" & tStr.Substring(8, 11)
                            End If
                            Exit For
                        End If
                    Next
                    End SyncLock
                Catch ex As Exception

                End Try
                ' A missing tag, a read error or an unparsable value leaves sDate at Nothing, so
                ' the file's last write time is used instead.
                If sDate = Nothing Then sDate = f.LastWriteTime
                Dim p As New PicItem
                p.Satsueibi = sDate
                p.FullName = f.FullName
                p.Name = f.Name
                p.Kno = ki.Kno
                PicLst.Add(p)
            Next
            If PicLst.Count = 0 Then Exit Try
            ' OrderBy is stable, so pictures with the same date keep the order in which GetFiles
            ' returned them.
            Dim SortedPics As IEnumerable(Of PicItem) = PicLst.OrderBy(Function(c) c.Satsueibi)
            If SortedPics Is Nothing Then
                Exit Try
            End If
            Dim n As Long = 0
            Dim bSat As String = ""
            For Each p As PicItem In SortedPics
                Try
                    Dim ir As New ImageInfomation
                    ir.ImageDate = p.Satsueibi
                    ir.ImageType = ImageTypeEnum.IntraOral
                    ir.ExeID = ExeIDEnum.Picture
                    ir.KNo = gr.GetPatientNo(p.Kno)

                    ' Because the list is sorted, same-day pictures are consecutive and n counts
                    ' within one day. Three pictures on 20200517 get 2020051700000000,
                    ' 2020051700000001 and 2020051700000002. n and bSat advance only after a
                    ' successful save, so a failed picture's number is reused by the next one.
                    If p.Satsueibi.ToString("yyyyMMdd") = bSat Then

                    Else
                        n = 0
                    End If
                    ' The same date-plus-counter stem names the JPEG and its XML file.
                    ir.ID = p.Satsueibi.ToString("yyyyMMdd") & n.ToString("00000000")
                    Dim r As Leadtools.RasterImage
                    SyncLock Codec
                        r = Codec.Load(p.FullName)
                        Try
                            ' The image is saved as a 24-bit JPEG. The lock spans both the load
                            ' and the save, and Finally disposes the image even if the save
                            ' throws.
                            Codec.Save(r, Path.Combine(DcfPath, gr.GetPatientNo(p.Kno), "Import", p.Satsueibi.ToString("yyyyMMdd") & n.ToString("00000000") & ".jpg"), Leadtools.RasterImageFormat.Jpeg, 24)
                        Finally
                            r.Dispose()
                        End Try
                    End SyncLock
                    ' If the XML cannot be saved, the JPEG just written is deleted, so this step
                    ' leaves no image without its XML.
                    If Not GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(DcfPath, gr.GetPatientNo(p.Kno), "Import", p.Satsueibi.ToString("yyyyMMdd") & n.ToString("00000000") & ".xml"), ir, GetType(ImageInfomation), False, gr) Then
                        NFil.FileDelete(Path.Combine(DcfPath, gr.GetPatientNo(p.Kno), "Import", p.Satsueibi.ToString("yyyyMMdd") & n.ToString("00000000") & ".jpg"))
                        Throw New Exception("設定ファイルを保存できませんでした。ファイル名：" & Path.Combine(DcfPath, gr.GetPatientNo(p.Kno), "Import", p.Satsueibi.ToString("yyyyMMdd") & n.ToString("00000000") & ".xml"))
                    End If
                    n += 1
                    bSat = p.Satsueibi.ToString("yyyyMMdd")
                Catch ex As Exception
                    SyncLock LogList
                        ' A failed picture is logged with its patient number, and the loop moves
                        ' on to the next picture.
                        LogList.Add("患者番号:" & ki.Kno & Space(1) & ex.Message)
                    End SyncLock
                End Try
            Next
        Catch ex As Exception
            SyncLock LogList
                LogList.Add("患者番号:" & ki.Kno & Space(1) & ex.Message)
            End SyncLock
        End Try
        ' This runs after the outer Try, so a folder that failed still counts toward progress.
        Threading.Interlocked.Increment(PBValue)
    End Sub
    ''' <summary>
    ''' Holds one source file's path, its name, the date chosen for it and its patient number.
    ''' </summary>
    Private Class PicItem
        Public FullName As String
        Public Name As String
        Public Satsueibi As Date
        Public Kno As Long
    End Class
    ''' <summary>
    ''' One source subfolder together with the patient number parsed from its name.
    ''' </summary>
    Public Class KItem
        Public D As DirectoryInfo
        Public Kno As Long
    End Class

    Private Sub BtnRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRef.Click
        ' One folder dialog serves both browse buttons. Cancelling leaves the text box unchanged.
        If FBD.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
        TxtParent.Text = FBD.SelectedPath
    End Sub

    Private Sub BtnRef2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRef2.Click
        If FBD.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
        TxtDcf.Text = FBD.SelectedPath
    End Sub
End Class
