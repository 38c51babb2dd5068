' Converts picture-management data from the Access database Data.mdb under NDFolder into this
' program's XML masters and patient folders. Picture first merges lookup tables (print titles,
' case categories, case images, remarks, face images) into XML masters, but only on a full run
' where KanjyaCode is 0. It then refills FusenLst from the tag table on every run. Finally it
' walks the PICTURE rows, writing an XML description for each image and copying or moving the
' image, and any video, into the patient's OralT folder. Check boxes on the form choose move or
' copy, thumbnails, skipping ADR_NAME rows, and whether to stop after many errors; progress and
' error counts go to PB, LblStatus and TotalErrorCount.
Imports System.IO
Imports BaseSetting
Imports Leadtools
Imports Leadtools.Codecs

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False only when the error limit aborts the picture loop; otherwise it returns True
    ''' even after single failures, which are logged and flagged through ErrFlg for masters or
    ''' counted in TotalErrorCount for pictures. The connection uses Jet OLE DB 4.0.
    ''' </summary>
    Private Function Picture() As Boolean
        Using NOleDb1 As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" & Path.Combine(NDFolder, "Data.mdb"))


            If KanjyaCode = 0 Then
            End If

            LblStatus.Text = "写真管理マスタ情報をコンバート中です"

            ' A Nothing result from LoadXmlClass is replaced by an empty list, so the merges below
            ' start from an empty master.
            Dim BikoLst As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(gr.GetBaseFolder, "Master\PictureTitle.xml"), GetType(List(Of BikoMasterItem)))

            Dim Update As Boolean = False
            If BikoLst Is Nothing Then
                BikoLst = New List(Of BikoMasterItem)
                Update = True
            End If

            Dim PictureKbnLst As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(gr.GetBaseFolder, "Master\SyoreiKbn.xml"), GetType(List(Of BikoMasterItem)))
            ' Update is reset after each load, so only a missing Fusen.xml leaves it True
            ' afterwards. Below it is shared rather than reset, so once one master section sets
            ' it, every later section's save condition is also True.
            Update = False
            If PictureKbnLst Is Nothing Then
                PictureKbnLst = New List(Of BikoMasterItem)
                Update = True
            End If
            Dim Sy As Syorei = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(gr.GetBaseFolder, "Master\Syorei.xml"), GetType(Syorei))
            Update = False
            If Sy Is Nothing Then
                Sy = New Syorei
                Update = True
            End If
            ' Sy.Items can be Nothing even in a loaded Syorei, and the SYOREI merge needs a list
            ' to search and add to.
            If Sy.Items Is Nothing Then Sy.Items = New List(Of SyoreiItem)

            Dim PictureBikoLst As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(gr.GetBaseFolder, "Master\PictureBiko.xml"), GetType(List(Of BikoMasterItem)))
            Update = False
            If PictureBikoLst Is Nothing Then
                PictureBikoLst = New List(Of BikoMasterItem)
                Update = True
            End If

            Dim FusenMstLst As List(Of BikoMasterItem) = GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(gr.GetBaseFolder, "Master\Fusen.xml"), GetType(List(Of BikoMasterItem)))
            Update = False
            If FusenMstLst Is Nothing Then
                FusenMstLst = New List(Of BikoMasterItem)
                Update = True
            End If

            Dim dt As DataTable

            ' Only a full conversion (KanjyaCode 0) rebuilds the masters and face images; a
            ' single-patient run goes straight to the tag table and that patient's pictures.
            If KanjyaCode = 0 Then
                dt = NOleDb1.GetDataTable("SELECT * FROM PRINT_MEISYO ")
                If dt IsNot Nothing Then
                    For Each dr As DataRow In dt.Rows
                        ' Names are matched exactly, so a name repeated across PRINT_MEISYO rows
                        ' is added to PictureTitle.xml at most once.
                        Dim Title As IEnumerable(Of BikoMasterItem) = BikoLst.Where(Function(x) x.Meisyo = NGetSqlObject.SetString(dr.Item("MEISYO")))
                        If Title.FirstOrDefault Is Nothing Then
                            Dim Item As New BikoMasterItem
                            Item.Meisyo = NGetSqlObject.SetString(dr.Item("MEISYO"))
                            BikoLst.Add(Item)
                            Update = True
                        End If
                    Next
                    If Update AndAlso GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetBaseFolder, "Master\PictureTitle.xml"), BikoLst, GetType(List(Of BikoMasterItem)), False) = False Then
                        Log.WriteLine("写真管理印刷物タイトルマスタを保存できませんでした")
                        ErrFlg = True
                    End If
                End If

                dt = NOleDb1.GetDataTable("SELECT * FROM SYOREI_KOMOKU WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")
                ' Maps active SYOREI_KOMOKU IDs to category names for the SYOREI pass;
                ' Dictionary.Add throws if two active rows share an ID.
                Dim SyoreiKBNlst As New Dictionary(Of Integer, String)
                If dt IsNot Nothing Then
                    For Each dr As DataRow In dt.Rows
                        SyoreiKBNlst.Add(NGetSqlObject.SetInteger(dr.Item("ID")), NGetSqlObject.SetString(dr.Item("MEISYO")))
                        Dim Kbn As IEnumerable(Of BikoMasterItem) = PictureKbnLst.Where(Function(x) x.Meisyo = NGetSqlObject.SetString(dr.Item("MEISYO")))
                        ' The dashed entry stays in SyoreiKBNlst, so SYOREI rows of that category
                        ' still resolve, but it is not added to the category master.
                        If Kbn.FirstOrDefault Is Nothing AndAlso NGetSqlObject.SetString(dr.Item("MEISYO")) <> "---------------------------" Then
                            Dim Item As New BikoMasterItem
                            Item.Meisyo = NGetSqlObject.SetString(dr.Item("MEISYO"))
                            PictureKbnLst.Add(Item)
                            Update = True
                        End If
                    Next
                    If Update AndAlso GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetBaseFolder, "Master\SyoreiKbn.xml"), PictureKbnLst, GetType(List(Of BikoMasterItem)), False) = False Then
                        Log.WriteLine("写真管理症例区分マスタを保存できませんでした")
                        ErrFlg = True
                    End If
                End If

                dt = NOleDb1.GetDataTable("SELECT * FROM SYOREI WHERE MUKO_FLG = 0  ")
                If dt IsNot Nothing Then
                    For Each dr As DataRow In dt.Rows
                        ' Rows whose SYUBETSU is not an active category are skipped. Existing
                        ' items are matched on category name plus case name, so rerunning adds no
                        ' duplicates.
                        If SyoreiKBNlst.ContainsKey(NGetSqlObject.SetInteger(dr.Item("SYUBETSU"))) Then
                            Dim SyItem As IEnumerable(Of SyoreiItem) = Sy.Items.Where(Function(x) x.Kbn = SyoreiKBNlst(NGetSqlObject.SetInteger(dr.Item("SYUBETSU"))) AndAlso x.Meisyo = NGetSqlObject.SetString(dr.Item("NAME")))
                            If SyItem.FirstOrDefault Is Nothing Then
                                ' MaxID is advanced before the image is checked, so a missing or
                                ' unconvertible TIFF still uses up an ID. For example, with MaxID
                                ' 7 the next case gets ID 8 and is written as Master\Syorei\8.jpg.
                                Sy.MaxID += 1
                                Dim Item As New SyoreiItem
                                Item.Kbn = SyoreiKBNlst(NGetSqlObject.SetInteger(dr.Item("SYUBETSU")))
                                Item.Meisyo = NGetSqlObject.SetString(dr.Item("NAME"))
                                Item.ID = Sy.MaxID
                                Dim SrcFN As String = NFil.GetFullPath(NDFolder, "DATA\SYOREI\" & NGetSqlObject.SetInteger(dr.Item("ID")) & ".tif")
                                Dim DstFN As String = NFil.GetFullPath(gr.GetBaseFolder, "Master\Syorei\" & Item.ID & ".jpg")
                                ' The source TIFF is named by the SYOREI row ID. The item joins
                                ' Sy.Items only after its 24-bit JPEG is saved. A missing TIFF
                                ' still sets Update without adding an item, while a load or save
                                ' exception skips both.
                                If NFil.FileExt(SrcFN) Then
                                    Try
                                        Dim ras As Leadtools.RasterImage = codec.Load(SrcFN)
                                        Directory.CreateDirectory(Path.GetDirectoryName(DstFN))
                                        codec.Save(ras, DstFN, RasterImageFormat.Jpeg, 24)
                                        Sy.Items.Add(Item)
                                    Catch ex As Exception
                                        Continue For
                                    End Try
                                End If
                                Update = True
                            End If
                        End If
                    Next
                    If Update AndAlso GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetBaseFolder, "Master\Syorei.xml"), Sy, GetType(Syorei), False) = False Then
                        Log.WriteLine("写真管理症例マスタを保存できませんでした")
                        ErrFlg = True
                    End If
                End If

                dt = NOleDb1.GetDataTable("SELECT * FROM BIKO ")
                If dt IsNot Nothing Then
                    ' BikoNo counts every BIKO row, matched or not, so a new remark's Meisyo is
                    ' its 1-based row position in full-width digits; for example, the third row
                    ' gives "３".
                    Dim BikoNo As Integer = 1
                    For Each dr As DataRow In dt.Rows
                        Dim Biko As IEnumerable(Of BikoMasterItem) = PictureBikoLst.Where(Function(x) x.Biko = NGetSqlObject.SetString(dr.Item("BIKO")))
                        If Biko.FirstOrDefault Is Nothing Then
                            Dim Item As New BikoMasterItem
                            Item.Meisyo = StrConv(CStr(BikoNo), VbStrConv.Wide)
                            Item.Biko = NGetSqlObject.SetString(dr.Item("BIKO"))
                            PictureBikoLst.Add(Item)
                            Update = True
                        End If
                        BikoNo += 1
                    Next
                    If Update AndAlso GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetBaseFolder, "Master\PictureBiko.xml"), PictureBikoLst, GetType(List(Of BikoMasterItem)), False) = False Then
                        Log.WriteLine("写真管理印刷備考マスタを保存できませんでした")
                        ErrFlg = True
                    End If
                End If

                Dim FaceDir As New DirectoryInfo(Path.Combine(NDFolder, "FACE"))
                ' Each FACE TIFF is named by patient number, so CInt needs a numeric file name.
                ' GetKanjya returning "" means no patient code, and that file is skipped.
                For Each fi As FileInfo In FaceDir.GetFiles("*.tif")
                    Dim KCD As String = GetKanjya(CInt(Path.GetFileNameWithoutExtension(fi.Name)))
                    If KCD = "" Then Continue For
                    Dim FaceJ As String = NFil.GetFullPath(gr.GetPatientFolder(KCD), "face.jpg")
                    Dim FaceX As String = NFil.GetFullPath(gr.GetPatientFolder(KCD), "face.xml")
                    Dim FaceInfo As New ImageInfomation
                    FaceInfo.ImageDate = Today
                    FaceInfo.ImageType = ImageTypeEnum.Other
                    FaceInfo.ExeID = ExeIDEnum.Picture
                    ' The TIFF file is copied unchanged under the name face.jpg, and face.xml,
                    ' dated today, is written only when FileCopy reports success.
                    If NFil.FileCopy(fi.FullName, FaceJ, False) Then
                        GlobalRegistry.NXmlClass.SaveXmlClass(FaceX, FaceInfo, GetType(ImageInfomation), False)
                    End If
                Next
            End If

            ' FusenLst is refilled on every run, including single-patient runs, because the
            ' picture loop resolves KOMOKU tag IDs through GetFusen. New names reach Fusen.xml
            ' only on a full run.
            FusenLst.Clear()
            dt = NOleDb1.GetDataTable("SELECT * FROM KOMOKU WHERE MUKO_FLG = 0 ORDER BY SORT_NO ")
            If dt IsNot Nothing Then
                For Each dr As DataRow In dt.Rows
                    Dim Fsn As IEnumerable(Of BikoMasterItem) = FusenMstLst.Where(Function(x) x.Meisyo = NGetSqlObject.SetString(dr.Item("MEISYO")))
                    If Fsn.FirstOrDefault Is Nothing AndAlso KanjyaCode = 0 Then
                        Dim Item As New BikoMasterItem
                        Item.Meisyo = NGetSqlObject.SetString(dr.Item("MEISYO"))
                        FusenMstLst.Add(Item)
                        Update = True
                    End If
                    ' Every active KOMOKU row goes into FusenLst under its KANRI_ID, whether or
                    ' not its name was already in the master.
                    FusenLst.Add(NGetSqlObject.SetInteger(dr.Item("KANRI_ID")), NGetSqlObject.SetString(dr.Item("MEISYO")))
                Next
                If Update AndAlso GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(gr.GetBaseFolder, "Master\Fusen.xml"), FusenMstLst, GetType(List(Of BikoMasterItem)), False) = False Then
                    Log.WriteLine("写真管理症例区分マスタを保存できませんでした")
                    ErrFlg = True
                End If
            End If

            Dim StdLst As List(Of StdMovie) = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\StdMovie.xml"), GetType(List(Of StdMovie)))
            If StdLst Is Nothing Then StdLst = New List(Of StdMovie)

            ' Resetting here makes the final save check reflect only StdLst entries added in the
            ' picture loop.
            Update = False


            LblStatus.Text = "写真管理データをコンバート中です"

            If KanjyaCode = 0 Then
                dt = NOleDb1.GetDataTable("SELECT * FROM PICTURE WHERE MUKO_FLG = 0 ")
            Else
                dt = NOleDb1.GetDataTable("SELECT * FROM PICTURE WHERE MUKO_FLG = 0 AND KANJYA_NO = " & KanjyaCode)
            End If


            If dt IsNot Nothing Then

                ' Maximum is one above the row count, so one increment per row stays within range.
                PB.Maximum = dt.Rows.Count + 1
                PB.Value = 0
                TotalErrorCount = 0
                For Each dr As DataRow In dt.Rows
                    Dim KCD As String = GetKanjya(NGetSqlObject.SetInteger(dr.Item("KANJYA_NO")))
                    If KCD = "" Then
                        PB.Value += 1
                        Continue For
                    End If
                    If NGetSqlObject.SetInteger(dr.Item("MUKO_FLG")) = 1 Then
                        PB.Value += 1
                        Continue For
                    End If
                    ' With ChkX ticked, rows that have an ADR_NAME, which would otherwise become
                    ' Dental images, are left out.
                    If ChkX.Checked And NGetSqlObject.SetString(dr.Item("ADR_NAME")) <> "" Then
                        PB.Value += 1
                        Continue For
                    End If


                    Dim ImageInfo As New ImageInfomation
                    Dim Ext As String = ""

                    ' The PICTURE number is zero-padded to six digits; for example, 42 gives
                    ' "000042". That ID names the source file, the XML, the JPEG and any video.
                    ImageInfo.ID = String.Format("{0:D6}", NGetSqlObject.SetInteger(dr.Item("PICTURE")))
                    ImageInfo.KNo = KCD

                    Dim FN As String = NFil.GetFullPath(NDFolder, "DATA\" & NGetSqlObject.SetInteger(dr.Item("KANJYA_NO")) & "\" & ImageInfo.ID & ".jpg")

                    ' Rows whose source JPEG is missing are skipped here without advancing PB.
                    If NFil.FileExt(FN) = False Then Continue For


                    ' AVI_FLG chooses the program ID and video extension. For videos the .jpg
                    ' above is still copied as the still image, while the video itself is FN1 with
                    ' Ext. A value outside 0 to 4 leaves Ext empty and ExeID unchanged.
                    Select Case NGetSqlObject.SetInteger(dr.Item("AVI_FLG"))
                        Case 0 '画像
                            ImageInfo.ExeID = ExeIDEnum.Picture
                            Ext = ".jpg"
                        Case 1 'アビ
                            ImageInfo.ExeID = ExeIDEnum.VideoOld
                            Ext = ".avi"
                        Case 2 'ワンモア動画
                            ImageInfo.ExeID = ExeIDEnum.VideoOther
                            Ext = ".wmv"
                        Case 3 'ワンモア動画
                            ImageInfo.ExeID = ExeIDEnum.VideoOther
                            Ext = ".mpg"
                        Case 4 'ワンモア動画
                            ImageInfo.ExeID = ExeIDEnum.VideoOther
                            Ext = ".avi"
                    End Select

                    ' Still images with an ADR_NAME become Dental, and all other still images
                    ' become IntraOral.
                    If NGetSqlObject.SetInteger(dr.Item("AVI_FLG")) > 0 Then
                        ImageInfo.SourceFile = ImageInfo.ID & Ext
                        ImageInfo.ImageType = ImageTypeEnum.Video
                    Else
                        If NGetSqlObject.SetString(dr.Item("ADR_NAME")) <> "" Then
                            ImageInfo.ImageType = ImageTypeEnum.Dental
                        Else
                            ImageInfo.ImageType = ImageTypeEnum.IntraOral
                        End If
                    End If
                    ImageInfo.ImageDate = NGetSqlObject.SetDate(dr.Item("SATSUEIBI"))
                    ImageInfo.Biko = NGetSqlObject.SetString(dr.Item("BIKO"))

                    ' Three specific remark texts replace the ExeID chosen from AVI_FLG with
                    ' Plaque, Pocket or KokuJyoho.
                    If ImageInfo.Biko = "プラーク図" Then
                        ImageInfo.ExeID = ExeIDEnum.Plaque
                    ElseIf ImageInfo.Biko = "ポケット図" Then
                        ImageInfo.ExeID = ExeIDEnum.Pocket
                    ElseIf ImageInfo.Biko = "口腔内歯列図" Then
                        ImageInfo.ExeID = ExeIDEnum.KokuJyoho
                    End If

                    ImageInfo.Visible = True


                    Dim Fusen As String = NGetSqlObject.SetString(dr.Item("KOMOKU"))
                    If Fusen <> "" Then
                        Dim FSN() As String = Fusen.Split(CChar(","))
                        If ImageInfo.Fusen Is Nothing Then ImageInfo.Fusen = New List(Of String)
                        ' Each comma-separated item is looked up as one tag ID, e.g. "2,12"
                        ' gives IDs 2 and 12.
                        For lp As Integer = 0 To FSN.Length - 1
                            Dim strID As String = FSN(lp)
                            ' Non-numeric items, and IDs that GetFusen maps to "", are dropped
                            ' without logging.
                            If IsNumeric(strID) Then
                                Dim FsnID As String = GetFusen(CInt(strID))
                                If FsnID <> "" Then
                                    ImageInfo.Fusen.Add(FsnID)
                                End If
                            End If
                        Next
                    End If

                    ' SHISHIKI1 to SHISHIKI4 each supply eight one-character values under key
                    ' row*10+position+1, so SHISHIKI1 fills D(11) to D(18) and SHISHIKI4 fills
                    ' D(41) to D(48). A string shorter than eight characters makes Substring
                    ' throw, and nothing in Picture catches it.
                    For lp As Integer = 1 To 4
                        Dim Str As String = NGetSqlObject.SetString(dr.Item("SHISHIKI" & lp))
                        For lp2 As Integer = 0 To 7
                            ImageInfo.D(lp * 10 + lp2 + 1) = Str.Substring(lp2, 1)
                        Next
                    Next


                    If NFil.FileExt(FN) = False Then
                        PB.Value += 1
                        Continue For
                    End If

                    Dim FNJ As String = NFil.GetFullPath(gr.GetPatientFolder(KCD), "OralT\" & ImageInfo.ID & ".jpg")
                    Dim FNX As String = NFil.GetFullPath(gr.GetPatientFolder(KCD), "OralT\" & ImageInfo.ID & ".xml")
                    Dim FNV As String = NFil.GetFullPath(gr.GetPatientFolder(KCD), "OralT\" & ImageInfo.ID & Ext)

                    ' Rows flagged as sample videos are registered once in StdLst, matched by
                    ' base-relative JPEG path through PathCompare, with the XML and video paths
                    ' stored relative in the same way.
                    If NGetSqlObject.SetInteger(dr.Item("SAMPLE_AVI_FLG")) = 1 Then
                        Dim Jpeg As StdMovie = StdLst.Where(Function(x) NFil.PathCompare(x.Jpeg, GetDynamicFileName(FNJ, gr.GetBaseFolder))).FirstOrDefault
                        If Jpeg Is Nothing Then
                            Jpeg = New StdMovie
                            Jpeg.Jpeg = GetDynamicFileName(FNJ, gr.GetBaseFolder)
                            Jpeg.XML = GetDynamicFileName(FNX, gr.GetBaseFolder)
                            Jpeg.Video = GetDynamicFileName(FNV, gr.GetBaseFolder)
                            StdLst.Add(Jpeg)
                            Update = True
                        End If
                    End If

                    Dim FN1 As String = NFil.GetFullPath(NDFolder, "DATA\" & NGetSqlObject.SetInteger(dr.Item("KANJYA_NO")) & "\" & ImageInfo.ID & Ext)

                    ' A failed folder creation is logged and counted, but the row carries on, so
                    ' the XML save below will most likely fail and be counted again.
                    If NFol.FolderExt(Path.GetDirectoryName(FNJ)) = False Then
                        Try
                            Directory.CreateDirectory(Path.GetDirectoryName(FNJ))
                        Catch ex As Exception
                            Log.WriteLine("（写真管理）" & Path.GetDirectoryName(FNJ) & "フォルダを作成できません")
                            TotalErrorCount += 1
                        End Try
                    End If

                    Try
                        Dim fi As New IO.FileInfo(FN)
                        ' Source files under 10 bytes, or whose size cannot be read, are skipped
                        ' without counting an error or advancing PB.
                        If fi.Length < 10 Then Continue For
                    Catch ex As Exception
                        Continue For
                    End Try

                    ' The XML is written before any file is touched, so a failed write leaves the
                    ' source image in place. With ChkMove the sources are moved; otherwise they
                    ' are copied with overwrite.
                    If GlobalRegistry.NXmlClass.SaveXmlClass(FNX, ImageInfo, GetType(ImageInfomation), False) = False Then
                        PictureError(ImageInfo, KCD)
                        TotalErrorCount += 1
                    Else
                        Try
                            If ChkMove.Checked Then
                                File.Move(FN, FNJ)
                                If ImageInfo.ImageType = ImageTypeEnum.Video Then File.Move(FN1, FNV)
                            Else
                                File.Copy(FN, FNJ, True)
                                If ImageInfo.ImageType = ImageTypeEnum.Video Then File.Copy(FN1, FNV, True)
                            End If

                            Dim fn2 As CodecsImageInfo = codec.GetInformation(FNJ, False)

                            ' Files that are neither plain JPEG nor ExifJpeg422 are reloaded and
                            ' saved in place as 24-bit JPEG, so the .jpg name matches the content.
                            If fn2.Format <> RasterImageFormat.Jpeg And fn2.Format <> RasterImageFormat.ExifJpeg422 Then
                                Dim ras As Leadtools.RasterImage = codec.Load(FNJ)
                                codec.Save(ras, FNJ, RasterImageFormat.Jpeg, 24)
                                ras.Dispose()
                            End If
                            fn2.Dispose()

                            ' The video, JPEG and XML all get the shooting date from SATSUEIBI as
                            ' their last write time.
                            If ImageInfo.ImageType = ImageTypeEnum.Video Then
                                Dim fi As New IO.FileInfo(FNV)
                                fi.LastWriteTime = ImageInfo.ImageDate
                            End If
                            Dim fi2 As New IO.FileInfo(FNJ)
                            fi2.LastWriteTime = ImageInfo.ImageDate

                            Dim fi3 As New IO.FileInfo(FNX)
                            fi3.LastWriteTime = ImageInfo.ImageDate
                            'oraltにサムネイル用データを作成するかどうか
                            If ChkThum.Checked Then
                                ' Thumbnails are built from the copied JPEG into the Thumbnail and
                                ' Thumbnail500 folders under OralT.
                                Dim FN500 As String = Path.Combine(gr.GetPatientFolder(KCD), "OralT", "Thumbnail500", ImageInfo.ID & ".jpg")
                                Dim FN400 As String = Path.Combine(gr.GetPatientFolder(KCD), "OralT", "Thumbnail", ImageInfo.ID & ".jpg")

                                MakeThumbnail.GetThumImage(FNJ, FN400)
                                MakeThumbnail.GetThumImage500(FNJ, FN500)
                            End If

                        Catch ex As Exception
                            PictureError(ImageInfo, KCD)
                            TotalErrorCount += 1
                        End Try
                    End If
                    ' Once more than 100 errors are counted and ChkError is unticked, Picture
                    ' returns before StdMovie.xml is saved; the Using block still disposes
                    ' NOleDb1.
                    If TotalErrorCount > 100 And ChkError.Checked = False Then
                        Log.WriteLine("（写真管理）エラーが多い為中断しました")
                        Return False
                    End If

                    PB.Value += 1
                    ' DoEvents lets the form repaint PB and LblStatus during this long loop on the
                    ' UI thread.
                    Application.DoEvents()
                Next
            End If
            ' StdMovie.xml is written only when the loop added a sample entry.
            If Update Then GlobalRegistry.NXmlClass.SaveXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\StdMovie.xml"), StdLst, GetType(List(Of StdMovie)), False)

            NOleDb1.CloseConnection()

        End Using

        Return True
    End Function

    ''' <summary>
    ''' Appends a backslash to bf if it has none, then removes every occurrence of it from Fn; for
    ''' example, "C:\Base\P1\OralT\000042.jpg" with "C:\Base" gives "P1\OralT\000042.jpg". Replace
    ''' compares case-sensitively by default, so a base folder that differs in case is left in the
    ''' result.
    ''' </summary>
    Private Function GetDynamicFileName(ByVal Fn As String, ByVal bf As String) As String
        If Strings.Right(bf, 1) <> "\" Then bf = bf & "\"
        Return Replace(Fn, bf, "")
    End Function

End Class
