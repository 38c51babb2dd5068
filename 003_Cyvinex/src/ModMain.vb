Imports System.ServiceModel
Imports System.Threading
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Blob
Imports Microsoft.WindowsAzure.Storage.Table

Module ModMain
    Private gr As New GlobalRegistry(True, True, False)
    Dim BS As BaseSettingInfo = gr.BS
    Private logfolder, account, password, extlist() As String
    Private basefolder
    Dim WebUrl As UrlItem
    Dim thumflg As Boolean = False
    Dim ExtAllFlg As Boolean = False
    Dim ErrorFlg As Boolean
    Dim KList As New List(Of String)
    ''' <summary>
    ''' This literal is the default DateTime, the same value as Nothing, which means "no date, back
    ''' up every record folder".
    ''' </summary>
    Dim lastday As DateTime = #12:00:00 AM#
    ''' <summary>
    ''' Counts table operations queued in the current batch. It is shared by all phases and must be
    ''' back at zero before work moves to another table, because a batch is bound to one table.
    ''' </summary>
    Dim upCount As Integer = 0
    Dim OldFlg As Boolean = False
    Dim OldDate As DateTime

    Sub Main()

        'バックアップしない設定の場合は終了
        If gr.regkey.GetValue("CLOUD_BACKUP", 1) = 0 Then
            SetLog(0)
            Environment.Exit(0)
        End If

        basefolder = gr.BaseFolder
        If basefolder = "" Then
            SetLog(1)
            Environment.Exit(1)
        End If

        If NFol.FolderExt(basefolder) = False Then
            SetLog(2)
            Environment.Exit(2)
        End If

        'アカウントをレジストリから取得
        password = gr.regkey.GetValue("CLOUD_BACKUP_CHK_NO", "")
        account = gr.regkey.GetValue("CLOUD_BACKUP_SUPPORT_NO", "")

        ''バックアップ対象拡張子をレジストリから取得
        Dim extlst As String = gr.regkey.GetValue("CLOUD_BACKUP_EXT", "")
        If extlst = "" Then
            SetLog(8)
            Environment.Exit(8)
        End If
        ' Entries are trimmed and compared with FileInfo.Extension, so they need the leading dot
        ' and the same letter case, e.g. ".jpg, .pdf".
        extlist = Array.ConvertAll(extlst.Split(","), Function(x) x.Trim())


        'サムネフラグ取得
        If gr.regkey.GetValue("CLOUD_BACKUP_THUM", 0) = 1 Then
            thumflg = True
        End If

        'すべてのファイルをアップする場合はTrue
        If gr.regkey.GetValue("CLOUD_BACKUP_ALL_EXT_FLG", 0) = 1 Then
            ExtAllFlg = True
        End If

        'まだクラウドにのってないものでもアップする
        If gr.regkey.GetValue("CLOUD_BACKUP_OLD_FLG", 0) = 1 _
            AndAlso IsDate(gr.regkey.GetValue("CLOUD_BACKUP_OLD_DATE", "")) Then
            OldFlg = True
            OldDate = gr.regkey.GetValue("CLOUD_BACKUP_OLD_DATE", "")
        End If

        'URL取得
        WebUrl = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(
               My.Application.Info.DirectoryPath,
               "Url.xml"), GetType(UrlItem))
        If WebUrl Is Nothing Then
            SetLog(10)
            Environment.Exit(10)
        End If

        Console.WriteLine("最終バックアップ日付を確認中")
        '最終バックアップ日付取得
        If IsDate(gr.regkey2.GetValue("LAST_CLOUD_BACKUP_DATE", "")) Then
            ' Steps back one day so files written on the last backup day after that run are
            ' scanned again. A stored day D makes the scan start at D minus one.
            lastday = DateAdd(DateInterval.Day, -1, CDate(gr.regkey2.GetValue("LAST_CLOUD_BACKUP_DATE")))
        Else
            lastday = Nothing
        End If

        Console.WriteLine("バックアップ対象のデータを検索中")
        '引数があればすべて、なければ日付で抽出
        If Environment.GetCommandLineArgs.Length > 1 Then
            ' "/ALL" clears the date so every numeric folder is taken. Any other first argument is
            ' a space-separated list of record numbers, and tokens that are not numeric are
            ' dropped.
            If Environment.GetCommandLineArgs(1) = "/ALL" Then
                lastday = Nothing
            Else
                Dim plist As String = Environment.GetCommandLineArgs(1)
                Dim pl() As String = Split(plist, " ")
                For Each p In pl
                    If IsNumeric(p) Then
                        KList.Add(p)
                    End If
                Next
            End If
        End If

        ' An explicit list skips both the folder scan and the log scan. If every token was
        ' dropped, selection falls back to the date or full scan.
        If KList.Count = 0 Then
            If lastday = Nothing Then      'ファイルが無い場合はすべてのフォルダをバックアップ対象とする
                GetAllPatient()
            Else                            '最終バックアップ日以降に変更がある場合に、バックアップ対象とする
                logfolder = NFil.GetFullPath(basefolder, "LOG")
                ' With no LOG folder nothing is selected, so the run ends with status 0 without
                ' uploading the settings files or advancing the last backup date.
                If NFol.FolderExt(logfolder) = False Then
                    SetLog(0)
                    Environment.Exit(0)
                End If
                GetLogPatient()
            End If
        End If

        ' The same record number usually appears many times across log lines and files. The exact
        ' string "0" is never processed.
        KList = KList.Distinct().ToList
        KList.Remove("0")

        Console.WriteLine("バックアップ対象のデータは、" & KList.Count & "件です")

        If NFol.FolderExt(NFil.GetFullPath(basefolder, "LOG\CLOUD_BACKUP")) = False Then
            Try
                System.IO.Directory.CreateDirectory(NFil.GetFullPath(basefolder, "LOG\CLOUD_BACKUP"))
            Catch ex As Exception
                SetLog(4)
                Environment.Exit(4)
            End Try
        End If

        '日付つきファイル
        Dim fnp As String = NFil.GetFullPath(basefolder, "LOG\CLOUD_BACKUP\" & Today().ToString("yyyyMMdd") & ".txt")
        ' The log name always carries a suffix, taking the first free one. If yyyyMMdd-1.txt and
        ' -2.txt exist, -3.txt is written.
        Dim fn As Integer = 1
        Do
            fnp = NFil.GetFullPath(basefolder, "LOG\CLOUD_BACKUP\" & Today().ToString("yyyyMMdd") & "-" & fn & ".txt")
            If NFil.FileExt(fnp) = False Then
                Exit Do
            End If
            fn += 1
        Loop
        Dim storage As String = ""
        Dim accesskey As String = ""
        '凍結していないか、HDD未消失かのチェック
        Try
            '帰ってくるデータはアップするデータストレージ

            ' Plain SOAP over HTTP(S), which Mono's WCF client speaks; the scheme of the Url.xml address
            ' decides whether the transport is secured.
            Dim _bin As New BasicHttpBinding(If(WebUrl.ServerHttpsUrl.StartsWith("https:"), BasicHttpSecurityMode.Transport, BasicHttpSecurityMode.None))

            Dim NCl As New Ref.It6wappClient(_bin, New EndpointAddress(WebUrl.ServerHttpsUrl))
            ' The service returns the storage account name and key for this account. A null result
            ' or an empty field ends with status 5; a failing call ends with status 6.
            Dim wa As Ref.It6wappCloudSetting = NCl.GetPassword(account, password)
            If wa Is Nothing Then
                SetLog(5)
                Environment.Exit(5)
            Else
                If String.IsNullOrEmpty(wa.AccessKey) = True _
                    Or String.IsNullOrEmpty(wa.Storage) = True Then
                    SetLog(5)
                    Environment.Exit(5)
                Else
                    storage = wa.Storage
                    accesskey = wa.AccessKey
                End If
            End If
        Catch ex As Exception
            SetLog(6)
            Environment.Exit(6)
        End Try
        If String.IsNullOrEmpty(storage) = True _
            Or String.IsNullOrEmpty(accesskey) = True Then
            SetLog(5)
            Environment.Exit(5)
        End If
        Dim storageAccount As Microsoft.WindowsAzure.Storage.CloudStorageAccount = Nothing
        Dim cloudBlobClient As Blob.CloudBlobClient = Nothing
        Dim TClient As Table.CloudTableClient = Nothing
        Try
            Console.WriteLine("クラウドサーバへ接続中")
            ' Parse throws on a malformed name or key, which ends with status 7.
            storageAccount = CloudStorageAccount.Parse(
                "DefaultEndpointsProtocol=https;" +
                ("AccountName=" & storage & ";") +
                ("AccountKey=" & accesskey))

            cloudBlobClient = storageAccount.CreateCloudBlobClient()
            TClient = storageAccount.CreateCloudTableClient()
            Console.WriteLine("クラウドサーバへ接続完了")
        Catch ex As Exception
            SetLog(7)
            Environment.Exit(7)
        End Try

        'まず、アップロード（マスター）
        Console.WriteLine("マスターデータのバックアップ中")
        ' All per-file results of both the settings and record phases go into this one dated log
        ' file.
        Using SW As New System.IO.StreamWriter(fnp)
            ' Batch writes run asynchronously and are collected here so they can be waited for
            ' before the exit status is decided.
            Dim tasklist As New List(Of Task)
            Try

                ' The four settings files are copied into the Master folder so they are picked up
                ' by the upload of that folder below.
                NFil.FileCopy(NFil.GetFullPath(gr.GetBaseFolder, "BS.xml"), NFil.GetFullPath(gr.GetBaseFolder, "Master\BS.xml"), False)
                NFil.FileCopy(NFil.GetFullPath(gr.GetBaseFolder, "i.xml"), NFil.GetFullPath(gr.GetBaseFolder, "Master\i.xml"), False)
                NFil.FileCopy(NFil.GetFullPath(gr.GetBaseFolder, "k.xml"), NFil.GetFullPath(gr.GetBaseFolder, "Master\k.xml"), False)
                NFil.FileCopy(NFil.GetFullPath(gr.GetBaseFolder, "Iin.xml"), NFil.GetFullPath(gr.GetBaseFolder, "Master\Iin.xml"), False)

                '表を取っておく
                Const tableName As String = "master"
                ' The table and the blob container share the name "master". Each file has one
                ' FileEntity with partition key "master" and the relative path as row key.
                Dim CloudTable = TClient.GetTableReference(tableName)
                CloudTable.CreateIfNotExists()
                Dim taskFaches As TableBatchOperation = Nothing
                taskFaches = New TableBatchOperation()

                '「コンテナーを作る」
                Dim freportContainer As CloudBlobContainer
                freportContainer = cloudBlobClient.GetContainerReference(tableName)

                'コンテナーを非公開にする
                freportContainer.CreateIfNotExists()
                Dim permissions As BlobContainerPermissions
                permissions = New BlobContainerPermissions()
                permissions.PublicAccess = BlobContainerPublicAccessType.Off
                freportContainer.SetPermissions(permissions)

                Dim CUDir As New System.IO.DirectoryInfo(NFil.GetFullPath(basefolder, "Master"))

                ' Row keys are made by removing this prefix from each file path, so it must match
                ' the folder enumerated above; the trailing separator keeps the key free of a leading
                ' separator.
                Dim subString = NFil.GetFullPath(gr.GetBaseFolder, "Master")
                If Right(subString, 1) <> IO.Path.DirectorySeparatorChar Then
                    subString = subString & IO.Path.DirectorySeparatorChar
                End If

                If CloudTable.Exists Then
                    '表があればコピー
                    For Each fi As System.IO.FileInfo In CUDir.GetFiles("*", System.IO.SearchOption.AllDirectories)
                        Try
                            Dim md5 = New System.Security.Cryptography.MD5CryptoServiceProvider()
                            Dim md5result As String
                            Dim isUpload As Boolean

                            Using fs As System.IO.FileStream = System.IO.File.OpenRead(fi.FullName)
                                Dim result = md5.ComputeHash(fs)
                                Dim sb As New System.Text.StringBuilder()
                                For i = 0 To result.Length - 1
                                    sb.AppendFormat("{0:X2}", result(i))
                                Next
                                md5result = sb.ToString()
                            End Using

                            ' Table row keys may not contain "\", so separators become ":". For
                            ' example, "sub\a.xml" is stored as "sub:a.xml", and the blob uses the
                            ' same name.
                            Dim subName = Replace((Replace(fi.FullName, subString, "")), IO.Path.DirectorySeparatorChar, ":")
                            Dim r1 As TableResult = Nothing
                            r1 = CloudTable.Execute(TableOperation.Retrieve(Of FileEntity)(tableName, subName))
                            Dim fillValue As FileEntity = Nothing
                            If Not r1 Is Nothing Then
                                fillValue = TryCast(r1.Result, FileEntity)
                            End If
                            ' No entry means insert, an equal MD5 means skip, and a different MD5
                            ' means replace with the new hash and date.
                            isUpload = True
                            Dim insertFlg = True
                            If fillValue Is Nothing Then
                                fillValue = New FileEntity(subName, md5result, tableName)
                                fillValue.FirstUpDate = Today.ToUniversalTime
                                fillValue.LastUpDate = Today.ToUniversalTime
                                isUpload = True
                                insertFlg = True
                            ElseIf fillValue.Purge = True Or fillValue.MD5 = md5result Then
                                'MD5が一致するチェック
                                isUpload = False
                            Else
                                fillValue.MD5 = md5result
                                fillValue.LastUpDate = Today.ToUniversalTime
                                isUpload = True
                                insertFlg = False
                            End If

                            If isUpload = True Then
                                Console.WriteLine(fi.FullName & "をバックアップします")
                                Dim blockBlob1 As CloudBlockBlob = freportContainer.GetBlockBlobReference(subName)
                                ' The blob is uploaded before its entity is queued. If the upload
                                ' throws, no entity is written and the next run sees the file as
                                ' new or changed again.
                                blockBlob1.UploadFromFile(fi.FullName, System.IO.FileMode.Open)

                                If insertFlg = True Then
                                    SW.WriteLine("(新アップロード)" & fi.FullName)
                                    taskFaches.Insert(fillValue)
                                Else
                                    SW.WriteLine("(再アップロード)" & fi.FullName)
                                    taskFaches.Replace(fillValue)
                                End If
                                upCount += 1
                            End If
                        Catch ex As Exception
                            ErrorFlg = True
                            SW.WriteLine(fi.FullName & "をアップロードできませんでした")
                            SW.WriteLine(ex.Message.ToString())
                        End Try

                        ' Flushing once the count passes 50 keeps each batch at 51 operations or
                        ' fewer. The table service limits a batch to 100 operations, all in one
                        ' partition.
                        If upCount > 50 Then
                            tasklist.Add(CloudTable.ExecuteBatchAsync(taskFaches))
                            taskFaches = New TableBatchOperation()
                            upCount = 0
                        End If
                    Next

                    ' Sends the remainder and resets the count so the purge phase starts with an
                    ' empty batch.
                    If upCount > 0 Then
                        tasklist.Add(CloudTable.ExecuteBatchAsync(taskFaches))
                        taskFaches = New TableBatchOperation()
                        upCount = 0
                    End If
                Else
                    SW.WriteLine("アップロード中にエラーが発生しました")
                    SW.WriteLine("Tableがありません：TableName master")
                End If


            Catch ex As Exception
                ErrorFlg = True
                SW.WriteLine("例外エラーが発生しました")
                SW.WriteLine(ex.Message.ToString())
            End Try

            'Masterデータのパージ
            Console.WriteLine("Masterデータのパージ中")
            Try
                Dim CloudTable = TClient.GetTableReference("master")
                CloudTable.CreateIfNotExists()
                Dim faches As TableBatchOperation = Nothing

                faches = New TableBatchOperation()

                Dim fblobContainer As CloudBlobContainer
                fblobContainer = cloudBlobClient.GetContainerReference("master")

                'コンテナーを非公開にする
                fblobContainer.CreateIfNotExists()
                Dim permissions As BlobContainerPermissions
                permissions = New BlobContainerPermissions()
                permissions.PublicAccess = BlobContainerPublicAccessType.Off
                fblobContainer.SetPermissions(permissions)


                Dim fileEntryList As New List(Of FileEntity)
                ' A failed query leaves the list empty, so nothing is purged in that run.
                If CloudTable.Exists Then
                    Try
                        Dim partitionQuery = New Table.TableQuery(Of FileEntity)()
                        partitionQuery.Where(Table.TableQuery.GenerateFilterCondition("PartitionKey", "eq", "master"))
                        fileEntryList = (CloudTable.ExecuteQuery(partitionQuery)).ToList()
                    Catch ex As Exception
                    End Try
                    If fileEntryList Is Nothing Then
                        fileEntryList = New List(Of FileEntity)
                    End If
                    For Each x As FileEntity In fileEntryList
                        Dim filename As String = ""

                        Try
                            ' Reverses the row key encoding to rebuild the local path. Only
                            ' entries whose local file is gone lose their blob and entity.
                            Dim subString = Replace(x.RowKey, ":", "\")
                            filename = NFil.GetFullPath(gr.GetBaseFolder, "Master\" & subString)
                            If NFil.FileExt(filename) = False Then
                                Dim blockBlob1 As CloudBlockBlob = fblobContainer.GetBlockBlobReference(x.RowKey)
                                blockBlob1.DeleteIfExists()
                                ' The entity comes straight from the query, so it carries the ETag
                                ' that a delete operation needs.
                                faches.Delete(x)
                                SW.WriteLine("（パージ）" & filename)
                                upCount += 1
                            End If



                        Catch ex As Exception
                            ErrorFlg = True
                            SW.WriteLine("パージ中にエラーが発生しました：filename " & filename)
                            SW.WriteLine(ex.Message.ToString())
                        End Try

                        If upCount > 50 Then
                            tasklist.Add(CloudTable.ExecuteBatchAsync(faches))
                            faches = New TableBatchOperation()
                            upCount = 0
                        End If
                    Next

                    If upCount > 0 Then
                        tasklist.Add(CloudTable.ExecuteBatchAsync(faches))
                        faches = New TableBatchOperation()
                        upCount = 0
                    End If
                Else
                    SW.WriteLine("Tableがありません：TableName master")
                End If
            Catch ex As Exception
                ErrorFlg = True
                SW.WriteLine("masterパージ中にエラーが発生しました")
                SW.WriteLine(Now.ToString("yyyy/MM/dd HH:mm:ss") & "  " & Replace(ex.Message.ToString(), vbCrLf, ""))
            End Try


            '次に、患者データをCloudStorageStorageへコピー

            For Each x As String In KList
                Try
                    Console.WriteLine(x & "の処理を開始します")
                    ' Converting through Long normalises the number, e.g. "0012" becomes "12".
                    ' Table names must start with a letter and container names must be lowercase,
                    ' hence the "upfiles" and "data" prefixes around the digits.
                    Dim patientnum As Long = CType(x, Long)
                    Dim tableName = CType(patientnum, String)
                    Dim basename = gr.GetPatientFolder(x)
                    If Right(basename, 1) <> IO.Path.DirectorySeparatorChar Then
                        basename = basename & IO.Path.DirectorySeparatorChar
                    End If

                    'カルテごとのテーブルを取っておく
                    Dim CloudTable = TClient.GetTableReference("upfiles" & tableName)
                    CloudTable.CreateIfNotExists()
                    Dim taskFaches As TableBatchOperation = Nothing

                    taskFaches = New TableBatchOperation()


                    '「コンテナーを作る」
                    Dim freportContainer As CloudBlobContainer
                    freportContainer = cloudBlobClient.GetContainerReference("data" & tableName)

                    'コンテナーを非公開にする
                    freportContainer.CreateIfNotExists()
                    Dim permissions As BlobContainerPermissions
                    permissions = New BlobContainerPermissions()
                    permissions.PublicAccess = BlobContainerPublicAccessType.Off
                    freportContainer.SetPermissions(permissions)

                    If CloudTable.Exists Then
                        Dim CUDir As New System.IO.DirectoryInfo(gr.GetPatientFolder(x))

                        For Each fi As System.IO.FileInfo In CUDir.GetFiles("*", System.IO.SearchOption.AllDirectories)

                            ' Extension matching is exact and case-sensitive unless ExtAllFlg
                            ' takes every file.
                            If ExtAllFlg = True OrElse Array.IndexOf(extlist, fi.Extension) <> -1 Then
                                'サムネいらない、かつサムネフォルダ
                                If thumflg = False And fi.Directory.Name = "Thumbnail" Then Continue For
                                If thumflg = False And fi.Directory.Name = "Thumbnail500" Then Continue For

                                'ごみ箱、ログいらない
                                If fi.Directory.Name = "Trash" Or fi.Directory.Name = "LOG" Then Continue For

                                'CPいらない
                                If thumflg = False And fi.Directory.Name = "CP" Then Continue For

                                'ルートのiniとかは含む
                                If fi.Directory.Name <> fi.Directory.Root.Name Then
                                    'CP下位フォルダはいらない
                                    If thumflg = False And fi.Directory.Parent.Name = "CP" Then Continue For

                                    'ごみ箱下位フォルダはいらない
                                    If fi.Directory.Parent.Name = "TrashBox" Then Continue For

                                    'ログ下位フォルダはいらない
                                    If fi.Directory.Parent.Name = "LOG" Then Continue For
                                End If

                                '前日までの更新でない場合は取得しない
                                '古いファイル設定でOldFlgがTrue、かつOldDateより古い
                                '患者情報はアップデートされることがあっても必ずバックアップする
                                '最初の２文字がKIの場合（カルテイメージ、患者情報は必ず取得する
                                '拡張子がcsv
                                If OldFlg = True AndAlso fi.LastWriteTime < OldDate _
                                    AndAlso (Not (Left(fi.Name, 2) = "KI") _
                                    And Not (StrConv(fi.Extension, VbStrConv.Lowercase) = ".csv")) Then Continue For

                                Try
                                    '以前に取得済みか、MD5が一致するかのチェック
                                    Dim md5 = New System.Security.Cryptography.MD5CryptoServiceProvider()
                                    Dim md5result As String
                                    Dim isUpload As Boolean

                                    Using fs As System.IO.FileStream = System.IO.File.OpenRead(fi.FullName)
                                        Dim result = md5.ComputeHash(fs)
                                        Dim sb As New System.Text.StringBuilder()
                                        For i = 0 To result.Length - 1
                                            sb.AppendFormat("{0:X2}", result(i))
                                        Next
                                        md5result = sb.ToString()
                                    End Using


                                    Dim subName = Replace((Replace(fi.FullName, basename, "")), IO.Path.DirectorySeparatorChar, ":")
                                    isUpload = True
                                    Dim insertFlg = True
                                    Dim r1 As TableResult = Nothing
                                    r1 = CloudTable.Execute(TableOperation.Retrieve(Of FileEntity)(tableName, subName))
                                    Dim fillValue As FileEntity = Nothing
                                    If Not r1 Is Nothing Then
                                        fillValue = TryCast(r1.Result, FileEntity)
                                    End If
                                    If fillValue Is Nothing Then
                                        fillValue = New FileEntity(subName, md5result, tableName)
                                        fillValue.FirstUpDate = Today.ToUniversalTime
                                        fillValue.LastUpDate = Today.ToUniversalTime
                                        isUpload = True
                                        insertFlg = True
                                    ElseIf fillValue.Purge = True Or fillValue.MD5 = md5result Then
                                        'パージ対象またはMD5が一致する場合はアップしない
                                        isUpload = False
                                    Else
                                        fillValue.MD5 = md5result
                                        fillValue.LastUpDate = Today.ToUniversalTime
                                        isUpload = True
                                        insertFlg = False
                                    End If

                                    If isUpload = True Then
                                        Console.WriteLine(fi.FullName & "をバックアップします")
                                        Dim blockBlob1 As CloudBlockBlob = freportContainer.GetBlockBlobReference(subName)
                                        blockBlob1.UploadFromFile(fi.FullName, System.IO.FileMode.Open)

                                        If insertFlg = True Then
                                            SW.WriteLine("(新アップロード)" & fi.FullName)
                                            taskFaches.Insert(fillValue)
                                        Else
                                            SW.WriteLine("(再アップロード)" & fi.FullName)
                                            taskFaches.Replace(fillValue)
                                        End If
                                        upCount += 1
                                    End If
                                Catch ex As Exception
                                    ErrorFlg = True
                                    Console.WriteLine(fi.FullName & "の処理に失敗しました")
                                    ' Line breaks are removed from the message so each failure
                                    ' stays on one log line with its time and record number.
                                    SW.WriteLine(Now.ToString("yyyy/MM/dd HH:mm:ss") & "  カルテ番号:" & x & "  ファイル名：" & fi.FullName & "    " & Replace(ex.Message.ToString(), vbCrLf, ""))

                                End Try


                                If upCount > 50 Then
                                    tasklist.Add(CloudTable.ExecuteBatchAsync(taskFaches))
                                    taskFaches = New TableBatchOperation()
                                    upCount = 0
                                End If
                            End If
                        Next

                        ' Each record has its own table, so the batch is sent and the count reset
                        ' before the next record starts.
                        If upCount > 0 Then
                            tasklist.Add(CloudTable.ExecuteBatchAsync(taskFaches))
                            taskFaches = New TableBatchOperation()
                            upCount = 0
                        End If
                    Else
                        SW.WriteLine("アップロード中にエラーが発生しました")
                        SW.WriteLine("Tableがありません：Tablename:upfiles" & tableName)
                    End If
                    Console.WriteLine(x & "の処理が正常に終了しました")
                Catch ex As Exception
                    ErrorFlg = True
                    Console.WriteLine(x & "の処理に失敗しました")
                    SW.WriteLine(Now.ToString("yyyy/MM/dd HH:mm:ss") & "  カルテ番号:" & x & "    " & Replace(ex.Message.ToString(), vbCrLf, ""))
                End Try
            Next


            ' Waits until each task has finished; a failed table write counts as an upload error.
            For Each t As Task In tasklist
                While t.IsCompleted = False
                    Threading.Thread.Sleep(100)
                End While
                If t.IsFaulted Then
                    ErrorFlg = True
                    SW.WriteLine(Now.ToString("yyyy/MM/dd HH:mm:ss") & "  " & Replace(t.Exception.InnerException.Message, vbCrLf, ""))
                End If
            Next
            SW.Flush()
            SW.Close()

        End Using
        ' On any error the last backup date is not advanced, so the next run selects from the
        ' earlier date again.
        If ErrorFlg = True Then
            SetLog(9)
            Environment.Exit(9)
        Else
            SetLog(0)
            SetLog2()

            '最終バックアップ日付
            gr.regkey2.SetValue("LAST_CLOUD_BACKUP_DATE", Today.ToString("yyyy/MM/dd"), Microsoft.Win32.RegistryValueKind.String)

            ' The same date is also kept in the registry and in CloudDay.txt.
            Using sw As New System.IO.StreamWriter(NFil.GetFullPath(gr.GetBaseFolder, "LOG\LastBackup.txt"), False)
                sw.WriteLine(Today.ToString("yyyy/MM/dd"))
                sw.Flush()
                sw.Close()
            End Using
            ' Ends like the other outcomes: Mono aborts the storage client's timer thread when Main
            ' just returns, which can turn exit code 0 into 1.
            Environment.Exit(0)
        End If
    End Sub

    ''' <summary>
    ''' Only folders named with a number count as record folders.
    ''' </summary>
    Private Sub GetAllPatient()
        Dim CUDir As New IO.DirectoryInfo(basefolder)
        For Each tDirectory As IO.DirectoryInfo In CUDir.GetDirectories

            If IsNumeric(tDirectory.Name) Then
                KList.Add(tDirectory.Name)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects record numbers from the tab-separated log files in LOG\yyyyMMdd folders, from
    ''' lastday up to today.
    ''' </summary>
    Private Sub GetLogPatient()

        '最終バックアップ日から今日までの日付リストを作成
        Dim datelist As New List(Of String)
        ' The list runs from lastday to today inclusive and always holds at least one day. If the
        ' last backup was three days ago, it names five folders, from four days ago through today.
        Dim tday As DateTime = lastday
        Do
            datelist.Add(tday.ToString("yyyyMMdd"))
            tday = DateAdd(DateInterval.Day, 1, tday)
            If tday > Today() Then
                Exit Do
            End If
        Loop


        Dim logfilelist As New List(Of String)
        Dim dpath As String
        Dim dirInfo As IO.DirectoryInfo
        For Each d In datelist
            dpath = NFil.GetFullPath(logfolder, d)
            dirInfo = New IO.DirectoryInfo(dpath)
            If dirInfo.Exists Then
                For Each f As IO.FileInfo In dirInfo.GetFiles("*.txt")
                    logfilelist.Add(f.FullName)
                Next
            End If
        Next

        Dim fp As String
        For Each fp In logfilelist
            'フィールドごとに読み込むためのTextFieldParserオブジェクト
            Using parser As Microsoft.VisualBasic.FileIO.TextFieldParser = _
                New Microsoft.VisualBasic.FileIO.TextFieldParser(fp)


                '区切り文字で区切られたファイルだと分かるようにする
                parser.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
                '区切り文字をタブとする
                parser.Delimiters = New String() {"	"}
                parser.HasFieldsEnclosedInQuotes = True

                '各フィールドの前後からスペースを削除する
                parser.TrimWhiteSpace = True

                '末尾まで繰り返す
                Do Until parser.EndOfData
                    Dim fields() As String
                    'フィールドを読み込む
                    fields = parser.ReadFields()
                    ' The third field holds the record number. Lines with fewer fields, or where
                    ' that field is empty or not numeric, are ignored.
                    If fields.Length > 2 Then
                        If fields(2) <> "" Then
                            If IsNumeric(fields(2)) Then
                                KList.Add(fields(2))
                            End If
                        End If
                    End If
                Loop
            End Using
        Next
    End Sub
    ''' <summary>
    ''' Overwrites this computer's Cloud.txt with the status code, which is also the process exit
    ''' code. The codes are: 0 finished or nothing to do, 1 no base folder set, 2 base folder
    ''' missing, 4 log folder not creatable, 5 no storage credentials, 6 service call failed, 7
    ''' storage connection failed, 8 no extension list, 9 upload errors, 10 Url.xml not loaded.
    ''' </summary>
    Private Sub SetLog(ByVal Msg As String)
        Dim CName As String = My.Computer.Name
        Dim ExecPath As String = NFil.GetFullPath(gr.GetBaseFolder, "LOG\" & CName & "\Cloud.txt")
        If NFol.FolderExt(System.IO.Path.GetDirectoryName(ExecPath)) = False Then
            Try
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(ExecPath))
            Catch ex As Exception
            End Try
        End If

        Using SW As New System.IO.StreamWriter(ExecPath, False)
            SW.WriteLine(Msg)
            SW.Flush()
            SW.Close()
        End Using

    End Sub
    ''' <summary>
    ''' Written only after a run without errors, so it holds the date of the last complete backup.
    ''' </summary>
    Private Sub SetLog2()
        Dim CName As String = My.Computer.Name
        Dim ExecPath As String = NFil.GetFullPath(gr.GetBaseFolder, "LOG\" & CName & "\CloudDay.txt")
        If NFol.FolderExt(System.IO.Path.GetDirectoryName(ExecPath)) = False Then
            Try
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(ExecPath))
            Catch ex As Exception
            End Try
        End If

        Using SW As New System.IO.StreamWriter(ExecPath, False)
            SW.WriteLine(Today().ToString("yyyy/MM/dd"))
            SW.Flush()
            SW.Close()
        End Using


    End Sub
End Module
