''' <summary>
''' Imports patients and panoramic images from an Access database into the application's patient
''' store, turning each source TIFF into an 8-bit JPEG plus an XML description. CmdStart_Click first
''' maps database patient UIDs to numeric Patient_IDs, optionally creating missing patient records,
''' then walks the Images table and converts each "_UID.tif" found in the chosen folder. Conversion
''' runs through getBitmap8Bit, which fills the shared histogram CLst, derives the cutoff Pos with
''' CalcBuffer from the threshold Shikiichi, and maps pixels with convertBuffer; ConverFile then
''' keeps the left half and saves it. Shikiichi must be set before any conversion, as both button
''' handlers do. CmdOnly1_Click converts a numbered range of files without touching the database.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Histogram with one bucket per 16-bit gray level; zeroed at the start of each getBitmap8Bit
    ''' call, filled by CountBuffer and read by CalcBuffer.
    ''' </summary>
    Private CLst() As Int32 = New Int32(65535) {}
    ''' <summary>
    ''' Upper gray level chosen by CalcBuffer; convertBuffer clips to it and maps it to 255. If
    ''' CalcBuffer finds no crossing, the value from the previous image remains.
    ''' </summary>
    Private Pos As Int32
    Private Codec As New Leadtools.Codecs.RasterCodecs
    ''' <summary>
    ''' Fraction of all pixels that CalcBuffer uses as its target count; taken from tShikiichi by
    ''' implicit conversion, so non-numeric text throws.
    ''' </summary>
    Private Shikiichi As Single

    Private Sub CmdFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdFile.Click
        If OFD.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Me.tFile.Text = OFD.FileName
        End If
    End Sub

    Private Sub CmdFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdFolder.Click
        If FBD.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Me.tFolder.Text = FBD.SelectedPath
        End If
    End Sub
    Private Sub Cmd1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmd1.Click
        If FBD.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Me.t1.Text = FBD.SelectedPath
        End If
    End Sub
    Private Sub CmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdStart.Click

        If MessageBox.Show("開始しますか", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
            Exit Sub
        End If
        ' Read before any conversion because CalcBuffer depends on it.
        Shikiichi = Me.tShikiichi.Text

        Dim BS As BaseSettingInfo
        Dim GR As GlobalRegistry
        Dim f As Boolean = Me.ChkHistogramEqualizeCommand.Checked
        GR = New GlobalRegistry(False, True, False, False)
        BS = GR.BS
        Dim GLst As New Generic.Dictionary(Of Int32, String)
        ' Both the database file and the TIFF folder must exist; Or evaluates both checks.
        If (Not NFil.FileExt(Me.tFile.Text) Or Not NFol.FolderExt(Me.tFolder.Text)) Then
            MessageBox.Show("設定確認")
            Exit Sub
        End If
        ' The form stays disabled while DoEvents runs, so further clicks can't start a second
        ' pass.
        Me.Enabled = False
        Using odb As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" & Me.tFile.Text)
            ' First pass: build the UID-to-Patient_ID map that the Images pass uses to find each
            ' image's patient.
            Dim dt As System.Data.DataTable = odb.GetDataTable("SELECT * FROM Patients")
            If dt IsNot Nothing Then
                PB1.Maximum = dt.Rows.Count
                PB1.Value = 0
                For Each dr As System.Data.DataRow In dt.Rows
                    ' Only rows whose Patient_ID is numeric enter the map; images of other
                    ' patients later fail the lookup and are skipped by the Catch. Add throws on a
                    ' repeated UID and nothing in this handler catches it.
                    If IsNumeric(NGetSqlObject.SetString(dr("Patient_ID"))) Then
                        GLst.Add(NGetSqlObject.SetInteger(dr("UID")), NGetSqlObject.SetString(dr("Patient_ID")))
                        If ChkKanjya.Checked Then
                            Dim Kj As KanjyaItem = GR.GetKanjya(NGetSqlObject.SetString(dr("Patient_ID")), False)
                            ' An empty name is taken to mean the patient is not yet registered;
                            ' patients that already have a name are left as they are.
                            If String.IsNullOrEmpty(Kj.KanjyaMei) Then
                                ' The record is built from database columns: the name is Last_Name
                                ' followed by Given_Name, or Given_Name alone when the surname is
                                ' blank.
                                Kj.KaruteNo = GR.GetPatientNo(NGetSqlObject.SetString(dr("Patient_ID")))
                                If NGetSqlObject.SetString(dr("Last_Name")) <> "" Then
                                    Kj.KanjyaMei = NGetSqlObject.SetString(dr("Last_Name")) & NGetSqlObject.SetString(dr("Given_Name"))
                                Else
                                    Kj.KanjyaMei = NGetSqlObject.SetString(dr("Given_Name"))
                                End If
                                ' Sex "F" sets Sex to 2; anything else sets 1.
                                If NGetSqlObject.SetString(dr("Sex")) = "F" Then
                                    Kj.Sex = 2
                                Else
                                    Kj.Sex = 1
                                End If
                                Kj.Tanjyobi = NGetSqlObject.SetDate(dr("BirthDate"))
                                GR.SetKanjya(Kj)
                            End If

                        End If
                    End If
                    PB1.Value += 1
                    ' Lets the progress bar repaint during the long loop.
                    Application.DoEvents()
                Next
            End If
            PB1.Value = PB1.Maximum
            Application.DoEvents()
            ' Second pass: each image row names its TIFF by UID and its owner by Patient_UID.
            dt = odb.GetDataTable("SELECT * FROM Images")
            If dt IsNot Nothing Then
                PB2.Maximum = dt.Rows.Count
                PB2.Value = 0
                For Each dr As System.Data.DataRow In dt.Rows
                    Try
                        ' Source file is "_" & UID & ".tif" in the chosen folder, e.g. UID 42
                        ' gives "_42.tif".
                        Dim tFile As String = NFil.GetFullPath(tFolder.Text, "_" & NGetSqlObject.SetInteger(dr("UID")) & ".tif")
                        ' Output goes to an Import subfolder of the patient's folder, created on
                        ' first use; the JPEG and XML share the UID as base name.
                        Dim PKNo As String = NFil.GetFullPath(GR.GetPatientFolder(GLst(NGetSqlObject.SetInteger(dr("Patient_UID")))), "Import")
                        If Not System.IO.Directory.Exists(PKNo) Then
                            System.IO.Directory.CreateDirectory(PKNo)
                        End If
                        Dim NewPath As String = NFil.GetFullPath(PKNo, NGetSqlObject.SetInteger(dr("UID")) & ".jpg")
                        Dim XMLPath As String = NFil.GetFullPath(PKNo, NGetSqlObject.SetInteger(dr("UID")) & ".xml")
                        ' A failed conversion skips the XML and the progress step, so the bar may
                        ' stop short until it is filled after the loop.
                        If Not ConverFile(tFile, NewPath, f) Then Continue For
                        Dim [IF] As New ImageInfomation
                        [IF].ID = NGetSqlObject.SetInteger(dr("UID"))
                        [IF].ExeID = ExeIDEnum.XOther
                        ' .Date drops the time of day from SessionDate.
                        [IF].ImageDate = NGetSqlObject.SetDate(dr("SessionDate")).Date
                        [IF].ImageType = ImageTypeEnum.Panorama
                        [IF].KNo = GR.GetPatientNo(GLst(NGetSqlObject.SetInteger(dr("Patient_UID"))))
                        GlobalRegistry.NXmlClass.SaveXmlClass(XMLPath, [IF], GetType(ImageInfomation), False, GR)
                        PB2.Value += 1
                        Application.DoEvents()
                    Catch ex As Exception

                    End Try
                Next
            End If
            PB2.Value = PB2.Maximum
            Me.Enabled = True
            MessageBox.Show("終了しました")
            ' The form closes once the import is done.
            Me.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Returns False when the TIFF is not single-sample or any step throws, True otherwise; the
    ''' JPEG at tFile holds the left half of the image, contrast-stretched by getBitmap8Bit.
    ''' </summary>
    Public Function ConverFile(ByVal sFile As String, ByVal tFile As String, ByVal HistogramEqualizeFlg As Boolean) As Boolean
        Try
            Using bmp As Bitmap = getBitmap8Bit(sFile)
                If bmp Is Nothing Then Return False
                Dim bmp2 As Bitmap
                Dim g As Graphics
                ' Only the left half is kept: width \ 2 columns at full height, drawn 1:1 from the
                ' source rectangle to the destination rectangle.
                bmp2 = New Bitmap(bmp.Width \ 2, bmp.Height)
                g = Graphics.FromImage(bmp2)
                Dim CR As Rectangle = New Rectangle(0, 0, bmp.Width / 2, bmp.Height)
                Dim MR As Rectangle = New Rectangle(0, 0, CR.Width, CR.Height)
                g.DrawImage(bmp, MR, CR, GraphicsUnit.Pixel)
                bmp2.Save(tFile, System.Drawing.Imaging.ImageFormat.Jpeg)
                g.Dispose()
                bmp.Dispose()
                ' With the flag, the half image is converted to a Leadtools image, gray
                ' histogram-equalized, and written to the same path as a 24-bit JPEG, replacing
                ' the file saved above; otherwise the plain half is written again.
                If HistogramEqualizeFlg Then
                    Dim Historam As Leadtools.ImageProcessing.Color.HistogramEqualizeCommand
                    Dim img As Leadtools.RasterImage = Leadtools.Drawing.RasterImageConverter.ConvertFromImage(bmp2, Leadtools.Drawing.ConvertFromImageOptions.None)
                    Historam = New Leadtools.ImageProcessing.Color.HistogramEqualizeCommand(Leadtools.ImageProcessing.Color.HistogramEqualizeType.Gray)
                    Historam.Run(img)
                    Codec.Save(img, tFile, Leadtools.RasterImageFormat.Jpeg, 24)
                Else
                    bmp2.Save(tFile, System.Drawing.Imaging.ImageFormat.Jpeg)
                End If
                bmp2.Dispose()
            End Using
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function
    Public Sub New()
        InitializeComponent()
        ' Leadtools licensing has to be set before any Leadtools call, hence in the constructor,
        ' reading lead.lic next to the executable.
        Leadtools.RasterSupport.SetLicense(NFil.GetFullPath(Application.StartupPath, "lead.lic"), "YOUR-LEADTOOLS-DEVELOPER-KEY")
    End Sub


    ''' <summary>
    ''' Reads every scanline twice: first to count levels into CLst, then, after CalcBuffer sets
    ''' Pos, to convert each row into the 8-bit indexed bitmap. Returns Nothing for images with more
    ''' than one sample per pixel.
    ''' </summary>
    Private Function getBitmap8Bit(ByVal inputName As String) As Bitmap
        Using inputInfo As BitMiracle.LibTiff.Classic.Tiff = BitMiracle.LibTiff.Classic.Tiff.Open(inputName, "r")
            ' Reset so counts from the previous image do not leak into this image's cutoff.
            For I As Int32 = 0 To 65535
                CLst(I) = 0
            Next
            Dim v As BitMiracle.LibTiff.Classic.FieldValue()
            v = inputInfo.GetField(BitMiracle.LibTiff.Classic.TiffTag.IMAGELENGTH)
            Dim height As Integer = v(0).ToInt()
            v = inputInfo.GetField(BitMiracle.LibTiff.Classic.TiffTag.IMAGEWIDTH)
            Dim width As Integer = v(0).ToInt()
            v = inputInfo.GetField(BitMiracle.LibTiff.Classic.TiffTag.BITSPERSAMPLE)
            Dim bitsPerSample As Short = v(0).ToShort()
            v = inputInfo.GetField(BitMiracle.LibTiff.Classic.TiffTag.SAMPLESPERPIXEL)
            Dim samplesPerPixel As Short = v(0).ToShort
            ' Only single-channel (grayscale) TIFFs are handled.
            If samplesPerPixel <> 1 Then Return Nothing
            v = inputInfo.GetField(BitMiracle.LibTiff.Classic.TiffTag.PHOTOMETRIC)
            Dim photo As BitMiracle.LibTiff.Classic.Photometric = v(0).ToInt()


            Dim scanlineSize As Integer = inputInfo.ScanlineSize()
            Dim buffer(scanlineSize - 1) As Byte

            Dim result As New Bitmap(width, height, Imaging.PixelFormat.Format8bppIndexed)
            Dim buffer8Bit() As Byte = Nothing
            ' The first pass locks each row without writing to it; only the counts matter here.
            For i As Integer = 0 To height - 1
                ' next two lines specify rectangle which is locked in memory
                Dim rect As New Rectangle(0, i, width, 1)
                Dim bitsData As Imaging.BitmapData = result.LockBits(rect, Imaging.ImageLockMode.WriteOnly, _
                                                                     Imaging.PixelFormat.Format8bppIndexed)

                ' if our row has padding then skip that bytes
                If buffer8Bit Is Nothing Then
                    buffer8Bit = New Byte(bitsData.Stride - 1) {}
                Else
                    Array.Clear(buffer8Bit, 0, buffer8Bit.Length)
                End If

                ' read given row of pixels
                inputInfo.ReadScanline(buffer, i)

                ' Each row adds into the shared histogram.
                CountBuffer(buffer)
                result.UnlockBits(bitsData)
            Next i
            ' Needs the complete histogram, so it runs only after all rows are counted.
            CalcBuffer()
            For i As Integer = 0 To height - 1
                ' next two lines specify rectangle which is locked in memory
                Dim rect As New Rectangle(0, i, width, 1)
                Dim bitsData As Imaging.BitmapData = result.LockBits(rect, Imaging.ImageLockMode.WriteOnly, _
                                                                     Imaging.PixelFormat.Format8bppIndexed)

                ' if our row has padding then skip that bytes
                If buffer8Bit Is Nothing Then
                    buffer8Bit = New Byte(bitsData.Stride - 1) {}
                Else
                    Array.Clear(buffer8Bit, 0, buffer8Bit.Length)
                End If

                ' read given row of pixels
                inputInfo.ReadScanline(buffer, i)

                convertBuffer(buffer, buffer8Bit)
                ' Copies Stride bytes, which covers the row's width plus any padding.
                Runtime.InteropServices.Marshal.Copy(buffer8Bit, 0, bitsData.Scan0, buffer8Bit.Length)
                result.UnlockBits(bitsData)
            Next i

            ' in 8-bpp image are used only 256 levels of gray and each level
            ' have to be converted to Color structure
            Dim pal As Imaging.ColorPalette = result.Palette
            For j As Integer = 0 To 255
                pal.Entries(j) = Color.FromArgb(j, j, j)
            Next j

            ' it is not enough just to set required colors in palette
            ' it is also necessary to update Bitmap.Palette with changed palette
            result.Palette = pal

            Return result
        End Using
    End Function

    ''' <summary>
    ''' Treats the scanline as 16-bit little-endian samples, low byte first, e.g. bytes 0x34, 0x12
    ''' give level 0x1234 = 4660. Assumes an even byte count.
    ''' </summary>
    Private Sub CountBuffer(ByVal buffer As Byte())
        Dim j As Int32
        j = 0
        While j < buffer.Length
            Dim v1 As Int32 = CType(buffer(j), Int32)
            j += 1
            v1 = v1 + (CType(buffer(j), Int32) << 8)
            j += 1

            Me.CLst(v1) += 1

        End While
    End Sub
    ''' <summary>
    ''' Sums all counts, then accumulates from level 65535 downward, starting from the count at
    ''' level 0, and sets Pos to the first level where the running total exceeds SumV * Shikiichi.
    ''' Example: 1,000,000 pixels, Shikiichi 0.01, none at level 0: TargetV is 10,000, so Pos lands
    ''' where the brightest 10,000 pixels are passed and roughly the top 1% saturates at 255.
    ''' </summary>
    Private Sub CalcBuffer()
        Dim MaxV As Int32
        MaxV = CLst(0)
        Dim SumV As Int32 = 0
        For I As Int32 = 0 To 65535
            SumV += CLst(I)
        Next
        ' The Single result is rounded when stored in Int32.
        Dim TargetV As Int32 = SumV * Shikiichi
        For I As Int32 = 65535 To 1 Step -1
            MaxV += CLst(I)
            If MaxV > TargetV Then
                Pos = I
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clips each 16-bit level to Pos and scales linearly so Pos maps to 255: since 65535 = 257 *
    ''' 255, the divisor equals Pos / 255. Example with Pos = 30000: divisor about 117.65, level
    ''' 15000 gives 127, any level at or above 30000 gives 255.
    ''' </summary>
    Private Sub convertBuffer(ByVal buffer As Byte(), ByVal buffer8Bit As Byte())
        Dim j As Int32
        j = 0
        Dim K As Int32 = 0
        While j < buffer.Length
            Dim v1 As Int32 = CType(buffer(j), Int32)
            j += 1
            v1 = v1 + (CType(buffer(j), Int32) << 8)
            j += 1
            Dim V As Int32
            If v1 > Pos Then v1 = Pos
            V = Math.Floor(v1 / (257 * Pos / 65535))
            If V > 255 Then
                V = 255
            ElseIf V < 0 Then
                V = 0
            End If
            ' K counts pixels, so buffer8Bit gets one byte per pixel while j steps two bytes.
            buffer8Bit(K) = V

            K += 1


        End While
    End Sub

    ''' <summary>
    ''' Converts "_N.tif" for each N from tOnly1 to tOnly2 into "N.jpg" in folder t1, with no
    ''' database or XML; ConverFile's result is ignored.
    ''' </summary>
    Private Sub CmdOnly1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOnly1.Click
        If Me.tOnly1.Text = "" Then
            MessageBox.Show("特定番号を入れてください")
            Exit Sub
        End If
        If Me.tOnly2.Text = "" Then
            ' A blank end number means only the start number is converted.
            Me.tOnly2.Text = Me.tOnly1.Text
        End If
        Shikiichi = Me.tShikiichi.Text
        For index As Int32 = CInt(Me.tOnly1.Text) To CInt(Me.tOnly2.Text)
            Dim f As Boolean = Me.ChkHistogramEqualizeCommand.Checked
            Dim tFile As String = NFil.GetFullPath(tFolder.Text, "_" & index & ".tif")
            Dim NewPath As String = NFil.GetFullPath(Me.t1.Text, index & ".jpg")
            ConverFile(tFile, NewPath, f)
        Next
    End Sub
End Class
