' Gathers shared helpers for a WPF imaging application: a role check, registry reads and writes,
' image loading, path building from naming rules, and upkeep of a per-patient XML cache list.
' ChangePathFromNameRule expands #…# tokens from a KanjyaItem, a date, an ID and an
' ImageInfomation. It then resolves wildcard folder segments against the disk and strips
' characters not allowed in file names; the nested PictureExport class feeds it a stored rule and
' copies a file to the result. CreateCacheList writes PL.xml listing image XML files by lowercase
' path relative to the base folder, and DeleteChacheList later removes one entry by rebuilding
' that same relative form, so both must trim and lower-case paths the same way. GetRegData and
' SetRegData share one per-user registry key, while GetCommonRegData and GetAGDataFolder only read
' machine-wide keys.
Imports Microsoft.Win32
Imports System.Xml
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

Public Class Functions

    ''' <summary>
    ''' 管理者権限を持っているか取得する
    ''' </summary>
    ''' <returns>管理者として実行されている時はTrue</returns>
    Public Shared Function IsAdministrator() As Boolean

        ' Asks whether the current process's Windows token is in the built-in Administrators role;
        ' under UAC a process that is not elevated gets False even for an administrator account.
        Dim wi As _
            System.Security.Principal.WindowsIdentity = _
                System.Security.Principal.WindowsIdentity.GetCurrent()
        Dim wp As _
            New System.Security.Principal.WindowsPrincipal(wi)

        Return wp.IsInRole( _
            System.Security.Principal.WindowsBuiltInRole.Administrator)
    End Function
    ''' <summary>
    ''' Replaces every occurrence of dis with tar in the caller's variable, since s is ByRef; null
    ''' or empty input and strings without dis are left as they are. Some callers pass a Long for
    ''' tar, which VB converts to its decimal text.
    ''' </summary>
    Private Shared Sub ReplaceText(ByRef s As String, ByVal dis As String, ByVal tar As String)
        If String.IsNullOrEmpty(s) = False AndAlso s.IndexOf(dis) > -1 Then
            s = Replace(s, dis, tar)
        End If
    End Sub

    ''' <summary>
    ''' Removes / * ? &lt; &gt; | from the whole string; backslash and colon are kept, so a full
    ''' path with a drive letter and folder separators survives. Null or empty input gives an empty
    ''' string.
    ''' </summary>
    Private Shared Function ReplaceFilename(fn As String) As String
        If String.IsNullOrEmpty(fn) Then Return ""
        fn = Replace(fn, "/", "")
        fn = Replace(fn, "*", "")
        fn = Replace(fn, "?", "")
        fn = Replace(fn, "<", "")
        fn = Replace(fn, ">", "")
        fn = Replace(fn, "|", "")

        Return fn
    End Function

    ''' <summary>
    ''' Builds a label from two codes: P1 1–4 gives a Roman numeral followed by a full-width dash,
    ''' and p2 1–3 gives a full-width letter. For example (2, 3) gives "Ⅱ－Ｃ", (0, 1) gives just "Ａ",
    ''' and codes outside both ranges give an empty string.
    ''' </summary>
    Public Shared Function GetShisyuString(ByVal P1 As Integer, p2 As Integer)
        Dim labelstr As String = ""
        Select Case P1
            Case 1
                labelstr += "Ⅰ－"
            Case 2
                labelstr += "Ⅱ－"
            Case 3
                labelstr += "Ⅲ－"
            Case 4
                labelstr += "Ⅳ－"
            Case Else
        End Select
        Select Case p2
            Case 1
                labelstr += "Ａ"
            Case 2
                labelstr += "Ｂ"
            Case 3
                labelstr += "Ｃ"
            Case Else
        End Select
        Return labelstr
    End Function
    ''' <summary>
    ''' 名前のルールをもとに、パスに変換する
    ''' </summary>
    ''' <param name="base"></param>
    ''' <param name="FileName"></param>
    ''' <param name="Satsueibi"></param>
    ''' <param name="ID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ChangePathFromNameRule(ByVal base As String, Optional ByVal FileName As String = "", Optional ByVal Satsueibi As Date = Nothing, Optional ByVal ID As String = "", Optional ByVal K As KanjyaItem = Nothing, Optional ByVal ii As ImageInfomation = Nothing) As String

        '新しいパスを作成して返す
        If K IsNot Nothing Then
            ' Patient tokens are expanded only when K is given; otherwise they stay in base and
            ' pass through to the end. #F1# and #FA# are touched only when Furigana is non-empty,
            ' and #F1# takes its first character converted to full width, so "a" becomes "ａ".
            Dim kno As Long = 0
            If K.Furigana <> "" Then
                ReplaceText(base, "#F1#", StrConv(K.Furigana.Substring(0, 1), VbStrConv.Wide))
                ReplaceText(base, "#FA#", K.Furigana)
            End If
            ReplaceText(base, "#KNO#", K.KaruteNo)
            ReplaceText(base, "#KMEI#", K.KanjyaMei)

            ' The padded and grouped tokens are replaced only when the number parses as a Long;
            ' for a number such as "A12" they stay in the path. Replacing #KNO# first does not
            ' disturb them, because "#KNO#" is not a substring of "#KNO6#" or the others.
            If Long.TryParse(K.KaruteNo, kno) Then
                ReplaceText(base, "#KNOV#", kno)
                ' D6 pads with zeros, so 123 gives "000123"; a number longer than the width is
                ' written in full.
                ReplaceText(base, "#KNO6#", String.Format("{0:D6}", kno))
                ReplaceText(base, "#KNO7#", String.Format("{0:D7}", kno))
                ReplaceText(base, "#KNO8#", String.Format("{0:D8}", kno))
                ReplaceText(base, "#KNO9#", String.Format("{0:D9}", kno))
                ReplaceText(base, "#KNO10#", String.Format("{0:D10}", kno))
                Dim knom2 As Long = 0
                Dim knom3 As Long = 0
                ' Groups numbers into blocks of 100 (and of 1000 below) with 1-based edges: 100
                ' gives 99\100 = 0, 101 gives 1, 250 gives 2, and anything below 100 gives 0. For
                ' 1500, #KNOM3# is 1499\1000 = 1 and #KNOM2-6# is 14 padded to "000014".
                If kno < 100 Then
                    knom2 = 0
                Else
                    knom2 = (kno - 1) \ 100
                End If
                If kno < 1000 Then
                    knom3 = 0
                Else
                    knom3 = (kno - 1) \ 1000
                End If
                ReplaceText(base, "#KNOM2#", knom2)
                ReplaceText(base, "#KNOM3#", knom3)
                ReplaceText(base, "#KNOM2-6#", String.Format("{0:D6}", knom2))
            End If

            ' Takes the first character of the number as stored, leading zeros included, so "0123"
            ' gives "0".
            ReplaceText(base, "#KNOT1#", K.KaruteNo.Substring(0, 1))

        End If
        ' An unset Date equals Nothing (its minimum value), and #DATE# then becomes empty;
        ' otherwise it is written as eight digits, yyyyMMdd, with no separators.
        If Satsueibi <> Nothing Then ReplaceText(base, "#DATE#", Satsueibi.ToString("yyyyMMdd")) Else ReplaceText(base, "#DATE#", "")

        ' Without an explicit ID, the source file's name minus its extension is used, so
        ' "C:\in\IMG_01.jpg" gives "IMG_01".
        If ID = "" Then
            base = Replace(base, "#ID#", System.IO.Path.GetFileNameWithoutExtension(FileName))
        Else
            base = Replace(base, "#ID#", ID)
        End If
        ' Without image info, #ITYPE# becomes the literal OTHER; otherwise it is the text of the
        ' ImageType value.
        If ii IsNot Nothing Then ReplaceText(base, "#ITYPE#", ii.ImageType.ToString) Else ReplaceText(base, "#ITYPE#", "OTHER")

        ' The path is rebuilt segment by segment, and a segment holding * is matched with
        ' GetDirectories against the part built so far, taking the first hit's full path.
        ' "D:\Out\123*\x.jpg" becomes "D:\Out\123 abc\x.jpg" when that folder exists; with no
        ' match the * is dropped, giving "D:\Out\123\x.jpg". A wildcard segment is resolved only
        ' when the prefix before it exists, and the final Substring removes the separator added
        ' after the last segment.
        If base.IndexOf("*") > -1 Then
            Dim folders As String() = base.Split("\"c)
            Dim p As String = ""
            For Each item In folders
                If item.IndexOf("*") > -1 Then
                    If p <> "" AndAlso System.IO.Directory.Exists(p) = True Then
                        Dim Directory As New System.IO.DirectoryInfo(p)
                        Dim bf As Boolean = False
                        For Each di As System.IO.DirectoryInfo In Directory.GetDirectories(item)
                            p = di.FullName
                            bf = True
                            Exit For
                        Next
                        If bf = False Then
                            p = p & Replace(item, "*", "")
                        End If
                    End If
                Else
                    p = p & item
                End If
                p = p & "\"
            Next
            p = p.Substring(0, p.Length - 1)
            base = p
        End If
        ' Runs on the full path, so characters such as ? or | coming from patient names or IDs are
        ' removed from folder and file parts alike.
        base = ReplaceFilename(base)
        Return base
    End Function
    '''<summary>
    ''' YVIEWデータフォルダーを取得
    '''</summary>
    Public Shared Function GetAGDataFolder(gr As GlobalRegistry, KNo As String) As String
        ' BaseFolder comes from a 32-bit-view key under HKLM, and Common.xml in that folder holds
        ' a number that says how the patient folder name is formed from KNo. A missing key, an
        ' unreadable file or a KNo that CLng cannot convert all end in the empty catch, and the
        ' method returns an empty string.
        Dim sFolder As String = ""
        Try
            ' レジストリキーを開く（読み込み専用で開く）
            Using regkey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\WOW6432Node\Cyvinex\YView")
                '値を読み込む
                Dim BaseFolder As String = regkey.GetValue("BaseFolder", "")
                If BaseFolder <> "" Then
                    Dim xd As XmlDocument = New XmlDocument()
                    xd.PreserveWhitespace = True

                    xd.Load(IO.Path.Combine(BaseFolder, "Common.xml"))
                    Dim nl As XmlNodeList = xd.SelectNodes("/CommonSettingItem/Patientrool")

                    If nl.Count > 0 Then
                        ' With KNo "123": 0 and unknown values keep "123", 9 gives "000000123", 10
                        ' gives "0000000123", and 20 gives the number without leading zeros, so
                        ' "00123" becomes "123". The result is BaseFolder\<folder>\PDF.
                        Select Case CInt(nl(0).InnerText)
                            Case 0
                                sFolder = KNo
                            Case 9
                                sFolder = String.Format("{0:D9}", CLng(KNo))
                            Case 10
                                sFolder = String.Format("{0:D10}", CLng(KNo))
                            Case 20
                                sFolder = CLng(KNo)
                            Case Else
                                sFolder = KNo
                        End Select
                        Return IO.Path.Combine(BaseFolder, sFolder, "PDF")
                    End If

                End If
            End Using
        Catch ex As Exception
        End Try
        ' Reached when BaseFolder is empty, when Common.xml has no such node, or after any caught
        ' exception.
        Return ""
    End Function
    ''' <summary>
    ''' Process Belaマネージャー'de.exe'を捜します
    ''' </summary>
    ''' <returns>感知の有無</returns>
    ''' <remarks></remarks>
    Public Shared Function CheckTPProcess() As Boolean
        ' Scans every running process for one whose name is exactly "de" (name without .exe,
        ' compared case-sensitively). Reading a name can throw for a process that exits during the
        ' scan, so each check has its own Try and such a process is skipped.
        Dim p() As System.Diagnostics.Process
        p = System.Diagnostics.Process.GetProcesses

        ' 検索条件に一致したプロセスがあればTrueを返す
        For Each proc In p
            Try
                If proc.ProcessName = "de" Then
                    Return True
                End If
            Catch ex As Exception

            End Try
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns True without reading any file when NotCheckBackup turns the check off. Otherwise the
    ''' first line of LOG\LastBackup.txt under the base folder must parse as a date no older than
    ''' six days before today. A missing file, an empty first line or text that is not a date each
    ''' count as a problem and give False.
    ''' </summary>
    Public Shared Function CheckBackupStatus(gr As GlobalRegistry, BS As BaseSettingInfo) As Boolean
        If BS.NotCheckBackup = False Then
            Dim LastBackupstring As String = ""


            Dim backupproblem As Boolean = False
            If NFil.FileExt(gr.GetBaseFolder(), "LOG\LastBackup.txt") Then
                ' テキストファイルの1行目を読み込む
                Using sr As New System.IO.StreamReader( _
                    NFil.GetFullPath(gr.GetBaseFolder(), "LOG\LastBackup.txt"), False)
                    LastBackupstring = sr.ReadLine
                    sr.Close()
                End Using
            Else
                backupproblem = True
            End If
            If String.IsNullOrEmpty(LastBackupstring) Then
                backupproblem = True
            Else
                LastBackupstring = Replace(LastBackupstring, vbCrLf, "")
                If Not IsDate(LastBackupstring) Then
                    backupproblem = True
                Else
                    ' Compares against midnight six days before today: with that boundary day D, a
                    ' backup dated D or later passes and one dated D-1 fails, so a backup seven
                    ' days old is reported.
                    If DateAdd(DateInterval.Day, -6, Today) > CDate(LastBackupstring) Then
                        backupproblem = True
                    End If
                End If
            End If
            Return (backupproblem = False)
        End If

        Return True
    End Function

    Public Shared Sub SetTantoCmb(BS As BaseSettingInfo, ByRef cmb As ComboBox, Kbn As TantosyaEnum, Optional ByVal AddNull As Boolean = True)

        ' Appends to cmb without clearing existing items; when Tantosya is Nothing nothing is
        ' added, not even the blank entry.
        If BS.Tantosya IsNot Nothing Then
            If AddNull Then
                ' The blank first entry carries its own TantosyaItem with Kbn 0 and an empty
                ' Meisyo in Tag, so code reading the selected item's Tag gets an object rather
                ' than Nothing.
                Dim newitem As New TextBlock
                Dim nt As New TantosyaItem
                nt.Kbn = 0

                nt.Meisyo = ""
                nt.Muko = False
                newitem.Text = ""
                newitem.Tag = nt
                cmb.Items.Add(newitem)
            End If
            ' Lists only entries with Muko False whose Kbn equals the requested kind, in their
            ' order in Tantosya, each TextBlock keeping the item in Tag.
            Dim x = From tan In BS.Tantosya Where tan.Muko = False And tan.Kbn = Kbn
            For Each item In x
                Dim newitem As New TextBlock
                newitem.Text = item.Meisyo
                newitem.Tag = item
                cmb.Items.Add(newitem)
            Next
        End If
    End Sub


    Public Shared Function ReadStaticBitmapImage(ByVal filename As String) As BitmapImage
        ' OnLoad makes EndInit decode the whole image while the stream is open, so the BitmapImage
        ' stays usable after the Using block closes the file and the file is not left locked. On
        ' any error the exception is dropped and the same object is returned, possibly with no
        ' image in it.
        Dim FBitmapImage As New BitmapImage
        Try
            Using fs As New IO.FileStream( _
                filename, IO.FileMode.Open, IO.FileAccess.Read)
                With FBitmapImage
                    .BeginInit()
                    'イメージを読み込む時にキャッシュする
                    .CacheOption = BitmapCacheOption.OnLoad
                    .StreamSource = fs
                    .EndInit()
                End With
            End Using
        Catch ex As Exception
        End Try
        Return FBitmapImage
    End Function

    ''' <summary>
    ''' Loads tfn into the caller's BitmapImage and reports success. b1 must not have been
    ''' initialized yet, since BeginInit is called on it, and such an error or a file error gives
    ''' False.
    ''' </summary>
    Public Shared Function ReadBitmapImageFromStream(ByRef b1 As BitmapImage, ByVal tfn As String) As Boolean

        Try
            '.NET Framework付属の
            'FileStreamオブジェクトの作成
            Using fs As New IO.FileStream(
                tfn, IO.FileMode.Open, IO.FileAccess.Read)
                With b1
                    .BeginInit()
                    'イメージを読み込む時にキャッシュする
                    .CacheOption = BitmapCacheOption.OnLoad
                    .StreamSource = fs
                    .EndInit()
                End With
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same loading as above but with DecodePixelHeight, so the image is decoded straight to the
    ''' given height with width scaled to keep the aspect ratio, keeping thumbnails small in memory.
    ''' There is no Try here: a missing file or bad image throws to the caller.
    ''' </summary>
    Public Shared Sub ReadThumBitmapImageFromStream(ByRef b1 As BitmapImage, ByVal tfn As String, height As Integer)
        Using fs As New IO.FileStream(
            tfn, IO.FileMode.Open, IO.FileAccess.Read)
            With b1
                .BeginInit()
                'イメージを読み込む時にキャッシュする
                .CacheOption = BitmapCacheOption.OnLoad
                .StreamSource = fs
                .DecodePixelHeight = height
                .EndInit()
            End With
        End Using
    End Sub
    ''' <summary>
    ''' Returns Nothing when the file does not exist; otherwise a GDI+ image read through a
    ''' read-only FileStream.
    ''' </summary>
    Public Shared Function ReadImageFromStream(ByVal tfn As String) As System.Drawing.Image
        Dim tnImage As System.Drawing.Image = Nothing

        If NFil.FileExt(tfn) Then

            Using fs As New IO.FileStream( _
                        tfn, IO.FileMode.Open, IO.FileAccess.Read)
                tnImage = System.Drawing.Image.FromStream(fs)
            End Using
        End If
        Return tnImage
    End Function
    ''' <summary>
    ''' Reads from a machine-wide key. Unlike GetRegData, a missing key leaves ret as Nothing rather
    ''' than DefaultValue; DefaultValue is used only when the value name is absent or reading
    ''' throws.
    ''' </summary>
    Public Shared Function GetCommonRegData(key As String, DefaultValue As Object) As Object
        Dim ret As Object = Nothing
        Try
            '読み込み用として開く
            Using regkey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Cyvinex\DE")
                If regkey IsNot Nothing Then
                    '値を読み込む
                    ret = regkey.GetValue(key, DefaultValue)
                    '閉じる
                    regkey.Close()

                End If
            End Using


        Catch ex As Exception
            ret = DefaultValue
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Reads a per-user value from the same key SetRegData writes; a read error also gives
    ''' DefaultValue.
    ''' </summary>
    Public Shared Function GetRegData(key As String, DefaultValue As Object) As Object
        ' The default also stands when the DE\Temp key is not there yet.
        Dim ret As Object = DefaultValue
        Try
            '現在のユーザー
            '読み込み用として開く
            Using regkey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Cyvinex\DE\Temp")
                If regkey IsNot Nothing Then
                    '値を読み込む
                    ret = regkey.GetValue(key, DefaultValue)
                    '閉じる
                    regkey.Close()

                End If
            End Using


        Catch ex As Exception
            ret = DefaultValue
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' CreateSubKey opens the per-user key, creating it on first use, so values written here are
    ''' read back by GetRegData. Exceptions are not caught and reach the caller.
    ''' </summary>
    Public Shared Function SetRegData(key As String, value As Object, kind As RegistryValueKind) As Boolean
        Using regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Cyvinex\DE\Temp")
            If regkey IsNot Nothing Then
                '値を書き込む
                regkey.SetValue(key, value, kind)
                '閉じる
                regkey.Close()
            Else
                Return False
            End If
        End Using
        Return True

    End Function

    ''' <summary>
    ''' Strips the base folder from a full path: bf first gets a trailing backslash so the result
    ''' has no leading one, so bf "C:\Data" and Fn "C:\Data\123\a.xml" give "123\a.xml". Replace
    ''' compares case-sensitively and removes the prefix wherever it occurs, not only at the start.
    ''' </summary>
    Public Shared Function GetDynamicFileName(ByVal Fn As String, ByVal bf As String) As String
        '動的フルパスから動的部分のみパスの取得

        '最後が\で終わってない場合
        If Microsoft.VisualBasic.Right(bf, 1) <> "\" Then
            '\を付加する
            bf += "\"
        End If

        '返す
        Return Replace(Fn, bf, "")

    End Function

    ''' <summary>
    ''' Returns the thumbnail embedded in an image file's EXIF data instead of decoding the full
    ''' image; DelayCreation avoids decoding the main frame. Returns Nothing when the file is
    ''' missing or has no embedded thumbnail.
    ''' </summary>
    Public Shared Function ReadThumbnailFromExifByImage(Fn As String) As BitmapImage

        If NFil.FileExt(Fn) = False Then Return Nothing
        Using stream As System.IO.FileStream = New System.IO.FileStream(Fn, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Dim frame = System.Windows.Media.Imaging.BitmapFrame.Create(stream, Windows.Media.Imaging.BitmapCreateOptions.DelayCreation, Windows.Media.Imaging.BitmapCacheOption.Default)
            Dim tn = frame.Thumbnail
            If tn Is Nothing Then Return Nothing

            ' The thumbnail depends on the file stream, so it is re-encoded as JPEG into memory
            ' and loaded with OnLoad. The returned BitmapImage then holds its own pixels and stays
            ' valid after both streams are disposed.
            Using ms As New System.IO.MemoryStream()
                Dim jpegEncoder = New System.Windows.Media.Imaging.JpegBitmapEncoder
                jpegEncoder.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(tn))
                jpegEncoder.Save(ms)
                ms.Seek(0, IO.SeekOrigin.Begin)
                Dim BI As New BitmapImage
                With BI
                    .BeginInit()
                    'イメージを読み込む時にキャッシュする
                    .CacheOption = BitmapCacheOption.OnLoad
                    .StreamSource = ms
                    .EndInit()
                End With
                Return BI
            End Using
        End Using
    End Function

    ''' <summary>
    ''' 簡易パスデータをデータに仕立てる
    ''' </summary>
    ''' <param name="pitem">患者データ</param>
    ''' <param name="KI">患者基本データ</param>
    ''' <returns>完成品パスデータ</returns>
    ''' <remarks></remarks>
    Public Shared Function OpenPocketData(ByVal pitem As PocketItem, ByVal KI As KanjyaItem) As PocketItem

        ' Fills default save strings before decoding. AlSave gets seven entries, of which 1–6 are
        ' read below; each holds 100 digits, two per index for 50 indexes.
        If pitem.AlSave Is Nothing _
                OrElse pitem.AlSave.Length = 0 Then
            ReDim pitem.AlSave(6)
            pitem.AlSave(0) = ""
            pitem.AlSave(1) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
            pitem.AlSave(2) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
            pitem.AlSave(3) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
            pitem.AlSave(4) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
            pitem.AlSave(5) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
            pitem.AlSave(6) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
        End If

        ' A missing implant string is derived from KI.ShishikiSave: each of its first 50
        ' characters gives "2" when it is "6" and "1" otherwise. A ShishikiSave shorter than 50
        ' characters makes Substring throw, and the catch replaces whatever was built with 50
        ' zeros; an empty one gives 50 ones.
        If pitem.ImplantSave Is Nothing _
                OrElse pitem.ImplantSave.Length = 0 Then
            Try
                If KI.ShishikiSave <> "" Then
                    For i = 1 To 50
                        If KI.ShishikiSave.Substring(i - 1, 1) = "6" Then
                            pitem.ImplantSave &= "2"
                        Else
                            pitem.ImplantSave &= "1"
                        End If
                    Next
                Else
                    pitem.ImplantSave = "11111111111111111111111111111111111111111111111111"
                End If
            Catch ex As Exception
                pitem.ImplantSave = "00000000000000000000000000000000000000000000000000"
            End Try
        End If

        '歯番号ループ
        For i = 1 To 50
            pitem.Kensashi(i) = CInt(pitem.KensashiSave.Substring(i - 1, 1))
            pitem.Implant(i) = CInt(pitem.ImplantSave.Substring(i - 1, 1))
            pitem.Doyo(i) = CInt(pitem.DoyoSave.Substring(i - 1, 1))
            pitem.Taisyuku(i) = CInt(pitem.TaisyukuSave.Substring(i * 2 - 2, 2))
            pitem.Fuchaku(i) = CInt(pitem.FuchakuSave.Substring(i * 2 - 2, 2))

            For j = 1 To 6
                pitem.Pocket(j, i) = CInt(pitem.PocketSave(j).Substring(i * 2 - 2, 2))
                pitem.AL(j, i) = CInt(pitem.AlSave(j).Substring(i * 2 - 2, 2))
                pitem.Syuketsu(j, i) = CInt(pitem.SyuketsuSave(j).Substring(i - 1, 1))
                pitem.GBI(j, i) = CInt(pitem.GBISave(j).Substring(i - 1, 1))
                pitem.Haino(j, i) = CInt(pitem.HainoSave(j).Substring(i - 1, 1))
                pitem.Furcation(j, i) = CInt(pitem.FurcationSave(j).Substring(i - 1, 1))
            Next
        Next

        '種類別ループ
        For shu = 1 To 4
            '歯番号ループ
            For ban = 1 To 8
                ' ha runs over 11–18, 21–28, 31–38 and 41–48, 32 indexes in all; only these are
                ' zeroed and clamped, while the other decoded indexes keep their raw values.
                Dim ha As Integer = shu * 10 + ban
                ' A Kensashi value above 2 clears every measurement for that index before the
                ' clamps below.
                If pitem.Kensashi(ha) > 2 Then
                    pitem.Doyo(ha) = 0
                    pitem.Taisyuku(ha) = 0
                    pitem.Fuchaku(ha) = 0
                    For j = 1 To 6
                        pitem.AL(j, ha) = 0
                        pitem.Pocket(j, ha) = 0
                        pitem.Syuketsu(j, ha) = 0
                        pitem.GBI(j, ha) = 0
                        pitem.Haino(j, ha) = 0
                        pitem.Furcation(j, ha) = 0
                    Next
                End If
                ' Clamps upper bounds only: two-digit values to 19, the 0/1 fields to 1, and
                ' Furcation and Doyo to 3, so a stored "45" becomes 19.
                For j = 1 To 6
                    If pitem.Pocket(j, ha) > 19 Then pitem.Pocket(j, ha) = 19
                    If pitem.AL(j, ha) > 19 Then pitem.AL(j, ha) = 19
                    If pitem.Syuketsu(j, ha) > 1 Then pitem.Syuketsu(j, ha) = 1
                    If pitem.GBI(j, ha) > 1 Then pitem.GBI(j, ha) = 1
                    If pitem.Haino(j, ha) > 1 Then pitem.Haino(j, ha) = 1
                    If pitem.Furcation(j, ha) > 3 Then pitem.Furcation(j, ha) = 3
                Next
                If pitem.Doyo(ha) > 3 Then pitem.Doyo(ha) = 3
                If pitem.Taisyuku(ha) > 19 Then pitem.Taisyuku(ha) = 19
                If pitem.Fuchaku(ha) > 19 Then pitem.Fuchaku(ha) = 19
            Next
        Next
        Return pitem
    End Function


    ''' <summary>
    ''' キャッシュリストから削除する
    ''' </summary>
    ''' <param name="KaruteNo"></param>
    ''' <param name="xml"></param>
    ''' <returns></returns>
    Public Shared Function DeleteChacheList(KaruteNo As String, xml As String, gr As GlobalRegistry) As Boolean

        ' Removes one entry from the patient's PL.xml cache and returns True whether or not
        ' anything was removed. No cache file, a file that loads as Nothing, or no matching entry
        ' all count as nothing to do. Exceptions from loading or saving are not caught.
        Dim fn As String = NFil.GetFullPath(gr.GetPatientFolder(KaruteNo), "PL.xml")

        If NFil.FileExt(fn) = False Then
            'キャッシュなし
            Return True
        End If

        Dim PL As List(Of ImageInfomation) = GlobalRegistry.NXmlClass.LoadXmlClass(fn, GetType(List(Of ImageInfomation)))

        If PL Is Nothing Then
            'キャッシュなし
            Return True
        End If

        ' The relative name must be built exactly as CreateCacheList builds it: lowercase, without
        ' the base folder and its trailing backslash. Base "D:\Data" and xml
        ' "D:\Data\0123\IMG\a.xml" give "0123\img\a.xml", which is then compared by exact
        ' equality.
        Dim bfstring As String = StrConv(gr.GetBaseFolder(), VbStrConv.Lowercase)
        If Right(bfstring, 1) <> "\" Then
            bfstring += "\"
        End If
        Dim relativename As String = Replace(StrConv(xml, VbStrConv.Lowercase), bfstring, "")

        ' Only the first matching entry is removed, and the list is then written back over PL.xml.
        Dim il As ImageInfomation = PL.Where(Function(c) c.RelativeXMLFileName = relativename).FirstOrDefault
        If il Is Nothing Then
            'キャッシュなし
            Return True
        End If

        'キャッシュから削除
        PL.Remove(il)
        'キャッシュ保存
        GlobalRegistry.NXmlClass.SaveXmlClass(fn, PL, GetType(List(Of ImageInfomation)), False, gr)

        Return True

    End Function

    ''' <summary>
    ''' キャッシュリストの作成
    ''' </summary>
    ''' <param name="KaruteNo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CreateCacheList(KaruteNo As String, gr As GlobalRegistry) As Boolean
        ' Rebuilds PL.xml from scratch by walking every subfolder of the patient folder for .xml
        ' files, loading each as an ImageInfomation and saving the list over any previous cache.
        Dim di As New System.IO.DirectoryInfo(gr.GetPatientFolder(KaruteNo))
        Dim bfstring As String = StrConv(gr.GetBaseFolder(), VbStrConv.Lowercase)
        Dim fc As New List(Of String)

        If Right(bfstring, 1) <> "\" Then
            bfstring += "\"
        End If

        For Each fi As IO.FileInfo In di.GetFiles("*.xml", IO.SearchOption.AllDirectories)
            ' Skips files whose names start with KI, the cache file itself, and files directly
            ' inside a TrashBox or Clinical folder; these name tests compare case-sensitively.
            If fi.Name.Substring(0, 2) <> "KI" AndAlso fi.Name <> "PL.xml" AndAlso fi.Directory.Name <> "TrashBox" AndAlso fi.Directory.Name <> "Clinical" Then
                ' Also drops a file when any folder on its relative path is named trashbox in any
                ' letter case, so files nested deeper under a trash folder are excluded too.
                ' Lowercasing both sides before Replace makes the base-folder removal ignore case.
                Dim pp() = Split(Replace(StrConv(fi.Directory.FullName, VbStrConv.Lowercase), bfstring, ""), "\")
                Dim badfolder As Boolean = False
                For Each p In pp
                    If p = "trashbox" Then badfolder = True
                Next
                If badfolder = False Then fc.Add(fi.FullName)
            End If
        Next

        Dim il As New List(Of ImageInfomation)

        For Each tfn In fc
            ' Files that do not load as ImageInfomation come back as Nothing and are left out;
            ' loaded ones get the lowercase relative path that DeleteChacheList later matches on.
            Dim ii As ImageInfomation = GlobalRegistry.NXmlClass.LoadXmlClass(tfn, GetType(ImageInfomation))
            If ii IsNot Nothing Then
                ii.RelativeXMLFileName = Replace(StrConv(tfn, VbStrConv.Lowercase), bfstring, "")
                il.Add(ii)
            End If
        Next

        GlobalRegistry.NXmlClass.SaveXmlClass(IO.Path.Combine(gr.GetPatientFolder(KaruteNo), "PL.xml"), il, GetType(List(Of ImageInfomation)), False, Nothing)
        Return True
    End Function
    ''' <summary>
    ''' Holds the context for exporting pictures: settings, a default patient and the export root.
    ''' PictureExportSave relies on the constructor or setters to fill BS and TargetBaseFolder, and
    ''' KI unless a patient is passed on each call.
    ''' </summary>
    Public Class PictureExport

        Private _gr As GlobalRegistry
        Private _BS As BaseSettingInfo
        Private _KI As KanjyaItem
        Private _TargetBaseFolder As String

        Public Property gr As GlobalRegistry
            Get
                Return _gr
            End Get
            Set(value As GlobalRegistry)
                _gr = value
            End Set
        End Property
        Public Property BS As BaseSettingInfo
            Get
                Return _BS
            End Get
            Set(value As BaseSettingInfo)
                _BS = value
            End Set
        End Property
        Public Property KI As KanjyaItem
            Get
                Return _KI
            End Get
            Set(value As KanjyaItem)
                _KI = value
            End Set
        End Property
        Public Property TargetBaseFolder As String
            Get
                Return _TargetBaseFolder
            End Get
            Set(value As String)
                _TargetBaseFolder = value
            End Set
        End Property

        Public Sub New(ByVal gr As GlobalRegistry, ByVal BS As BaseSettingInfo, ByVal KI As KanjyaItem, ByVal TargetBaseFolder As String)
            _gr = gr
            _BS = BS
            _KI = KI
            _TargetBaseFolder = TargetBaseFolder
        End Sub

        Private Sub ReplaceText(ByRef s As String, ByVal dis As String, ByVal tar As String)
            If String.IsNullOrEmpty(s) = False AndAlso s.IndexOf(dis) > -1 Then
                s = Replace(s, dis, tar)
            End If
        End Sub

        ''' <summary>
        ''' Copies FileName to a path built from the naming rule under TargetBaseFolder, returning
        ''' without copying when the patient number is not numeric. With the built-in rule, number
        ''' 123, file "C:\in\IMG_01.jpg" and no ID give "123&lt;name&gt;\&lt;yyyyMMdd&gt;-IMG_01",
        ''' and Ext is then appended.
        ''' </summary>
        Public Sub PictureExportSave(FileName As String, Satsueibi As Date, ID As String, Optional K As KanjyaItem = Nothing, Optional ii As ImageInfomation = Nothing, Optional ByVal Ext As String = ".jpg")
            If K Is Nothing Then K = KI
            If IsNumeric(K.KaruteNo) = False Then Exit Sub

            Dim name As String = BS.PictureExportRule
            If name = "" Then name = ("#KNO##KMEI#\#DATE#-#ID#")

            name = ChangePathFromNameRule(name, FileName, Satsueibi, ID, K, ii)
            name += Ext
            Dim nFn As String = NFil.GetFullPath(TargetBaseFolder, name)
            Dim nDir As String = System.IO.Path.GetDirectoryName(nFn)
            ' A failure to create the folder is ignored, and the copy is still attempted.
            If NFol.FolderExt(nDir) = False Then
                Try
                    System.IO.Directory.CreateDirectory(nDir)
                Catch ex As Exception
                End Try
            End If

            NFil.FileCopy(FileName, nFn, False)


        End Sub
    End Class
End Class
