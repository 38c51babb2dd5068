' Imports images for one patient from an external imaging application into the patient's local
' folder, through a native bridge library. Import starts the bridge and minimizes its window, then
' selects the patient by KNo. For each image taken on Satsueibi it writes a JPEG and an XML
' metadata file into the patient's Import subfolder. Callers must set KNo and Satsueibi before
' calling Import, and LastError keeps only the most recent failure message.
Imports System.IO
Imports System.Windows
Imports System.Runtime.InteropServices

Public Class GCImport
    '#Region "P/Invoke定義"
    Public Class GCImportFunction
        ''' <summary>
        ''' SW_SHOWMINIMIZED is the standard Win32 show command for a minimized window. The two
        ''' maximum values are upper array bounds, so the arrays built from them hold 20 and 33
        ''' elements.
        ''' </summary>
        Public Const SW_SHOWMINIMIZED As Integer = 2
        Public Const DX_MAX_INDEX As Integer = 19
        Public Const DX_MAX_TOOTH As Integer = 32

        ''' <summary>
        ''' The code treats a nonzero result from DxStart, and a positive result from the other
        ''' calls, as failure.
        ''' </summary>
        <DllImport("PmBridge.dll")> _
       Public Shared Function DxStart() As UInteger : End Function
        <DllImport("PmBridge.dll")> _
        Public Shared Function DxExit() As Short : End Function
        <DllImport("PmBridge.dll")> _
        Public Shared Function DxSetWindowPlacement(ByVal uShowCmd As UInteger) As UInteger : End Function
        <DllImport("PmBridge.dll")> _
        Public Shared Function DxSelectPatient(ByVal pszPatientID As String, ByRef pnImageCount As Short) As Short : End Function
        ''' <summary>
        ''' The arrays are marshalled In/Out so the native side can fill the caller-allocated
        ''' buffers with image parameters and per-tooth flags.
        ''' </summary>
        <DllImport("PmBridge.dll")> _
       Public Shared Function DxInquireImage(ByVal nIndex As Short, <[In](), Out()> ByVal arrImageParam As Integer(), <[In](), Out()> ByVal arrToothMask As Short()) As Short : End Function
        <DllImport("PmBridge.dll")> _
        Public Shared Function DxGetImage(ByVal nIndex As Short, ByVal nConvertTo8bit As Short, ByVal nEnhance As Short, ByVal nFileFormat As Short, ByVal pszFileName As String) As Short : End Function

    End Class
    '#End Region

    Private _gr As GlobalRegistry
    ''' <summary>
    ''' Supplies the patient folder path for KNo and the shared XML serializer used when saving
    ''' metadata.
    ''' </summary>
    Public Property gr As GlobalRegistry
        Get
            Return _gr
        End Get
        Set
            _gr = Value
        End Set
    End Property
    Private _BS As BaseSettingInfo
    Public Property BS As BaseSettingInfo
        Get
            Return _BS
        End Get
        Set
            _BS = Value
        End Set
    End Property
    ''' <summary>
    ''' Patient identifier passed both to the bridge's patient selection and to the local folder
    ''' lookup.
    ''' </summary>
    Private _KNo As String
    Public Property KNo As String
        Get
            Return _KNo
        End Get
        Set
            _KNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Acts as a filter: only images whose encoded date equals this value are imported. The same
    ''' value is also stamped into each metadata record.
    ''' </summary>
    Private _Satsueibi As Date
    Public Property Satsueibi As Date
        Get
            Return _Satsueibi
        End Get
        Set
            _Satsueibi = Value
        End Set
    End Property
    ''' <summary>
    ''' Overwritten by each failure, so after Import it holds only the last error.
    ''' </summary>
    Private _LastError As String = ""
    Public Property LastError As String
        Get
            Return _LastError
        End Get
        Set
            _LastError = Value
        End Set
    End Property

    Dim Codec As Leadtools.Codecs.RasterCodecs
    ''' <summary>
    ''' The codec is shared with the caller and used to convert the temporary bitmap into a JPEG.
    ''' </summary>
    Public Sub New(gr As GlobalRegistry, BS As BaseSettingInfo, Codec As Leadtools.Codecs.RasterCodecs)
        _gr = gr
        _BS = BS
        Me.Codec = Codec
    End Sub

    ''' <summary>
    ''' Returns False only when the bridge cannot start or the patient cannot be selected. Per-image
    ''' failures are recorded in LastError, and the loop moves on to the next image.
    ''' </summary>
    Public Function Import() As Boolean
        Dim DirectoryPath As String = gr.GetPatientFolder(KNo)
        Dim TmpFolder As String = System.IO.Path.GetTempPath

        Dim ret As Integer
        Dim ImgCount As Integer
        'Openを実行する 戻り値は0が正常終了
        If GCImportFunction.DxStart() <> 0 Then
            LastError = "Romexisを起動できませんでした"
            Return False
        End If
        'ウインドウを非表示にする
        GCImportFunction.DxSetWindowPlacement(CUInt(GCImportFunction.SW_SHOWMINIMIZED))

        'カルテNo選択
        ImgCount = 0
        ' ImgCount is passed ByRef and receives the number of images available for the patient.
        ' Indices 0 to ImgCount-1 are then queried one by one.
        ret = GCImportFunction.DxSelectPatient(KNo, ImgCount)
        If ret > 0 Then
            Select Case ret
                Case 1
                    LastError = "Romexisが起動していません(ECODE=1)"
                Case 2
                    LastError = "Romexisに接続できませんでした(ECODE=2)"
                Case 3
                    LastError = "Romexisにカルテ番号" & KNo & "は登録されていません(ECODE=3)"
                Case Else
                    LastError = "Romexisに接続中にエラーが発生しました(ECODE=" & CStr(ret) & ")"
            End Select
            Return False
        End If

        ' The Import subfolder must exist before any JPEG or XML file is saved into it.
        If Not Directory.Exists(Path.Combine(DirectoryPath, "Import")) Then
            Directory.CreateDirectory(Path.Combine(DirectoryPath, "Import"))
        End If
        For i As Integer = 0 To ImgCount - 1
            ' Each image gets its own Try, so an exception on one image does not stop the
            ' remaining ones.
            Try
                '画像情報を取得する
                Dim iParam As Integer() = New Integer(GCImportFunction.DX_MAX_INDEX) {}
                Dim bToothMask As Short() = New Short(GCImportFunction.DX_MAX_TOOTH) {}
                ret = GCImportFunction.DxInquireImage(CShort(i), iParam, bToothMask)
                If ret > 0 Then
                    LastError = "画像情報取得中にエラーが発生しています(ECODE =  " & CStr(ret) & ")"
                    Continue For
                End If
                ' Element 4 holds the date as an eight-digit number. It is split four, two and two
                ' with slashes so that CDate can compare it with Satsueibi.
                Dim idate As String = CStr(iParam(4))
                Dim filedate As String = ""
                If idate.Length = 8 Then filedate = idate.Substring(0, 4) & "/" & idate.Substring(4, 2) & "/" & idate.Substring(6, 2)

                If CDate(filedate) <> Satsueibi Then
                    Continue For
                End If


                ' Element 10 names both output files, zero-padded to five digits: a value of 42
                ' gives 00042.jpg and 00042.xml.
                Dim DstImgPath As String = System.IO.Path.Combine(DirectoryPath, "Import", String.Format("{0:D5}", iParam(10)) & ".jpg")
                Dim DestInfJPath As String = System.IO.Path.Combine(DirectoryPath, "Import", String.Format("{0:D5}", iParam(10)) & ".xml")
                ' An existing JPEG means the image was already imported, so running Import again
                ' skips it instead of overwriting it.
                If NFil.FileExt(DstImgPath) Then Continue For

                Dim inf As New ImageInfomation
                inf.ImageDate = Satsueibi
                inf.ExeID = ExeIDEnum.GC
                ' Types 3 and 4 both map to Other. Any other type value skips the image before any
                ' file is written.
                Select Case iParam(1)
                    Case 1
                        inf.ImageType = ImageTypeEnum.IntraOral
                    Case 2
                        inf.ImageType = ImageTypeEnum.Dental
                    Case 3
                        inf.ImageType = ImageTypeEnum.Other
                    Case 4
                        inf.ImageType = ImageTypeEnum.Other
                    Case Else
                        Continue For
                End Select
                ' Index 0 of the mask is never read. Mask indices 1 to 32 map in blocks of eight
                ' to two-digit tooth numbers, first digit 1 to 4 and second digit 1 to 8. For
                ' example, index 10 is the second entry of the second block and gives 22, and
                ' index 25 gives 41.
                For nIndex As Integer = 1 To GCImportFunction.DX_MAX_TOOTH
                    ' Toothマスクのビットが立っている画像のみ
                    If bToothMask(nIndex) = 1 Then
                        Dim iTmp As Integer
                        Select Case nIndex
                            Case 1
                                iTmp = 11
                            Case 2
                                iTmp = 12
                            Case 3
                                iTmp = 13
                            Case 4
                                iTmp = 14
                            Case 5
                                iTmp = 15
                            Case 6
                                iTmp = 16
                            Case 7
                                iTmp = 17
                            Case 8
                                iTmp = 18
                            Case 9
                                iTmp = 21
                            Case 10
                                iTmp = 22
                            Case 11
                                iTmp = 23
                            Case 12
                                iTmp = 24
                            Case 13
                                iTmp = 25
                            Case 14
                                iTmp = 26
                            Case 15
                                iTmp = 27
                            Case 16
                                iTmp = 28
                            Case 17
                                iTmp = 31
                            Case 18
                                iTmp = 32
                            Case 19
                                iTmp = 33
                            Case 20
                                iTmp = 34
                            Case 21
                                iTmp = 35
                            Case 22
                                iTmp = 36
                            Case 23
                                iTmp = 37
                            Case 24
                                iTmp = 38
                            Case 25
                                iTmp = 41
                            Case 26
                                iTmp = 42
                            Case 27
                                iTmp = 43
                            Case 28
                                iTmp = 44
                            Case 29
                                iTmp = 45
                            Case 30
                                iTmp = 46
                            Case 31
                                iTmp = 47
                            Case 32
                                iTmp = 48
                        End Select
                        ' Each flagged tooth is marked in the metadata by storing "1" under its
                        ' two-digit number.
                        inf.D(iTmp) = CStr(1)
                    End If
                Next

                'テンポラリフォルダに保存
                Dim SrcFilePath As String = System.IO.Path.Combine(TmpFolder, String.Format("{0:D5}", iParam(10)) & ".bmp")
                'bmpで取得する
                If GCImportFunction.DxGetImage(CShort(i), 0, 1, 2, SrcFilePath) = 0 Then
                    Dim img As Leadtools.RasterImage = Codec.Load(SrcFilePath)
                    ' Saved as a 24-bits-per-pixel JPEG. Its existence is the marker checked on
                    ' later runs.
                    Codec.Save(img, DstImgPath, Leadtools.RasterImageFormat.Jpeg, 24)
                    GlobalRegistry.NXmlClass.SaveXmlClass(DestInfJPath, inf, GetType(ImageInfomation), False)
                    NFil.FileDelete(SrcFilePath)
                End If

            Catch ex As Exception
                ' The message includes the exception text and replaces any earlier error.
                LastError = "画像取得中にエラーが発生しています" & vbCrLf & ex.Message.ToString
            End Try
        Next
        GCImportFunction.DxExit()

        ' Returns True even if some images failed, so callers should inspect LastError to detect
        ' partial failures.
        Return True
    End Function
End Class
