Imports System.IO
Imports Leadtools
Imports Leadtools.Codecs
Imports UIHelper
Imports BaseSetting
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Interop
Imports System.Text
Imports Microsoft.WindowsAPICodePack.Dialogs

Partial Public Class MainWindow
    Inherits System.Windows.Window


#Region "Functions"

    ''' <summary>
    ''' ダブルクリックで要素をオープン・編集する
    ''' </summary>
    Public Sub OpenEdit(ByVal item As NImageList.ImageListItem)

        If DropArea.Visibility = System.Windows.Visibility.Visible Then Return

        If AGMode Then
            If item.ImageInfo.ExeID = ExeIDEnum.TW3D Then
                If Not NFil.FileExt(AGBS.GetTW3DExe) Then
                    MessageBox.Show("3DModuleがインストールされていません")
                    Exit Sub
                End If
                If Not NFil.FileExt(IO.Path.Combine(AGBS.GetTWData(KI.KaruteNo), AGBS.GetXPatientNo(KI.KaruteNo), item.ImageInfo.TW3DSourceDir, item.ImageInfo.SourceFile)) Then
                    MessageBox.Show("3Dデータが存在しません" & vbCrLf & "Source Dir:" & item.ImageInfo.TW3DSourceDir)
                    Exit Sub
                End If
                Dim psi As New ProcessStartInfo(AGBS.GetTW3DExe)
                psi.WindowStyle = ProcessWindowStyle.Maximized
                Dim Dir As String = item.ImageInfo.TW3DSourceDir
                If InStr(Dir, "\") > 0 Then
                    Dim si() As String = Split(Dir, "\")
                    If si.Length > 0 Then Dir = si(si.Length - 1)
                End If
                If AGBS.GetTW3DMode = 0 Then
                    psi.Arguments = "/p " & ControlChars.Quote & IO.Path.Combine(AGBS.GetTWData(KI.KaruteNo), AGBS.GetXPatientNo(KI.KaruteNo), Dir, item.ImageInfo.SourceFile) & ControlChars.Quote
                Else
                    psi.Arguments = ControlChars.Quote & IO.Path.Combine(AGBS.GetTWData(KI.KaruteNo), AGBS.GetXPatientNo(KI.KaruteNo), Dir, item.ImageInfo.SourceFile) & ControlChars.Quote
                End If
                Process.Start(psi)
                Exit Sub
            ElseIf item.ImageInfo.ExeID = ExeIDEnum.Xera Then
                If KI Is Nothing Then
                    MessageBox.Show("患者を選択してください。", "", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
                Dim psi As New ProcessStartInfo
                psi.Arguments &= " " & ControlChars.Quote & "-TWOWNH" & WinHandle & ControlChars.Quote
                If AGBS.GetXeraServer Then
                    psi.Arguments &= " " & "-YVX3OVIID" & item.ImageInfo.ID
                    psi.Arguments &= " " & "-YVX3OVPID" & gr.GetPatientNo(KI.KaruteNo)
                Else
                    psi.Arguments &= " " & "-YVX3KVIID" & item.ImageInfo.ID
                    psi.Arguments &= " " & "-YVX3KVPID" & gr.GetPatientNo(KI.KaruteNo)
                End If
                psi.Arguments &= " " & ControlChars.Quote & "-CURRDIR" & AGBS.GetYTWPath & ControlChars.Quote
                psi.FileName = NFil.GetFullPath(AGBS.GetYTWPath, "YTW29.exe")
                Try
                    Process.Start(psi)
                Catch ex As Exception
                    MessageBox.Show(ex.Message.ToString)
                End Try
                Exit Sub
            ElseIf IO.Path.GetExtension(item.ImageInfo.SourceFile) = ".fms" Then
                Dim psi As New ProcessStartInfo
                psi.Arguments &= " " & ControlChars.Quote & "-TWOWNH" & WinHandle & ControlChars.Quote
                psi.Arguments &= " " & ControlChars.Quote & "-CURRDIR" & AGBS.GetYTWPath & ControlChars.Quote
                psi.Arguments &= " " & ControlChars.Quote & "-F" & KI.KanjyaMei & ControlChars.Quote
                psi.Arguments &= " " & ControlChars.Quote & "-DIRTWFULL" & NFil.GetFullPath(AGBS.GetTWData(KI.KaruteNo), AGBS.GetXPatientNo(KI.KaruteNo)) & ControlChars.Quote
                psi.Arguments &= " " & ControlChars.Quote & "-DIRIEXPPAT" & AGBS.GetPatientNo(KI.KaruteNo) & ControlChars.Quote
                psi.Arguments &= " " & "-OIF" & item.ImageInfo.SourceFile
                If KI.Furigana <> "" Then
                    psi.Arguments &= " " & ControlChars.Quote & "-L" & KI.Furigana & ControlChars.Quote
                End If
                psi.FileName = NFil.GetFullPath(AGBS.GetYTWPath, "YTW29.exe")
                Process.Start(psi)
                Exit Sub
            ElseIf item.ImageInfo.ExeID = ExeIDEnum.TW And item.ImageInfo.ImageType = ImageTypeEnum.CT Then
                Dim psi As New ProcessStartInfo
                psi.Arguments = "-CV1012OD3D" & AGBS.GetXPatientNo(KI.KaruteNo)
                psi.Arguments &= " " & ControlChars.Quote & "-CURRDIR" & AGBS.GetYTWPath & ControlChars.Quote
                psi.Arguments &= " " & ControlChars.Quote & "-TWOWNH" & WinHandle & ControlChars.Quote
                If KI.Furigana <> "" Then
                    psi.Arguments &= " " & ControlChars.Quote & "-L" & KI.Furigana & ControlChars.Quote
                End If
                psi.FileName = NFil.GetFullPath(AGBS.GetYTWPath, "YTW29.exe")
                Process.Start(psi)
                Exit Sub
            ElseIf item.ImageInfo.ExeID = ExeIDEnum.TW And item.ImageInfo.ImageType = ImageTypeEnum.Clinical Then
                Dim psi As New ProcessStartInfo
                psi.Arguments = "-CVSTART" & AGBS.GetXPatientNo(KI.KaruteNo) & " " & ControlChars.Quote & "-F" & KI.KanjyaMei & ControlChars.Quote
                psi.Arguments &= " " & ControlChars.Quote & "-CURRDIR" & AGBS.GetYTWPath & ControlChars.Quote
                psi.Arguments &= " " & ControlChars.Quote & "-TWOWNH" & WinHandle & ControlChars.Quote
                If KI.Tanjyobi <> Nothing Then
                    Try
                        psi.Arguments &= " " & ControlChars.Quote & "-PBD" & KI.Tanjyobi.ToString("yyyyMMdd") & ControlChars.Quote
                    Catch ex As Exception
                        '何もしない
                    End Try
                End If
                If KI.Furigana <> "" Then
                    psi.Arguments &= " " & ControlChars.Quote & "-L" & KI.Furigana & ControlChars.Quote
                End If
                psi.FileName = NFil.GetFullPath(AGBS.GetYTWPath, "YTW29.exe")
                Process.Start(psi)
                Exit Sub
            End If
        End If

        Dim ImgDate As String = tDate.Text
        If IL.SelectedItems.Count > 0 Then
            ImgDate = item.ImageInfo.ImageDate.ToString("yyyy/MM/dd")
        End If

        If item.ImageInfo.ExeID = ExeIDEnum.Plaque And DblClickOpe = DblClickOpeEnum.Source Then
            Process.Start(NFil.GetFullPath(AppPath, "Plaque.exe"), "/p /c " & gr.GetPatientNo(KI.KaruteNo) & " /d " & ImgDate)
        ElseIf item.ImageInfo.ExeID = ExeIDEnum.Pocket And DblClickOpe = DblClickOpeEnum.Source Then
            Process.Start(NFil.GetFullPath(AppPath, "Pocket.exe"), "/p /c " & gr.GetPatientNo(KI.KaruteNo) & " /d " & ImgDate)
        ElseIf item.ImageInfo.ExeID = ExeIDEnum.RC And DblClickOpe = DblClickOpeEnum.Source Then
            Process.Start(NFil.GetFullPath(AppPath, "RC.exe"), "/p /c " & gr.GetPatientNo(KI.KaruteNo) & " /d " & ImgDate)
        ElseIf item.ImageInfo.ExeID = ExeIDEnum.KokuJyoho And DblClickOpe = DblClickOpeEnum.Source Then
            Process.Start(NFil.GetFullPath(AppPath, "KokuJyoho.exe"), "/p /c " & gr.GetPatientNo(KI.KaruteNo) & " /d " & ImgDate)
        ElseIf item.ImageInfo.ExeID = ExeIDEnum.Diagnodent And DblClickOpe = DblClickOpeEnum.Source Then
            Process.Start(NFil.GetFullPath(AppPath, "Diagnodent.exe"), "/p /c " & gr.GetPatientNo(KI.KaruteNo) & " /d " & ImgDate)
        ElseIf item.ImageInfo.ExeID = ExeIDEnum.EuroPerio Then
            Process.Start(NFil.GetFullPath(AppPath, "EuroPerio.exe"), "/p /c " & gr.GetPatientNo(KI.KaruteNo) & " /d " & ImgDate)
        ElseIf item.ImageInfo.ExeID = ExeIDEnum.Quotation Then
            Process.Start(NFil.GetFullPath(AppPath, "Quotation.exe"), "/p /c " & gr.GetPatientNo(KI.KaruteNo) & " /d " & ImgDate & " /i " & item.ImageInfo.ID)
        ElseIf item.ImageInfo.ExeID = ExeIDEnum.PDF Then
            If NFil.FileExt(IO.Path.Combine(IO.Path.GetDirectoryName(item.FileName), IO.Path.GetFileNameWithoutExtension(item.FileName) & ".pdf")) Then
                Process.Start(IO.Path.Combine(IO.Path.GetDirectoryName(item.FileName), IO.Path.GetFileNameWithoutExtension(item.FileName) & ".pdf"))
            Else
                MessageBox.Show("PDFファイルがありません", "ファイルエラー", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        ElseIf item.ImageInfo.ExeID = ExeIDEnum.InformDocument Then
            Dim di As New IO.FileInfo(item.FileName)
            If di.Directory.Name.ToLower = "insurance" Then
                Dim sb As New StringBuilder
                Dim PatFolder As String = gr.GetPatientFolder(KI.KaruteNo)
                sb.Append("/b " & ControlChars.Quote & PatFolder & ControlChars.Quote)
                sb.Append(" /1 " & ControlChars.Quote & item.FileName & ControlChars.Quote)
                sb.Append(" /w " & ControlChars.Quote & item.ImageInfo.XmlFile & ControlChars.Quote)
                sb.Append(" /s " & ControlChars.Quote & NFil.GetFullPath(PatFolder, "Edit") & ControlChars.Quote)
                sb.Append(" /k " & ControlChars.Quote & gr.GetPatientNo(KI.KaruteNo) & ControlChars.Quote)
                sb.Append(" /n " & ControlChars.Quote & KI.KanjyaMei & ControlChars.Quote)
                sb.Append(" /t")
                sb.Append(" /d")
                Try
                    Process.Start(NFil.GetFullPath(AppPath, "Edit\Edit.exe"), sb.ToString)
                    IL.SelectedAll(False)
                Catch ex As Exception
                    'エラーメッセージは表示しない
                End Try
            Else
                Dim src As String = GetPathInFolder(System.IO.Path.GetDirectoryName(item.FileName), item.ImageInfo.SourceFile)
                If src IsNot Nothing Then Process.Start(src)
            End If
        ElseIf item.ImageInfo.ExeID = ExeIDEnum.Video Or item.ImageInfo.ExeID = ExeIDEnum.VideoOld Then
            If (BS.VideoUnLock = False) Then
                MessageBox.Show("ビデオの許可申請を行ってください" & vbCrLf & "詳しくはサポートセンターまでお問い合わせ下さい")
                Return
            End If
            Dim Items As New List(Of WinVCapture.ThumItemClass)
            Dim it As New WinVCapture.ThumItemClass
            it.Filename = item.FileName
            it.t5Filename = MakeThumbnail.GetThumFileName500(item.FileName)
            it.tFilename = MakeThumbnail.GetThumFileName(item.FileName)
            it.xFilename = item.ImageInfo.XmlFile
            it.vFilename = NFil.GetFullPath(System.IO.Path.GetDirectoryName(item.FileName), item.ImageInfo.SourceFile)
            it.Meisyo = item.ImageInfo.ImageDate.ToString("yy/MM/dd")
            Items.Add(it)
            Dim vw As New WinVCapture(gr, BS, KI, Codec, True, 1, Items)
            vw.Owner = Me
            vw.ShowDialog()
        ElseIf item.ImageInfo.ExeID = ExeIDEnum.Printer Then
            Dim src As String = GetPathInFolder(System.IO.Path.GetDirectoryName(item.FileName), item.ImageInfo.SourceFile)
            If src IsNot Nothing Then Process.Start(src)
        Else
            Dim sb As New StringBuilder
            Dim PatFolder As String = gr.GetPatientFolder(KI.KaruteNo)
            sb.Append("/b " & ControlChars.Quote & PatFolder & ControlChars.Quote)
            sb.Append(" /1 " & ControlChars.Quote & item.FileName & ControlChars.Quote)
            sb.Append(" /w " & ControlChars.Quote & item.ImageInfo.XmlFile & ControlChars.Quote)
            sb.Append(" /s " & ControlChars.Quote & NFil.GetFullPath(PatFolder, "Edit") & ControlChars.Quote)
            sb.Append(" /k " & ControlChars.Quote & gr.GetPatientNo(KI.KaruteNo) & ControlChars.Quote)
            sb.Append(" /n " & ControlChars.Quote & KI.KanjyaMei & ControlChars.Quote)
            sb.Append(" /t")
            sb.Append(" /d")
            Try
                Process.Start(NFil.GetFullPath(AppPath, "Edit\Edit.exe"), sb.ToString)
                IL.SelectedAll(False)
            Catch ex As Exception
                'エラーメッセージは表示しない
            End Try
        End If
    End Sub

    Private Shared Function GetPathInFolder(ByVal folder As String, ByVal name As String) As String
        Dim baseDir As String = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim full As String = Path.GetFullPath(Path.Combine(folder, name))
        If full.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then Return full
        Return Nothing
    End Function

    ''' <summary>
    ''' ファイルを読み込む
    ''' </summary>
    Private Sub LoadFile(ByVal f As System.IO.FileInfo)

        If Not CheckLoadFile.CheckLoadFileName(f) Then Return

        Dim ThumFileName As String = Path.Combine(f.DirectoryName, "Thumbnail")
        Dim xmlFile As String = Path.Combine(f.DirectoryName, IO.Path.GetFileNameWithoutExtension(f.Name) & ".xml")
        Dim tFileName As String = NFil.GetFullPath(ThumFileName, f.Name)

        Dim Info As ImageInfomation
        If NFil.FileExt(xmlFile) Then
            Info = CType(GlobalRegistry.NXmlClass.LoadXmlClass(xmlFile, GetType(ImageInfomation)), ImageInfomation)
            Info.XmlFile = xmlFile
        Else
            Info = New ImageInfomation
            Try
                'タグの取得
                Dim Tags As Leadtools.RasterCollection(Of RasterTagMetadata) = Codec.ReadTags(f.FullName, 1)
                For Each tg As RasterTagMetadata In Tags
                    If tg.Id = 34118 Then   'SeriesUID
                        Dim v As String = Trim(System.Text.Encoding.GetEncoding(932).GetString(tg.GetData()))
                        Info.SeriesUID = Replace(v, vbNullChar, "")
                    End If
                Next
                'コメントメタデータを取得
                Dim metas As Leadtools.RasterCollection(Of RasterCommentMetadata) = Codec.ReadComments(f.FullName, 1)
                For Each meta As RasterCommentMetadata In metas
                    If meta.Type = RasterCommentMetadataType.DateTimeOriginal Then
                        Dim st As String = meta.ToAscii
                        Try
                            Info.ImageDate = st.Substring(0, 4) & "/" & st.Substring(5, 2) & "/" & st.Substring(8, 2)
                        Catch ex As Exception
                            Dim fd As New IO.FileInfo(tFileName)
                            Info.ImageDate = fd.LastWriteTime.ToString("yyyy/MM/dd")
                            fd = Nothing
                        End Try
                    End If
                    If meta.Type = RasterCommentMetadataType.Description Then
                        Info.SourceFile = meta.ToAscii
                    End If
                    If meta.Type = RasterCommentMetadataType.HostComputer Then
                        Select Case meta.ToAscii
                            Case "0" : Info.ImageType = ImageTypeEnum.Other
                            Case "1" : Info.ImageType = ImageTypeEnum.Dental
                            Case "2" : Info.ImageType = ImageTypeEnum.Dental
                            Case "3" : Info.ImageType = ImageTypeEnum.IntraOral
                            Case "4" : Info.ImageType = ImageTypeEnum.CT
                            Case "5" : Info.ImageType = ImageTypeEnum.Other
                            Case Else : Info.ImageType = ImageTypeEnum.Other
                        End Select
                    End If
                    If meta.Type = RasterCommentMetadataType.Model Then
                        Dim s As String = meta.ToAscii
                        Dim ss() As String = Split(s, "\")
                        Info.TW3DSourceDir = ss(ss.Length - 1)
                    End If

                    If meta.Type = RasterCommentMetadataType.Software Then
                        Select Case meta.ToAscii
                            Case "TW6" : Info.ExeID = ExeIDEnum.TW
                            Case "XERA" : Info.ExeID = ExeIDEnum.Xera
                            Case "FINECUBE" : Info.ExeID = ExeIDEnum.FINECUBE
                            Case "FINECUBEE2" : Info.ExeID = ExeIDEnum.FINECUBE
                        End Select
                    End If
                    If meta.Type = RasterCommentMetadataType.Artist Then
                        Info.ID = meta.ToAscii
                    End If
                    If CInt(meta.Type) = 161 Then
                        Info.StudyUID = meta.ToAscii
                    End If
                Next
            Catch ex As Exception
            End Try
            If Info.ID = "" Then Info.ID = System.IO.Path.GetFileNameWithoutExtension(f.Name)
            If Info.ExeID = ExeIDEnum.TW And Info.ImageType = ImageTypeEnum.CT Then Info.ExeID = ExeIDEnum.TW3D
            GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(f.Directory.FullName, IO.Path.GetFileNameWithoutExtension(f.Name) & ".xml"), Info, GetType(ImageInfomation), False)
            If NFil.FileExt(NFil.GetFullPath(f.Directory.FullName, IO.Path.GetFileNameWithoutExtension(f.Name) & ".xml")) Then
                Info.XmlFile = NFil.GetFullPath(f.Directory.FullName, IO.Path.GetFileNameWithoutExtension(f.Name) & ".xml")
            End If
        End If

        If Info.Visible Then IL.Add(f.FullName, Info)

    End Sub

    ''' <summary>
    ''' ファイルリストを作成する
    ''' </summary>
    Private Sub SetPicture()

        If KI Is Nothing Then Return

        Dim PatFolder As String = gr.GetPatientFolder(KI.KaruteNo)
        Dim di As New System.IO.DirectoryInfo(PatFolder)
        IL.Clear()

        IL.KaruteNo = KI.KaruteNo
        '========================================================================
        'DentalExplorerをインストールした場合の旧データのリストアップ
        '========================================================================
        If NFil.FileExt(PatFolder, "DxaInfo.ini") Then
            Dim dxa As NIni = New NIni(NFil.GetFullPath(PatFolder, "DxaInfo.ini"))
            Dim ImgCount As Integer = 0
            Try
                ImgCount = CInt(dxa.GetIniString("Info", "ImgCount", "0"))
            Catch ex As Exception
            End Try
            Dim n As Integer = 1
            Dim fcnt As Integer = 0
            Do
                Dim ImgID As String = dxa.GetIniString(n.ToString, "ImgID", "")
                If ImgID <> "" Then
                    fcnt += 1
                    Dim bi As New System.Windows.Media.Imaging.BitmapImage
                    Dim Info As New ImageInfomation
                    Info.ExeID = ExeIDEnum.TW

                    Dim it As String = dxa.GetIniString(n.ToString, "ImgType", Nothing)
                    If it = "V" Then
                        Info.ImageType = ImageTypeEnum.IntraOral
                    ElseIf it = "O" Then
                        Info.ImageType = ImageTypeEnum.IntraOral
                    ElseIf it = "P" Then
                        Info.ImageType = ImageTypeEnum.Dental
                    ElseIf it = "D" Then
                        Info.ImageType = ImageTypeEnum.Other
                    ElseIf it = "3D" Then
                        Info.ImageType = ImageTypeEnum.CT
                    End If

                    Dim d As String = dxa.GetIniString(n.ToString, "ImgDate", "")
                    If d.Length = 8 Then
                        Info.ImageDate = d.Substring(0, 4) & "/" & d.Substring(4, 2) & "/" & d.Substring(6, 2)
                    End If
                    Info.ID = ImgID
                    Info.SourceFile = Info.ID & "." & dxa.GetIniString(n.ToString, "ImgExt", Nothing)
                    Dim fname As String = NFil.GetFullPath(PatFolder, "Expansion\" & Info.ID & ".jpg")
                    Dim xmlFile As String = NFil.GetFullPath(PatFolder, "Expansion\" & Info.ID & ".xml")
                    Info.XmlFile = xmlFile
                    IL.Add(fname, Info)
                End If
                If fcnt = ImgCount Then Exit Do
                If n = 10000 Then Exit Do
                n += 1
            Loop
        End If

        Dim fis As New List(Of System.IO.FileInfo)
        For Each f As System.IO.FileInfo In di.GetFiles("*.jpg", IO.SearchOption.AllDirectories)
            If CheckLoadFile.CheckLoadFileName(f) Then
                fis.Add(f)
            End If
        Next

        If fis.Count > 1000 Then
            '１０００件以上は確認問い合わせ
            If (MessageBox.Show("対象件数が" & fis.Count & "件です。" & vbCrLf & _
                                "あまりに多い画像は、PCのスペックによって表示しきれず、アプリケーションが異常終了する可能性があります。" & vbCrLf & _
                                "続行してもよろしいですか", "", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No) Then
                Return
            End If
        End If

        For Each f As System.IO.FileInfo In fis
            Try
                LoadFile(f)
            Catch ex As Exception
            End Try
        Next

        If IL.Items.Count > 0 Then
            If Sort = 0 Then
                IL.SortByKind()
            Else
                IL.SortByDate()
            End If
        End If

        IL.SetThumbnail()

    End Sub
#End Region

End Class
