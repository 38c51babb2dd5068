' Turns plaque, pocket, tooth-condition and quotation records into chart images that are either
' saved to a file or returned as Image objects. Most functions create one KokuImage, BateiImage,
' MakePlaque or MakePocket in a Using block and copy per-tooth values into it for teeth 11–18,
' 21–28, 31–38 and 41–48. They then set colors and mode flags from BaseSettingInfo and build, draw
' and save or read back the picture. Six-site pocket charts draw sites 1–3 and then sites 4–6 on
' one KokuImage by swapping its arrays between passes. When HantenFlg is set, KokuImage charts
' call Hanten instead of MakeShiretsuImages for the first pass.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Leadtools
Imports Leadtools.Codecs
Imports Leadtools.ImageProcessing
''' <summary>
''' Has only Shared functions and the nested PocketReturnImage, and keeps no fields, so nothing
''' carries over between calls. Each call builds its own drawing object and disposes it when its
''' Using block ends.
''' </summary>
Public Class Ope


    ''' <summary>
    ''' Renders the plaque chart through BateiImage and saves it to Filename. Returns True only when
    ''' MakeBateiImages succeeds and SaveBatei reports success. A failed build, a failed save or any
    ''' exception yields False, including an invalid HTML color in the plaque background setting.
    ''' </summary>
    Public Shared Function PlaqueImage(gr As GlobalRegistry, BS As BaseSettingInfo, pj As PlaqueItem, Filename As String) As Boolean
        Try
            Using bm As New BateiImage(False)
                bm.PlaquePictureMoreContrast = BS.PlaquePictureMoreContrast
                bm.BackColor = System.Drawing.ColorTranslator.FromHtml(BS.ColorInfo.PlaqueBackground)
                ' A tooth number is the quadrant times ten plus the position, so the loops visit
                ' 11–18, 21–28, 31–38 and 41–48. For example, nD = 3 and nW = 5 give tooth 35.
                ' Numbers ending in 9 or 0 are never produced.
                For nD As Integer = 1 To 4
                    For nW As Integer = 1 To 8
                        Dim n As Integer = nD * 10 + nW
                        ' Kensashi values 1 and 2 both set Shikan to 0 and differ only in the Koku
                        ' value written. Value 3 sets Shikan to 9 and leaves Koku alone. Any other
                        ' value writes nothing, so the tooth keeps whatever values BateiImage
                        ' already holds.
                        Select Case pj.Kensashi(n)
                            Case 1
                                bm.Shikan(n) = 0
                                bm.Koku(n) = 1
                            Case 2
                                bm.Shikan(n) = 0
                                bm.Koku(n) = 2
                            Case 3
                                bm.Shikan(n) = 9
                        End Select
                    Next
                Next
                bm.Plaque = pj.Plaque
                bm.Pcr = pj.Pcr
                bm.PlaqueMode = True
                ' WritePcrFlg is only turned on here, never set to False, so with the index
                ' setting off its value is whatever BateiImage starts with.
                If BS.PPImageDrawIndexFlg Then bm.WritePcrFlg = True

                ' Saving happens only after a successful build. When MakeBateiImages returns
                ' False, the Using block ends and control falls through to Return False.
                If bm.MakeBateiImages(False) Then
                    Return bm.SaveBatei(Filename)
                End If

            End Using

        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Same plaque rendering as the file overload, but it returns a System.Drawing image and can
    ''' carry brushing data. The Boolean goes to the BateiImage constructor, and MakeBateiImages is
    ''' called with True. WritePcrFlg is not set on this path. Returns Nothing on a failed build or
    ''' any exception.
    ''' </summary>
    Public Shared Function PlaqueImage(gr As GlobalRegistry, BS As BaseSettingInfo, pj As PlaqueItem, Optional ShikanBurashiMode As Boolean = False, Optional ByVal ShikanBurashiData As List(Of ShikanBurashiItem) = Nothing) As Image
        Try
            Using bm As New BateiImage(ShikanBurashiMode)
                bm.PlaquePictureMoreContrast = BS.PlaquePictureMoreContrast
                bm.BackColor = System.Drawing.ColorTranslator.FromHtml(BS.ColorInfo.PlaqueBackground)
                For nD As Integer = 1 To 4
                    For nW As Integer = 1 To 8
                        Dim n As Integer = nD * 10 + nW
                        Select Case pj.Kensashi(n)
                            Case 1
                                bm.Shikan(n) = 0
                                bm.Koku(n) = 1
                            Case 2
                                bm.Shikan(n) = 0
                                bm.Koku(n) = 2
                            Case 3
                                bm.Shikan(n) = 9
                        End Select
                    Next
                Next
                ' The brushing text always comes from the record, while the list comes from the
                ' caller and is Nothing when that argument is omitted.
                bm.ShikanBurashiString = pj.ShikanBurashi
                bm.ShikanBurashiData = ShikanBurashiData
                bm.Plaque = pj.Plaque
                bm.Pcr = pj.Pcr
                bm.PlaqueMode = True
                If bm.MakeBateiImages(True) Then
                    ' The conversion is evaluated before the Using block disposes bm, so RIBatei
                    ' is still available when it is read.
                    Return Leadtools.Drawing.RasterImageConverter.ConvertToImage(bm.RIBatei, Leadtools.Drawing.ConvertToImageOptions.None)
                End If

            End Using

        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Renders a plaque record chart through MakePlaque with TH 250, TW 1200 and the optional
    ''' SyosaiText, then saves it. Returns False on a failed build, a failed save or any exception.
    ''' </summary>
    Public Shared Function PlaqueKarteImage(gr As GlobalRegistry, BS As BaseSettingInfo, pj As PlaqueItem, Filename As String, Optional ByVal SyosaiText As String = "") As Boolean
        Try
            Using p As New MakePlaque()
                p.PJ = pj
                p.SyosaiText = SyosaiText
                p.TH = 250
                p.TW = 1200
                ' The target path reaches MakePlaque through its filename property before Save is
                ' called.
                p.filename = Filename
                If p.MakePlaqueImage() Then
                    Return p.Save("")
                End If
            End Using
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Result holder for the comparison functions. Image1 carries the first chart and Image2 the
    ''' second. Either stays Nothing when its MakeShiretsuImages step fails, and PocketHikakuImage1
    ''' fills only Image1.
    ''' </summary>
    Class PocketReturnImage
        Public Property Image1 As Image
        Public Property Image2 As Image

    End Class
    ''' <summary>
    ''' Saves the pocket chart to Filename. A record with PMode Mode1, or the PocketMaxMode setting,
    ''' gives the single max-per-tooth chart. Otherwise two half charts are rendered into the
    ''' patient's CP folder and then joined by MakePocketSaveImage. This branch has no Try, so
    ''' exceptions from path building or rendering reach the caller.
    ''' </summary>
    Public Shared Function PocketSaveImage(gr As GlobalRegistry, bs As BaseSettingInfo, pj As PocketItem, KI As KanjyaItem, Filename As String) As Boolean
        ' A Mode1 record takes the single-chart path whatever PocketMaxMode says; every other mode
        ' consults PocketMaxMode first.
        If pj.PMode = PocketModeEnum.Mode1 Then
            Return PocketImage1(gr, bs, pj, KI, Filename)
        Else
            If bs.PocketMaxMode Then
                Return PocketImage1(gr, bs, pj, KI, Filename)
            Else
                Dim fn1 As String
                Dim fn2 As String
                ' The half charts live in the patient's CP folder, named POCKET plus the exam date
                ' in yyyyMMdd form plus a suffix. HantenFlg selects suffixes _5 and _6; otherwise
                ' _1 and _2 are used, so flipped and unflipped renderings never share a file.
                If bs.HantenFlg Then
                    fn1 = System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\POCKET" & pj.Kensabi.ToString("yyyyMMdd") & "_5.jpg")
                    fn2 = System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\POCKET" & pj.Kensabi.ToString("yyyyMMdd") & "_6.jpg")
                Else
                    fn1 = System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\POCKET" & pj.Kensabi.ToString("yyyyMMdd") & "_1.jpg")
                    fn2 = System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\POCKET" & pj.Kensabi.ToString("yyyyMMdd") & "_2.jpg")
                End If
                ' Both halves are rendered again only when at least one file is missing. When both
                ' already exist they are reused as they are, so the joined chart shows whatever
                ' those files hold.
                If Not System.IO.File.Exists(fn1) Or Not System.IO.File.Exists(fn2) Then
                    If Not PocketImage(gr, bs, pj, KI, fn1, fn2) Then Return False
                End If
                ' A second KokuImage joins the two half files into Filename. Whenever the index
                ' setting is on, the index values and PocketIndexFlg are set on it before
                ' MakePocketSaveImage is called.
                Using img As New KokuImage
                    If bs.PPImageDrawIndexFlg Then
                        img.Bop = pj.BOP
                        img.PI4 = pj.PI4
                        img.PI6 = pj.PI6
                        img.PocketIndexFlg = True
                    End If
                    If img.MakePocketSaveImage(fn1, fn2, Filename) Then
                        Return True
                    End If
                End Using
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Draws one pocket chart where every tooth carries a single depth, the largest of its six site
    ''' readings, and a single bleeding code summarizing all six sites, then saves it to Filename.
    ''' The Doyo values are cloned from the record, and colors come from the settings. Returns False
    ''' on a failed build, a failed save or any exception.
    ''' </summary>
    Public Shared Function PocketImage1(gr As GlobalRegistry, bs As BaseSettingInfo, pj As PocketItem, KI As KanjyaItem, Filename As String) As Boolean
        Try
            Using img As New KokuImage
                img.BackColor = System.Drawing.ColorTranslator.FromHtml(bs.ColorInfo.PocketBackground)
                img.Doyo0Mode = bs.PocketDoyo0Mode
                img.DoyoImageMode = bs.PocketDoyoImgMode
                img.DoyoRomaMode = bs.PocketDoyoRomaMode
                img.PocketOnlyB = pj.OnlyB

                For nD As Integer = 1 To 4
                    For nW As Integer = 1 To 8
                        Dim n As Integer = nD * 10 + nW
                        ' Compared with the plaque charts, Kensashi 2 also clears Shikon and
                        ' Kensashi 3 also writes Mode 9. The Kensashi 1 branch derives Shikon from
                        ' the implant state.
                        Select Case pj.Kensashi(n)
                            Case 1
                                img.Shikan(n) = 0
                                img.Koku(n) = 1
                                ' With Implant 0 the root value defers to KI.Shishiki: 6 gives
                                ' Shikon 1 and anything else gives 0. Implant 2 gives 1, and every
                                ' other Implant value gives 0. Example: Implant 0 with Shishiki 6
                                ' yields Shikon 1.
                                If pj.Implant(n) = 0 Then
                                    If KI.Shishiki(n) = 6 Then
                                        img.Shikon(n) = 1
                                    Else
                                        img.Shikon(n) = 0
                                    End If
                                ElseIf pj.Implant(n) = 2 Then
                                    img.Shikon(n) = 1
                                Else
                                    img.Shikon(n) = 0
                                End If
                            Case 2
                                img.Shikan(n) = 0
                                img.Koku(n) = 2
                                img.Shikon(n) = 0
                            Case 3
                                ' For Kensashi 3, a Shishiki of 4 keeps Shikan at 0 and any other
                                ' Shishiki sets 9. Mode becomes 9 in both cases.
                                If KI.Shishiki(n) = 4 Then
                                    img.Shikan(n) = 0
                                Else
                                    img.Shikan(n) = 9
                                End If
                                img.Mode(n) = 9
                        End Select
                        ' pMax starts at 0 and keeps the largest of the six readings, so readings
                        ' of 0 or less draw as 0. Example: readings 3, 2, 5, 4, 3, 6 give 6.
                        Dim pMax As Integer = 0
                        If pj.Pocket(1, n) > pMax Then pMax = pj.Pocket(1, n)
                        If pj.Pocket(2, n) > pMax Then pMax = pj.Pocket(2, n)
                        If pj.Pocket(3, n) > pMax Then pMax = pj.Pocket(3, n)
                        If pj.Pocket(4, n) > pMax Then pMax = pj.Pocket(4, n)
                        If pj.Pocket(5, n) > pMax Then pMax = pj.Pocket(5, n)
                        If pj.Pocket(6, n) > pMax Then pMax = pj.Pocket(6, n)
                        ' s folds the six sites into one code with a fixed priority: 3 when any
                        ' single site has both Syuketsu and Haino set, else 1 when any site has
                        ' Syuketsu, else 2 when any site has Haino, else 0. Example: Syuketsu only
                        ' at site 2 and Haino only at site 5 give 1, not 3, because no one site
                        ' has both.
                        Dim s As Integer = 0
                        If pj.Syuketsu(1, n) = 1 And pj.Haino(1, n) = 1 Then s = 3
                        If pj.Syuketsu(2, n) = 1 And pj.Haino(2, n) = 1 Then s = 3
                        If pj.Syuketsu(3, n) = 1 And pj.Haino(3, n) = 1 Then s = 3
                        If pj.Syuketsu(4, n) = 1 And pj.Haino(4, n) = 1 Then s = 3
                        If pj.Syuketsu(5, n) = 1 And pj.Haino(5, n) = 1 Then s = 3
                        If pj.Syuketsu(6, n) = 1 And pj.Haino(6, n) = 1 Then s = 3
                        If s = 0 Then
                            If pj.Syuketsu(1, n) = 1 Then s = 1
                            If pj.Syuketsu(2, n) = 1 Then s = 1
                            If pj.Syuketsu(3, n) = 1 Then s = 1
                            If pj.Syuketsu(4, n) = 1 Then s = 1
                            If pj.Syuketsu(5, n) = 1 Then s = 1
                            If pj.Syuketsu(6, n) = 1 Then s = 1
                        End If
                        If s = 0 Then
                            If pj.Haino(1, n) = 1 Then s = 2
                            If pj.Haino(2, n) = 1 Then s = 2
                            If pj.Haino(3, n) = 1 Then s = 2
                            If pj.Haino(4, n) = 1 Then s = 2
                            If pj.Haino(5, n) = 1 Then s = 2
                            If pj.Haino(6, n) = 1 Then s = 2
                        End If
                        ' Only column 1 of the per-tooth arrays is filled, which matches the
                        ' PocketMode 1 and PocketBloodHa settings made below.
                        img.Syuketsu(n, 1) = s
                        img.Pocket(n, 1) = pMax
                    Next
                Next
                If bs.PPImageDrawIndexFlg Then
                    img.Bop = pj.BOP
                    img.PI4 = pj.PI4
                    img.PI6 = pj.PI6
                    img.PocketIndexFlg = True
                End If
                img.PocketMode = 1
                img.PocketBMode = PocketBloodModeEnum.PocketBloodHa
                img.Doyo = pj.Doyo.Clone
                img.PocketLineColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketLine1)
                img.PocketLineColor2 = ColorTranslator.FromHtml(bs.ColorInfo.PocketLine2)
                img.SyuketsuColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketSyuketsu)
                img.HainoColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketHaino)
                img.SyuketsuHainoColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketSyuketsuHaino)
                img.BackColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketBackground)
                img.Pocket4mmColor = ColorTranslator.FromHtml(bs.ColorInfo.Pocket4mm)
                ' OnlyB records always draw in line mode. For other records, PocketLineMode
                ' chooses between line mode and shrink mode, and in every case exactly one of the
                ' two flags is True.
                If pj.OnlyB Then
                    img.PocketTaisyukuMode = False
                    img.PocketLineMode1 = True
                Else
                    If bs.PocketLineMode Then
                        img.PocketTaisyukuMode = False
                        img.PocketLineMode1 = True
                    Else
                        img.PocketTaisyukuMode = True
                        img.PocketLineMode1 = False
                    End If
                End If

                ' On the flipped path, Hanten is the only build step before saving and its result
                ' is not checked. The SetSyuketsu, SetPocket and WritePocketIndex calls of the
                ' other branch are not made here.
                If bs.HantenFlg Then
                    img.HantenFlg = True
                    img.Hanten(KokuImage.MakeMode.Pocket, False, True, False)
                    Return img.SaveShiretsu(Filename)
                Else
                    ' MakeShiretsuImages must succeed before the bleeding marks and depths are
                    ' drawn onto RIShiretsu, and the index is written last, over them. If the
                    ' build fails, nothing is saved and the function returns False.
                    If img.MakeShiretsuImages(KokuImage.MakeMode.Pocket) Then
                        img.SetSyuketsu()
                        img.SetPocket()
                        If bs.PPImageDrawIndexFlg Then
                            img.WritePocketIndex(img.RIShiretsu)
                        End If
                        Return img.SaveShiretsu(Filename)
                    End If

                End If
            End Using
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Single chart per tooth like PocketImage1, but it also uses attachment level. For each tooth
    ''' it keeps three arrays: AL minus pocket, the AL maximum and the pocket maximum. These are
    ''' drawn in separate steps. The line mode is fixed rather than taken from settings or OnlyB.
    ''' Returns False on a failed build, a failed save or any exception.
    ''' </summary>
    Public Shared Function PocketAlImage1(gr As GlobalRegistry, bs As BaseSettingInfo, pj As PocketItem, KI As KanjyaItem, Filename As String) As Boolean
        Try
            Using img As New KokuImage
                img.BackColor = System.Drawing.ColorTranslator.FromHtml(bs.ColorInfo.PocketBackground)
                img.Doyo0Mode = bs.PocketDoyo0Mode
                img.DoyoImageMode = bs.PocketDoyoImgMode
                img.DoyoRomaMode = bs.PocketDoyoRomaMode

                For nD As Integer = 1 To 4
                    For nW As Integer = 1 To 8
                        Dim n As Integer = nD * 10 + nW
                        Select Case pj.Kensashi(n)
                            Case 1
                                img.Shikan(n) = 0
                                img.Koku(n) = 1
                                If pj.Implant(n) = 0 Then
                                    If KI.Shishiki(n) = 6 Then
                                        img.Shikon(n) = 1
                                    Else
                                        img.Shikon(n) = 0
                                    End If
                                ElseIf pj.Implant(n) = 2 Then
                                    img.Shikon(n) = 1
                                Else
                                    img.Shikon(n) = 0
                                End If
                            Case 2
                                img.Shikan(n) = 0
                                img.Koku(n) = 2
                                img.Shikon(n) = 0
                            Case 3
                                If KI.Shishiki(n) = 4 Then
                                    img.Shikan(n) = 0
                                Else
                                    img.Shikan(n) = 9
                                End If
                                img.Mode(n) = 9
                        End Select
                        Dim pMax As Integer = 0
                        ' alMax starts at 0 and keeps the largest AL value, in the same way pMax
                        ' does for pockets, so negative AL values are drawn as 0.
                        Dim alMax As Integer = 0
                        If pj.Pocket(1, n) > pMax Then pMax = pj.Pocket(1, n)
                        If pj.Pocket(2, n) > pMax Then pMax = pj.Pocket(2, n)
                        If pj.Pocket(3, n) > pMax Then pMax = pj.Pocket(3, n)
                        If pj.Pocket(4, n) > pMax Then pMax = pj.Pocket(4, n)
                        If pj.Pocket(5, n) > pMax Then pMax = pj.Pocket(5, n)
                        If pj.Pocket(6, n) > pMax Then pMax = pj.Pocket(6, n)
                        If pj.AL(1, n) > alMax Then alMax = pj.AL(1, n)
                        If pj.AL(2, n) > alMax Then alMax = pj.AL(2, n)
                        If pj.AL(3, n) > alMax Then alMax = pj.AL(3, n)
                        If pj.AL(4, n) > alMax Then alMax = pj.AL(4, n)
                        If pj.AL(5, n) > alMax Then alMax = pj.AL(5, n)
                        If pj.AL(6, n) > alMax Then alMax = pj.AL(6, n)
                        Dim s As Integer = 0
                        If pj.Syuketsu(1, n) = 1 And pj.Haino(1, n) = 1 Then s = 3
                        If pj.Syuketsu(2, n) = 1 And pj.Haino(2, n) = 1 Then s = 3
                        If pj.Syuketsu(3, n) = 1 And pj.Haino(3, n) = 1 Then s = 3
                        If pj.Syuketsu(4, n) = 1 And pj.Haino(4, n) = 1 Then s = 3
                        If pj.Syuketsu(5, n) = 1 And pj.Haino(5, n) = 1 Then s = 3
                        If pj.Syuketsu(6, n) = 1 And pj.Haino(6, n) = 1 Then s = 3
                        If s = 0 Then
                            If pj.Syuketsu(1, n) = 1 Then s = 1
                            If pj.Syuketsu(2, n) = 1 Then s = 1
                            If pj.Syuketsu(3, n) = 1 Then s = 1
                            If pj.Syuketsu(4, n) = 1 Then s = 1
                            If pj.Syuketsu(5, n) = 1 Then s = 1
                            If pj.Syuketsu(6, n) = 1 Then s = 1
                        End If
                        If s = 0 Then
                            If pj.Haino(1, n) = 1 Then s = 2
                            If pj.Haino(2, n) = 1 Then s = 2
                            If pj.Haino(3, n) = 1 Then s = 2
                            If pj.Haino(4, n) = 1 Then s = 2
                            If pj.Haino(5, n) = 1 Then s = 2
                            If pj.Haino(6, n) = 1 Then s = 2
                        End If
                        img.Syuketsu(n, 1) = s

                        ' Example: pocket readings peaking at 4 and AL readings peaking at 7 store
                        ' 3 in Pocket, 7 in Pocket3 and 4 in Pocket5. The two maxima may come from
                        ' different sites. When every AL is 0 or less, Pocket becomes the negative
                        ' pocket maximum, for example −4.
                        img.Pocket(n, 1) = alMax - pMax
                        img.Pocket3(n, 1) = alMax
                        img.Pocket5(n, 1) = pMax

                    Next
                Next
                If bs.PPImageDrawIndexFlg Then
                    img.Bop = pj.BOP
                    img.PI4 = pj.PI4
                    img.PI6 = pj.PI6
                    img.PocketIndexFlg = True
                End If
                img.PocketMode = 1
                img.PocketBMode = PocketBloodModeEnum.PocketBloodHa
                img.Doyo = pj.Doyo.Clone
                img.PocketLineColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketLine1)
                img.PocketLineColor2 = ColorTranslator.FromHtml(bs.ColorInfo.PocketLine2)
                img.SyuketsuColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketSyuketsu)
                img.HainoColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketHaino)
                img.SyuketsuHainoColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketSyuketsuHaino)
                img.BackColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketBackground)
                img.Pocket4mmColor = ColorTranslator.FromHtml(bs.ColorInfo.Pocket4mm)
                ' The build starts in shrink mode with line mode off. The flags are then switched
                ' between the drawing calls below.
                img.PocketLineMode1 = False
                img.PocketTaisyukuMode = True

                If bs.HantenFlg Then
                    img.HantenFlg = True
                    img.Hanten(KokuImage.MakeMode.Pocket, False, True, True)
                    Return img.SaveShiretsu(Filename)
                Else
                    ' img.Pocket is reassigned just before each step, so each step gets a
                    ' different series. The build and SetSyuketsu use the AL-minus-pocket values,
                    ' SetPocketLine(1) gets the AL maxima in line mode, and SetPocket gets the
                    ' pocket maxima with line mode off. Moving an assignment past its call hands
                    ' that step the wrong series.
                    If img.MakeShiretsuImages(KokuImage.MakeMode.Pocket) Then
                        img.SetSyuketsu()
                        img.SetDoyoNumber()
                        img.PocketTaisyukuMode = False
                        img.PocketLineMode1 = True
                        img.Pocket = img.Pocket3
                        img.SetPocketLine(1)
                        img.Pocket = img.Pocket5
                        img.PocketLineMode1 = False
                        img.SetPocket()
                        If bs.PPImageDrawIndexFlg Then
                            img.WritePocketIndex(img.RIShiretsu)
                        End If
                        Return img.SaveShiretsu(Filename)

                    End If

                End If
            End Using
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Draws the six-site AL chart as two halves on one KokuImage: sites 1–3 are saved to Filename
    ''' and sites 4–6 to Filename2. Per site, it prepares AL-minus-pocket, AL and pocket arrays for
    ''' both halves plus six furcation values. Each half is then rendered with the same three-step
    ''' sequence as PocketAlImage1. Returns False when a save fails or on any exception.
    ''' </summary>
    Public Shared Function PocketAlImage(gr As GlobalRegistry, bs As BaseSettingInfo, pj As PocketItem, KI As KanjyaItem, Filename As String, Filename2 As String) As Boolean
        Try
            Using img As New KokuImage
                ' These layout values are set before any tooth data and before the first build, so
                ' both halves use them.
                img.ShiretsuH = 1200
                img.BaseT(3) = 790
                img.BaseT(4) = 790
                Dim Oldp1(50, 3) As Integer
                Dim Oldp11(50, 3) As Integer
                Dim Oldp2(50, 3) As Integer
                Dim Oldp21(50, 3) As Integer
                Dim Oldp3(50, 3) As Integer
                Dim Oldp31(50, 3) As Integer
                Dim Oldf(50, 6) As Integer

                For nD As Integer = 1 To 4
                    For nW As Integer = 1 To 8
                        Dim n As Integer = nD * 10 + nW
                        Select Case pj.Kensashi(n)
                            Case 1
                                img.Shikan(n) = 0
                                img.Koku(n) = 1
                                If pj.Implant(n) = 0 Then
                                    If KI.Shishiki(n) = 6 Then
                                        img.Shikon(n) = 1
                                    Else
                                        img.Shikon(n) = 0
                                    End If
                                ElseIf pj.Implant(n) = 2 Then
                                    img.Shikon(n) = 1
                                Else
                                    img.Shikon(n) = 0
                                End If
                            Case 2
                                img.Shikan(n) = 0
                                img.Koku(n) = 2
                                img.Shikon(n) = 0
                            Case 3
                                If KI.Shishiki(n) = 4 Then
                                    img.Shikan(n) = 0
                                Else
                                    img.Shikan(n) = 9
                                End If
                                img.Mode(n) = 9
                        End Select
                        ' Column k of the first-half arrays holds site k, and column k of the
                        ' second-half arrays holds site k + 3. Example: site 5 with AL 6 and
                        ' pocket 4 stores 2 in Oldp11(n, 2), 6 in Oldp21(n, 2) and 4 in Oldp31(n,
                        ' 2). The arrays are sized 51 by 4 so tooth 48 and column 3 fit; row and
                        ' column 0 stay 0.
                        Oldp1(n, 1) = pj.AL(1, n) - pj.Pocket(1, n)
                        Oldp1(n, 2) = pj.AL(2, n) - pj.Pocket(2, n)
                        Oldp1(n, 3) = pj.AL(3, n) - pj.Pocket(3, n)
                        Oldp11(n, 1) = pj.AL(4, n) - pj.Pocket(4, n)
                        Oldp11(n, 2) = pj.AL(5, n) - pj.Pocket(5, n)
                        Oldp11(n, 3) = pj.AL(6, n) - pj.Pocket(6, n)
                        Oldp2(n, 1) = pj.AL(1, n)
                        Oldp2(n, 2) = pj.AL(2, n)
                        Oldp2(n, 3) = pj.AL(3, n)
                        Oldp21(n, 1) = pj.AL(4, n)
                        Oldp21(n, 2) = pj.AL(5, n)
                        Oldp21(n, 3) = pj.AL(6, n)
                        Oldp3(n, 1) = pj.Pocket(1, n)
                        Oldp3(n, 2) = pj.Pocket(2, n)
                        Oldp3(n, 3) = pj.Pocket(3, n)
                        Oldp31(n, 1) = pj.Pocket(4, n)
                        Oldp31(n, 2) = pj.Pocket(5, n)
                        Oldp31(n, 3) = pj.Pocket(6, n)
                        Oldf(n, 1) = pj.Furcation(1, n)
                        Oldf(n, 2) = pj.Furcation(2, n)
                        Oldf(n, 3) = pj.Furcation(3, n)
                        Oldf(n, 4) = pj.Furcation(4, n)
                        Oldf(n, 5) = pj.Furcation(5, n)
                        Oldf(n, 6) = pj.Furcation(6, n)
                        ' In Bui mode each site gets its own code, written in three sweeps where
                        ' later sweeps win: 1 for Syuketsu, then 2 for Haino, then 3 where both
                        ' are set. Sites with neither flag are not written. Example: site 2 with
                        ' both flags passes through 1 and 2 and ends at 3.
                        If pj.BMode = PocketBloodModeEnum.PocketBloodBui Then
                            If pj.Syuketsu(1, n) = 1 Then img.Syuketsu(n, 1) = 1
                            If pj.Syuketsu(2, n) = 1 Then img.Syuketsu(n, 2) = 1
                            If pj.Syuketsu(3, n) = 1 Then img.Syuketsu(n, 3) = 1
                            If pj.Syuketsu(4, n) = 1 Then img.Syuketsu2(n, 1) = 1
                            If pj.Syuketsu(5, n) = 1 Then img.Syuketsu2(n, 2) = 1
                            If pj.Syuketsu(6, n) = 1 Then img.Syuketsu2(n, 3) = 1
                            If pj.Haino(1, n) = 1 Then img.Syuketsu(n, 1) = 2
                            If pj.Haino(2, n) = 1 Then img.Syuketsu(n, 2) = 2
                            If pj.Haino(3, n) = 1 Then img.Syuketsu(n, 3) = 2
                            If pj.Haino(4, n) = 1 Then img.Syuketsu2(n, 1) = 2
                            If pj.Haino(5, n) = 1 Then img.Syuketsu2(n, 2) = 2
                            If pj.Haino(6, n) = 1 Then img.Syuketsu2(n, 3) = 2
                            If pj.Syuketsu(1, n) = 1 And pj.Haino(1, n) = 1 Then img.Syuketsu(n, 1) = 3
                            If pj.Syuketsu(2, n) = 1 And pj.Haino(2, n) = 1 Then img.Syuketsu(n, 2) = 3
                            If pj.Syuketsu(3, n) = 1 And pj.Haino(3, n) = 1 Then img.Syuketsu(n, 3) = 3
                            If pj.Syuketsu(4, n) = 1 And pj.Haino(4, n) = 1 Then img.Syuketsu2(n, 1) = 3
                            If pj.Syuketsu(5, n) = 1 And pj.Haino(5, n) = 1 Then img.Syuketsu2(n, 2) = 3
                            If pj.Syuketsu(6, n) = 1 And pj.Haino(6, n) = 1 Then img.Syuketsu2(n, 3) = 3
                        Else
                            ' In any other blood mode only site 1 is read. Its code, with the same
                            ' 1, 2, 3 priority, goes to column 1 of both halves.
                            If pj.Syuketsu(1, n) = 1 Then img.Syuketsu(n, 1) = 1
                            If pj.Haino(1, n) = 1 Then img.Syuketsu(n, 1) = 2
                            If pj.Syuketsu(1, n) = 1 And pj.Haino(1, n) = 1 Then img.Syuketsu(n, 1) = 3

                            If pj.Syuketsu(1, n) = 1 Then img.Syuketsu2(n, 1) = 1
                            If pj.Haino(1, n) = 1 Then img.Syuketsu2(n, 1) = 2
                            If pj.Syuketsu(1, n) = 1 And pj.Haino(1, n) = 1 Then img.Syuketsu2(n, 1) = 3
                        End If
                    Next
                Next
                img.BackColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketBackground)
                img.PocketBMode = pj.BMode
                img.Doyo0Mode = bs.PocketDoyo0Mode
                img.DoyoImageMode = bs.PocketDoyoImgMode
                img.DoyoRomaMode = bs.PocketDoyoRomaMode
                img.PocketLineColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketLine1)
                img.PocketLineColor2 = ColorTranslator.FromHtml(bs.ColorInfo.PocketLine2)
                img.SyuketsuColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketSyuketsu)
                img.HainoColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketHaino)
                img.SyuketsuHainoColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketSyuketsuHaino)
                img.BackColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketBackground)
                img.Pocket4mmColor = ColorTranslator.FromHtml(bs.ColorInfo.Pocket4mm)
                ' In PocketMode 3, Pocket, Pocket3 and Pocket5 hold the first half's difference,
                ' AL and pocket values. Pocket2, Pocket4 and Pocket6 hold the second half's
                ' values, ready to be moved into place for the second pass.
                img.PocketMode = 3
                img.Pocket = Oldp1
                img.Pocket2 = Oldp11
                img.Pocket3 = Oldp2
                img.Pocket4 = Oldp21
                img.Pocket5 = Oldp3
                img.Pocket6 = Oldp31
                img.Doyo = pj.Doyo.Clone
                img.PocketLineMode1 = False
                img.PocketTaisyukuMode = True
                img.FurcationMode = True
                img.Furc = Oldf
                ' On the flipped path, Hanten produces the first half, which is saved before any
                ' array is swapped. A failed save returns False before the second half is touched.
                If bs.HantenFlg Then
                    img.HantenFlg = True
                    img.Hanten(KokuImage.MakeMode.Pocket, False, True, True)
                    If img.SaveShiretsu(Filename) = False Then Return False
                    ' Mode4 records switch to PocketMode 1 for the second half only; the first
                    ' half always uses mode 3.
                    If pj.PMode = PocketModeEnum.Mode4 Then img.PocketMode = 1
                    ' The second half is set up by reassigning references: the second-half arrays
                    ' move into the slots the drawing steps read, and Syuketsu takes Syuketsu2.
                    ' The mode flags are set again to the state the build expects.
                    img.Pocket = img.Pocket2
                    img.Pocket3 = img.Pocket4
                    img.Pocket5 = img.Pocket6
                    img.Syuketsu = img.Syuketsu2
                    img.PocketLineMode1 = False
                    img.PocketTaisyukuMode = True
                    If img.MakeShiretsuImages(KokuImage.MakeMode.Pocket) Then
                        img.SetSyuketsu()
                        img.SetDoyoNumber()
                        img.PocketTaisyukuMode = False
                        img.PocketLineMode1 = True
                        img.Pocket = img.Pocket3
                        img.SetPocketLine(1)

                        img.Pocket = img.Pocket5
                        img.PocketLineMode1 = False
                        img.SetPocket()
                        If img.SaveShiretsu(Filename2) = False Then Return False
                    End If
                    Return True
                Else
                    ' On the unflipped path, the first half goes through the build, bleeding,
                    ' AL-line and pocket steps and is saved to Filename. SetDoyoNumber is not
                    ' called on this path, while the flipped second half does call it.
                    If img.MakeShiretsuImages(KokuImage.MakeMode.Pocket) Then
                        img.SetSyuketsu()
                        img.PocketTaisyukuMode = False
                        img.PocketLineMode1 = True
                        img.Pocket = img.Pocket3
                        img.SetPocketLine(1)
                        img.Pocket = img.Pocket5
                        img.PocketLineMode1 = False
                        img.SetPocket()
                        If img.SaveShiretsu(Filename) = False Then Return False
                    End If
                    ' The first pass ended with both shrink mode and line mode off, so both are
                    ' set again before the second build. The second half then repeats the sequence
                    ' with sites 4–6 and is saved to Filename2.
                    If pj.PMode = PocketModeEnum.Mode4 Then img.PocketMode = 1
                    img.PocketLineMode1 = False
                    img.PocketTaisyukuMode = True
                    img.Pocket = img.Pocket2
                    img.Pocket3 = img.Pocket4
                    img.Pocket5 = img.Pocket6
                    img.Syuketsu = img.Syuketsu2
                    If img.MakeShiretsuImages(KokuImage.MakeMode.Pocket) Then
                        img.SetSyuketsu()
                        img.PocketTaisyukuMode = False
                        img.PocketLineMode1 = True
                        img.Pocket = img.Pocket3
                        img.SetPocketLine(1)
                        img.Pocket = img.Pocket5
                        img.PocketLineMode1 = False
                        img.SetPocket()

                        If img.SaveShiretsu(Filename2) = False Then Return False
                    End If
                End If
                Return True
            End Using
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Draws the six-site pocket chart with furcation marks, saving sites 1–3 to Filename and sites
    ''' 4–6 to Filename2. There is no AL data: each half has one pocket array, and the build is
    ''' followed only by SetSyuketsu and SetPocket. Line mode comes from the PocketLineMode setting.
    ''' Returns False on a failed save or any exception.
    ''' </summary>
    Public Shared Function PocketFurcImage(gr As GlobalRegistry, bs As BaseSettingInfo, pj As PocketItem, KI As KanjyaItem, Filename As String, Filename2 As String) As Boolean
        Try
            Using img As New KokuImage
                img.ShiretsuH = 1200
                img.BaseT(3) = 790
                img.BaseT(4) = 790
                Dim Oldp1(50, 3) As Integer
                Dim Oldp2(50, 3) As Integer
                Dim Oldf(50, 6) As Integer

                For nD As Integer = 1 To 4
                    For nW As Integer = 1 To 8
                        Dim n As Integer = nD * 10 + nW
                        Select Case pj.Kensashi(n)
                            Case 1
                                img.Shikan(n) = 0
                                img.Koku(n) = 1
                                If pj.Implant(n) = 0 Then
                                    If KI.Shishiki(n) = 6 Then
                                        img.Shikon(n) = 1
                                    Else
                                        img.Shikon(n) = 0
                                    End If
                                ElseIf pj.Implant(n) = 2 Then
                                    img.Shikon(n) = 1
                                Else
                                    img.Shikon(n) = 0
                                End If
                            Case 2
                                img.Shikan(n) = 0
                                img.Koku(n) = 2
                                img.Shikon(n) = 0
                            Case 3
                                If KI.Shishiki(n) = 4 Then
                                    img.Shikan(n) = 0
                                Else
                                    img.Shikan(n) = 9
                                End If
                                img.Mode(n) = 9
                        End Select

                        ' Oldp1 takes sites 1–3 and Oldp2 sites 4–6 of the raw readings, with no
                        ' maximum taken, so each site keeps its own depth. Oldf keeps all six
                        ' furcation values.
                        Oldp1(n, 1) = pj.Pocket(1, n)
                        Oldp1(n, 2) = pj.Pocket(2, n)
                        Oldp1(n, 3) = pj.Pocket(3, n)
                        Oldp2(n, 1) = pj.Pocket(4, n)
                        Oldp2(n, 2) = pj.Pocket(5, n)
                        Oldp2(n, 3) = pj.Pocket(6, n)
                        Oldf(n, 1) = pj.Furcation(1, n)
                        Oldf(n, 2) = pj.Furcation(2, n)
                        Oldf(n, 3) = pj.Furcation(3, n)
                        Oldf(n, 4) = pj.Furcation(4, n)
                        Oldf(n, 5) = pj.Furcation(5, n)
                        Oldf(n, 6) = pj.Furcation(6, n)

                        If pj.BMode = PocketBloodModeEnum.PocketBloodBui Then
                            If pj.Syuketsu(1, n) = 1 Then img.Syuketsu(n, 1) = 1
                            If pj.Syuketsu(2, n) = 1 Then img.Syuketsu(n, 2) = 1
                            If pj.Syuketsu(3, n) = 1 Then img.Syuketsu(n, 3) = 1
                            If pj.Syuketsu(4, n) = 1 Then img.Syuketsu2(n, 1) = 1
                            If pj.Syuketsu(5, n) = 1 Then img.Syuketsu2(n, 2) = 1
                            If pj.Syuketsu(6, n) = 1 Then img.Syuketsu2(n, 3) = 1
                            If pj.Haino(1, n) = 1 Then img.Syuketsu(n, 1) = 2
                            If pj.Haino(2, n) = 1 Then img.Syuketsu(n, 2) = 2
                            If pj.Haino(3, n) = 1 Then img.Syuketsu(n, 3) = 2
                            If pj.Haino(4, n) = 1 Then img.Syuketsu2(n, 1) = 2
                            If pj.Haino(5, n) = 1 Then img.Syuketsu2(n, 2) = 2
                            If pj.Haino(6, n) = 1 Then img.Syuketsu2(n, 3) = 2
                            If pj.Syuketsu(1, n) = 1 And pj.Haino(1, n) = 1 Then img.Syuketsu(n, 1) = 3
                            If pj.Syuketsu(2, n) = 1 And pj.Haino(2, n) = 1 Then img.Syuketsu(n, 2) = 3
                            If pj.Syuketsu(3, n) = 1 And pj.Haino(3, n) = 1 Then img.Syuketsu(n, 3) = 3
                            If pj.Syuketsu(4, n) = 1 And pj.Haino(4, n) = 1 Then img.Syuketsu2(n, 1) = 3
                            If pj.Syuketsu(5, n) = 1 And pj.Haino(5, n) = 1 Then img.Syuketsu2(n, 2) = 3
                            If pj.Syuketsu(6, n) = 1 And pj.Haino(6, n) = 1 Then img.Syuketsu2(n, 3) = 3
                        Else
                            If pj.Syuketsu(1, n) = 1 Then img.Syuketsu(n, 1) = 1
                            If pj.Haino(1, n) = 1 Then img.Syuketsu(n, 1) = 2
                            If pj.Syuketsu(1, n) = 1 And pj.Haino(1, n) = 1 Then img.Syuketsu(n, 1) = 3

                            If pj.Syuketsu(1, n) = 1 Then img.Syuketsu2(n, 1) = 1
                            If pj.Haino(1, n) = 1 Then img.Syuketsu2(n, 1) = 2
                            If pj.Syuketsu(1, n) = 1 And pj.Haino(1, n) = 1 Then img.Syuketsu2(n, 1) = 3
                        End If
                    Next
                Next
                img.BackColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketBackground)
                img.PocketBMode = pj.BMode
                img.Doyo0Mode = bs.PocketDoyo0Mode
                img.DoyoImageMode = bs.PocketDoyoImgMode
                img.DoyoRomaMode = bs.PocketDoyoRomaMode
                img.PocketLineColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketLine1)
                img.PocketLineColor2 = ColorTranslator.FromHtml(bs.ColorInfo.PocketLine2)
                img.SyuketsuColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketSyuketsu)
                img.HainoColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketHaino)
                img.SyuketsuHainoColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketSyuketsuHaino)
                img.BackColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketBackground)
                img.Pocket4mmColor = ColorTranslator.FromHtml(bs.ColorInfo.Pocket4mm)
                If bs.PocketLineMode Then
                    img.PocketTaisyukuMode = False
                    img.PocketLineMode1 = True
                Else
                    img.PocketTaisyukuMode = True
                    img.PocketLineMode1 = False
                End If
                img.PocketMode = 3
                img.Pocket = Oldp1
                img.Pocket2 = Oldp2
                img.Doyo = pj.Doyo.Clone
                img.Furc = Oldf
                img.FurcationMode = True

                ' Furc is assigned once and never swapped, so both halves receive the same
                ' six-column Oldf. Only Pocket and Syuketsu change between the passes.
                If bs.HantenFlg Then
                    img.HantenFlg = True
                    img.Hanten(KokuImage.MakeMode.Pocket, False, True, False)
                    If img.SaveShiretsu(Filename) = False Then Return False
                    If pj.PMode = PocketModeEnum.Mode4 Then img.PocketMode = 1
                    img.Pocket = img.Pocket2
                    img.Syuketsu = img.Syuketsu2
                    If img.MakeShiretsuImages(KokuImage.MakeMode.Pocket) Then
                        img.SetSyuketsu()
                        img.SetPocket()
                        If img.SaveShiretsu(Filename2) = False Then Return False
                    End If
                    Return True
                Else
                    If img.MakeShiretsuImages(KokuImage.MakeMode.Pocket) Then
                        img.SetSyuketsu()
                        img.SetPocket()
                        If img.SaveShiretsu(Filename) = False Then Return False
                    End If
                    If pj.PMode = PocketModeEnum.Mode4 Then img.PocketMode = 1
                    img.Pocket = img.Pocket2
                    img.Syuketsu = img.Syuketsu2
                    If img.MakeShiretsuImages(KokuImage.MakeMode.Pocket) Then
                        img.SetSyuketsu()
                        img.SetPocket()
                        If img.SaveShiretsu(Filename2) = False Then Return False
                    End If

                End If
                Return True
            End Using
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Draws the six-site pocket chart without AL or furcation, saving sites 1–3 to Filename and
    ''' sites 4–6 to Filename2. PocketSaveImage calls it to create the two half files it then joins.
    ''' OnlyB records switch to line mode and pass PocketOnlyB on. Returns False on a failed save or
    ''' any exception.
    ''' </summary>
    Public Shared Function PocketImage(gr As GlobalRegistry, bs As BaseSettingInfo, pj As PocketItem, KI As KanjyaItem, Filename As String, Filename2 As String) As Boolean
        Try
            Using img As New KokuImage
                Dim pocket(50, 3) As Integer
                Dim syuketsu(50, 3) As Integer

                For nD As Integer = 1 To 4
                    For nW As Integer = 1 To 8
                        Dim n As Integer = nD * 10 + nW
                        Select Case pj.Kensashi(n)
                            Case 1
                                img.Shikan(n) = 0
                                img.Koku(n) = 1
                                If pj.Implant(n) = 0 Then
                                    If KI.Shishiki(n) = 6 Then
                                        img.Shikon(n) = 1
                                    Else
                                        img.Shikon(n) = 0
                                    End If
                                ElseIf pj.Implant(n) = 2 Then
                                    img.Shikon(n) = 1
                                Else
                                    img.Shikon(n) = 0
                                End If
                            Case 2
                                img.Shikan(n) = 0
                                img.Koku(n) = 2
                                img.Shikon(n) = 0
                            Case 3
                                If KI.Shishiki(n) = 4 Then
                                    img.Shikan(n) = 0
                                Else
                                    img.Shikan(n) = 9
                                End If
                                img.Mode(n) = 9
                        End Select

                        ' Despite its name, the local syuketsu array holds the pocket depths of
                        ' sites 4–6. The bleeding codes go straight into img.Syuketsu and
                        ' img.Syuketsu2.
                        pocket(n, 1) = pj.Pocket(1, n)
                        pocket(n, 2) = pj.Pocket(2, n)
                        pocket(n, 3) = pj.Pocket(3, n)
                        syuketsu(n, 1) = pj.Pocket(4, n)
                        syuketsu(n, 2) = pj.Pocket(5, n)
                        syuketsu(n, 3) = pj.Pocket(6, n)

                        If pj.BMode = PocketBloodModeEnum.PocketBloodBui Then
                            If pj.Syuketsu(1, n) = 1 Then img.Syuketsu(n, 1) = 1
                            If pj.Syuketsu(2, n) = 1 Then img.Syuketsu(n, 2) = 1
                            If pj.Syuketsu(3, n) = 1 Then img.Syuketsu(n, 3) = 1
                            If pj.Syuketsu(4, n) = 1 Then img.Syuketsu2(n, 1) = 1
                            If pj.Syuketsu(5, n) = 1 Then img.Syuketsu2(n, 2) = 1
                            If pj.Syuketsu(6, n) = 1 Then img.Syuketsu2(n, 3) = 1
                            If pj.Haino(1, n) = 1 Then img.Syuketsu(n, 1) = 2
                            If pj.Haino(2, n) = 1 Then img.Syuketsu(n, 2) = 2
                            If pj.Haino(3, n) = 1 Then img.Syuketsu(n, 3) = 2
                            If pj.Haino(4, n) = 1 Then img.Syuketsu2(n, 1) = 2
                            If pj.Haino(5, n) = 1 Then img.Syuketsu2(n, 2) = 2
                            If pj.Haino(6, n) = 1 Then img.Syuketsu2(n, 3) = 2
                            If pj.Syuketsu(1, n) = 1 And pj.Haino(1, n) = 1 Then img.Syuketsu(n, 1) = 3
                            If pj.Syuketsu(2, n) = 1 And pj.Haino(2, n) = 1 Then img.Syuketsu(n, 2) = 3
                            If pj.Syuketsu(3, n) = 1 And pj.Haino(3, n) = 1 Then img.Syuketsu(n, 3) = 3
                            If pj.Syuketsu(4, n) = 1 And pj.Haino(4, n) = 1 Then img.Syuketsu2(n, 1) = 3
                            If pj.Syuketsu(5, n) = 1 And pj.Haino(5, n) = 1 Then img.Syuketsu2(n, 2) = 3
                            If pj.Syuketsu(6, n) = 1 And pj.Haino(6, n) = 1 Then img.Syuketsu2(n, 3) = 3
                        Else
                            If pj.Syuketsu(1, n) = 1 Then img.Syuketsu(n, 1) = 1
                            If pj.Haino(1, n) = 1 Then img.Syuketsu(n, 1) = 2
                            If pj.Syuketsu(1, n) = 1 And pj.Haino(1, n) = 1 Then img.Syuketsu(n, 1) = 3

                            If pj.Syuketsu(1, n) = 1 Then img.Syuketsu2(n, 1) = 1
                            If pj.Haino(1, n) = 1 Then img.Syuketsu2(n, 1) = 2
                            If pj.Syuketsu(1, n) = 1 And pj.Haino(1, n) = 1 Then img.Syuketsu2(n, 1) = 3
                        End If
                    Next
                Next
                img.BackColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketBackground)
                img.PocketBMode = pj.BMode
                img.Doyo0Mode = bs.PocketDoyo0Mode
                img.DoyoImageMode = bs.PocketDoyoImgMode
                img.DoyoRomaMode = bs.PocketDoyoRomaMode
                img.PocketLineColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketLine1)
                img.PocketLineColor2 = ColorTranslator.FromHtml(bs.ColorInfo.PocketLine2)
                img.SyuketsuColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketSyuketsu)
                img.HainoColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketHaino)
                img.SyuketsuHainoColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketSyuketsuHaino)
                img.BackColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketBackground)
                img.Pocket4mmColor = ColorTranslator.FromHtml(bs.ColorInfo.Pocket4mm)
                img.PocketOnlyB = pj.OnlyB
                If pj.OnlyB Then
                    img.PocketTaisyukuMode = False
                    img.PocketLineMode1 = True
                Else
                    If bs.PocketLineMode Then
                        img.PocketTaisyukuMode = False
                        img.PocketLineMode1 = True
                    Else
                        img.PocketTaisyukuMode = True
                        img.PocketLineMode1 = False
                    End If
                End If
                ' Pocket starts with sites 1–3, and Pocket2 holds sites 4–6 until the second pass
                ' moves it into Pocket.
                img.PocketMode = 3
                img.Pocket = pocket
                img.Pocket2 = syuketsu
                img.Doyo = pj.Doyo.Clone
                ' In both branches the first half is saved before the second is prepared. A failed
                ' first save returns False without writing Filename2, which PocketSaveImage then
                ' sees as failure.
                If bs.HantenFlg Then
                    img.HantenFlg = True
                    img.Hanten(KokuImage.MakeMode.Pocket, False, True, False)
                    If img.SaveShiretsu(Filename) = False Then Return False
                    If pj.PMode = PocketModeEnum.Mode4 Then img.PocketMode = 1
                    img.Pocket = img.Pocket2
                    img.Syuketsu = img.Syuketsu2
                    If img.MakeShiretsuImages(KokuImage.MakeMode.Pocket) Then
                        img.SetSyuketsu()
                        img.SetPocket()
                        If img.SaveShiretsu(Filename2) = False Then Return False
                    End If
                    Return True
                Else
                    If img.MakeShiretsuImages(KokuImage.MakeMode.Pocket) Then
                        img.SetSyuketsu()
                        img.SetPocket()
                        If img.SaveShiretsu(Filename) = False Then Return False
                    End If
                    If pj.PMode = PocketModeEnum.Mode4 Then img.PocketMode = 1
                    img.Pocket = img.Pocket2
                    img.Syuketsu = img.Syuketsu2
                    If img.MakeShiretsuImages(KokuImage.MakeMode.Pocket) Then
                        img.SetSyuketsu()
                        img.SetPocket()
                        If img.SaveShiretsu(Filename2) = False Then Return False
                    End If
                End If
                Return True
            End Using
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Renders a record chart through MakePocket in the caller's chosen Mode, with TH 250, TW 1200,
    ''' the settings and the registry. The chart is saved through the path stored in p.filename.
    ''' Returns False on a failed build, a failed save or any exception.
    ''' </summary>
    Public Shared Function PocketKarteImage(gr As GlobalRegistry, BS As BaseSettingInfo, pj As PocketItem, Filename As String, Mode As MakePocket.ModeEnum) As Boolean
        Try
            Using p As New MakePocket()
                p.PJ = pj
                p.TH = 250
                p.TW = 1200
                p.BS = BS
                p.gr = gr
                p.Mode = Mode
                p.filename = Filename

                If p.MakePocketImage() Then
                    Return p.Save("")
                End If
            End Using
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Like PocketKarteImage, but always in Pocket mode, through MakePocketWithDoyoImage and with
    ''' optional SyosaiText. Passing pj2 turns on comparison with a second record.
    ''' </summary>
    Public Shared Function PocketKarteImageWithDoyo(gr As GlobalRegistry, BS As BaseSettingInfo, pj As PocketItem, Filename As String,
                                                    Optional pj2 As PocketItem = Nothing,
                                                    Optional ByVal PocketHikakuKbn As Integer = 0,
                                                    Optional ByVal PocketHikakuSFlg As Boolean = False,
                                                    Optional ByVal SyosaiText As String = "") As Boolean
        Try
            Using p As New MakePocket()
                p.PJ = pj
                p.SyosaiText = SyosaiText
                p.TH = 250
                p.TW = 1200
                p.BS = BS
                p.gr = gr
                p.Mode = MakePocket.ModeEnum.Pocket
                p.filename = Filename
                ' The comparison fields are set only when a second record is given. Without pj2,
                ' PocketHikakuKbn and PocketHikakuSFlg are not passed on and HikakuMode keeps
                ' MakePocket's own value.
                If pj2 IsNot Nothing Then
                    p.PJ2 = pj2
                    p.HikakuMode = True
                    p.PocketHikakuKbn = PocketHikakuKbn
                    p.PocketHikakuSFlg = PocketHikakuSFlg
                End If
                If p.MakePocketWithDoyoImage() Then
                    Return p.Save("")
                End If
            End Using
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Builds two comparison images, first half and second half, each drawing pj and pj2 together
    ''' with both line-mode flags on. Before drawing, pj2's site arrays are filled so its layout
    ''' matches pj's mode. The images are returned in a PocketReturnImage rather than saved, and
    ''' Nothing comes back only on an exception.
    ''' </summary>
    Public Shared Function PocketHikakuImage(gr As GlobalRegistry, bs As BaseSettingInfo, pj As PocketItem, pj2 As PocketItem, KI As KanjyaItem) As PocketReturnImage
        Try
            Using img As New KokuImage
                img.BackColor = System.Drawing.ColorTranslator.FromHtml(bs.ColorInfo.PocketBackground)
                img.Doyo0Mode = bs.PocketDoyo0Mode
                img.DoyoImageMode = bs.PocketDoyoImgMode
                img.DoyoRomaMode = bs.PocketDoyoRomaMode
                Dim Pocket(50, 3) As Integer
                Dim syuketsu(50, 3) As Integer
                Dim Pocket2(50, 3) As Integer
                Dim syuketsu2(50, 3) As Integer
                ' When pj is Mode6 and pj2 is Mode1, site 1 of pj2 is copied to sites 1–6 for
                ' Pocket, Syuketsu and Haino, writing into pj2's own arrays. Example: a reading of
                ' 4 at site 1 becomes 4 at every site. A Nothing pj2 raises here, and the function
                ' returns Nothing.
                If pj.PMode = PocketModeEnum.Mode6 And pj2.PMode = PocketModeEnum.Mode1 Then
                    For nD As Integer = 1 To 4
                        For nW As Integer = 1 To 8
                            Dim n As Integer = nD * 10 + nW
                            For m As Integer = 1 To 6
                                pj2.Pocket(m, n) = pj2.Pocket(1, n)
                                pj2.Syuketsu(m, n) = pj2.Syuketsu(1, n)
                                pj2.Haino(m, n) = pj2.Haino(1, n)
                            Next
                        Next
                    Next

                End If

                ' For Mode6 against Mode4, site 4 of pj2 is copied to sites 5 and 6, so the second
                ' half of pj2 has three equal sites.
                If pj.PMode = PocketModeEnum.Mode6 And pj2.PMode = PocketModeEnum.Mode4 Then
                    For nD As Integer = 1 To 4
                        For nW As Integer = 1 To 8
                            Dim n As Integer = nD * 10 + nW
                            For m As Integer = 5 To 6
                                pj2.Pocket(m, n) = pj2.Pocket(4, n)
                                pj2.Syuketsu(m, n) = pj2.Syuketsu(4, n)
                                pj2.Haino(m, n) = pj2.Haino(4, n)
                            Next
                        Next
                    Next

                End If

                ' For Mode4 against Mode1, site 1 is copied to sites 1–4. Other mode pairs,
                ' including equal modes, leave pj2 as it is.
                If pj.PMode = PocketModeEnum.Mode4 And pj2.PMode = PocketModeEnum.Mode1 Then
                    For nD As Integer = 1 To 4
                        For nW As Integer = 1 To 8
                            Dim n As Integer = nD * 10 + nW
                            For m As Integer = 1 To 4
                                pj2.Pocket(m, n) = pj2.Pocket(1, n)
                                pj2.Syuketsu(m, n) = pj2.Syuketsu(1, n)
                                pj2.Haino(m, n) = pj2.Haino(1, n)
                            Next
                        Next
                    Next
                End If
                For nD As Integer = 1 To 4
                    For nW As Integer = 1 To 8
                        Dim n As Integer = nD * 10 + nW
                        Select Case pj.Kensashi(n)
                            Case 1
                                img.Shikan(n) = 0
                                img.Koku(n) = 1
                                If pj.Implant(n) = 0 Then
                                    If KI.Shishiki(n) = 6 Then
                                        img.Shikon(n) = 1
                                    Else
                                        img.Shikon(n) = 0
                                    End If
                                ElseIf pj.Implant(n) = 2 Then
                                    img.Shikon(n) = 1
                                Else
                                    img.Shikon(n) = 0
                                End If
                            Case 2
                                img.Shikan(n) = 0
                                img.Koku(n) = 2
                                img.Shikon(n) = 0
                            Case 3
                                If KI.Shishiki(n) = 4 Then
                                    img.Shikan(n) = 0
                                Else
                                    img.Shikan(n) = 9
                                End If
                                img.Mode(n) = 9
                        End Select

                        ' The first-half arrays get sites 1–3. The syuketsu arrays, despite the
                        ' name, get the pocket depths of sites 4–6, for pj and pj2 alike.
                        Pocket(n, 1) = pj.Pocket(1, n)
                        Pocket(n, 2) = pj.Pocket(2, n)
                        Pocket(n, 3) = pj.Pocket(3, n)
                        syuketsu(n, 1) = pj.Pocket(4, n)
                        syuketsu(n, 2) = pj.Pocket(5, n)
                        syuketsu(n, 3) = pj.Pocket(6, n)

                        Pocket2(n, 1) = pj2.Pocket(1, n)
                        Pocket2(n, 2) = pj2.Pocket(2, n)
                        Pocket2(n, 3) = pj2.Pocket(3, n)
                        syuketsu2(n, 1) = pj2.Pocket(4, n)
                        syuketsu2(n, 2) = pj2.Pocket(5, n)
                        syuketsu2(n, 3) = pj2.Pocket(6, n)

                        ' Bleeding codes come from pj alone and are always per site, whatever
                        ' pj.BMode is. The three sweeps let Haino override Syuketsu, and both
                        ' flags together override either one.
                        If pj.Syuketsu(1, n) = 1 Then img.Syuketsu(n, 1) = 1
                        If pj.Syuketsu(2, n) = 1 Then img.Syuketsu(n, 2) = 1
                        If pj.Syuketsu(3, n) = 1 Then img.Syuketsu(n, 3) = 1
                        If pj.Syuketsu(4, n) = 1 Then img.Syuketsu2(n, 1) = 1
                        If pj.Syuketsu(5, n) = 1 Then img.Syuketsu2(n, 2) = 1
                        If pj.Syuketsu(6, n) = 1 Then img.Syuketsu2(n, 3) = 1
                        If pj.Haino(1, n) = 1 Then img.Syuketsu(n, 1) = 2
                        If pj.Haino(2, n) = 1 Then img.Syuketsu(n, 2) = 2
                        If pj.Haino(3, n) = 1 Then img.Syuketsu(n, 3) = 2
                        If pj.Haino(4, n) = 1 Then img.Syuketsu2(n, 1) = 2
                        If pj.Haino(5, n) = 1 Then img.Syuketsu2(n, 2) = 2
                        If pj.Haino(6, n) = 1 Then img.Syuketsu2(n, 3) = 2
                        If pj.Syuketsu(1, n) = 1 And pj.Haino(1, n) = 1 Then img.Syuketsu(n, 1) = 3
                        If pj.Syuketsu(2, n) = 1 And pj.Haino(2, n) = 1 Then img.Syuketsu(n, 2) = 3
                        If pj.Syuketsu(3, n) = 1 And pj.Haino(3, n) = 1 Then img.Syuketsu(n, 3) = 3
                        If pj.Syuketsu(4, n) = 1 And pj.Haino(4, n) = 1 Then img.Syuketsu2(n, 1) = 3
                        If pj.Syuketsu(5, n) = 1 And pj.Haino(5, n) = 1 Then img.Syuketsu2(n, 2) = 3
                        If pj.Syuketsu(6, n) = 1 And pj.Haino(6, n) = 1 Then img.Syuketsu2(n, 3) = 3
                    Next
                Next
                img.PocketLineColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketLine1)
                img.PocketLineColor2 = ColorTranslator.FromHtml(bs.ColorInfo.PocketLine2)
                img.SyuketsuColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketSyuketsu)
                img.HainoColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketHaino)
                img.SyuketsuHainoColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketSyuketsuHaino)
                img.BackColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketBackground)
                img.Pocket4mmColor = ColorTranslator.FromHtml(bs.ColorInfo.Pocket4mm)
                ' Pocket and Pocket2 hold the first half of pj and pj2, Pocket3 and Pocket4 the
                ' second half. PocketBMode still follows pj.BMode even though the codes above were
                ' filled per site.
                img.PocketMode = 3
                img.Pocket = Pocket
                img.Pocket2 = Pocket2
                img.Pocket3 = syuketsu
                img.Pocket4 = syuketsu2
                img.Doyo = pj.Doyo.Clone


                img.PocketLineMode1 = True
                img.PocketLineMode2 = True
                img.PocketBMode = pj.BMode
                Dim rtn As New PocketReturnImage
                ' On the flipped path, Image1 comes straight from Hanten. For the second half the
                ' stored arrays are moved in and MakeShiretsuImages runs, followed by bleeding
                ' codes, depths and Doyo numbers, giving Image2.
                If bs.HantenFlg Then
                    img.HantenFlg = True
                    img.Hanten(KokuImage.MakeMode.Pocket, False, True, False)
                    rtn.Image1 = img.GetImage
                    img.Pocket = img.Pocket3
                    img.Pocket2 = img.Pocket4
                    img.Syuketsu = img.Syuketsu2
                    ' Mode4 switches to mode 1 for the second half only.
                    If pj.PMode = PocketModeEnum.Mode4 Then img.PocketMode = 1
                    If img.MakeShiretsuImages(KokuImage.MakeMode.Pocket) Then
                        img.SetSyuketsu()
                        img.SetPocket()
                        img.SetDoyoNumber()
                        rtn.Image2 = img.GetImage
                    End If
                Else
                    ' On the unflipped path, each half is built, marked and read back with
                    ' GetImage in turn. The second half reassigns the local syuketsu arrays, which
                    ' are the same arrays already stored in Pocket3 and Pocket4.
                    If img.MakeShiretsuImages(KokuImage.MakeMode.Pocket) Then
                        img.SetSyuketsu()
                        img.SetPocket()
                        img.SetDoyoNumber()
                        rtn.Image1 = img.GetImage
                    End If
                    If pj.PMode = PocketModeEnum.Mode4 Then img.PocketMode = 1
                    img.Pocket = syuketsu
                    img.Pocket2 = syuketsu2
                    img.Syuketsu = img.Syuketsu2
                    If img.MakeShiretsuImages(KokuImage.MakeMode.Pocket) Then
                        img.SetSyuketsu()
                        img.SetPocket()
                        img.SetDoyoNumber()
                        rtn.Image2 = img.GetImage
                    End If
                End If
                Return rtn
            End Using
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Single comparison image: for each tooth it keeps the largest reading of pj and of pj2 in
    ''' column 1, plus a combined bleeding code from pj only. pj2's sites are not aligned first.
    ''' Only Image1 is set. Returns Nothing when the unflipped build fails or on any exception.
    ''' </summary>
    Public Shared Function PocketHikakuImage1(gr As GlobalRegistry, bs As BaseSettingInfo, pj As PocketItem, pj2 As PocketItem, KI As KanjyaItem) As PocketReturnImage
        Try
            Using img As New KokuImage
                img.BackColor = System.Drawing.ColorTranslator.FromHtml(bs.ColorInfo.PocketBackground)
                img.Doyo0Mode = bs.PocketDoyo0Mode
                img.DoyoImageMode = bs.PocketDoyoImgMode
                img.DoyoRomaMode = bs.PocketDoyoRomaMode
                Dim Pocket(50, 3) As Integer
                Dim Pocket2(50, 3) As Integer

                For nD As Integer = 1 To 4
                    For nW As Integer = 1 To 8
                        Dim n As Integer = nD * 10 + nW
                        Select Case pj.Kensashi(n)
                            Case 1
                                img.Shikan(n) = 0
                                img.Koku(n) = 1
                                If pj.Implant(n) = 0 Then
                                    If KI.Shishiki(n) = 6 Then
                                        img.Shikon(n) = 1
                                    Else
                                        img.Shikon(n) = 0
                                    End If
                                ElseIf pj.Implant(n) = 2 Then
                                    img.Shikon(n) = 1
                                Else
                                    img.Shikon(n) = 0
                                End If
                            Case 2
                                img.Shikan(n) = 0
                                img.Koku(n) = 2
                                img.Shikon(n) = 0
                            Case 3
                                If KI.Shishiki(n) = 4 Then
                                    img.Shikan(n) = 0
                                Else
                                    img.Shikan(n) = 9
                                End If
                                img.Mode(n) = 9
                        End Select
                        ' Each maximum starts from 0, so readings of 0 or less draw as 0. pMax is
                        ' reset before pj2 is scanned so pj's value cannot carry over. Example: pj
                        ' peaking at 5 and pj2 at 3 store 5 and 3.
                        Dim pMax As Integer = 0
                        If pj.Pocket(1, n) > pMax Then pMax = pj.Pocket(1, n)
                        If pj.Pocket(2, n) > pMax Then pMax = pj.Pocket(2, n)
                        If pj.Pocket(3, n) > pMax Then pMax = pj.Pocket(3, n)
                        If pj.Pocket(4, n) > pMax Then pMax = pj.Pocket(4, n)
                        If pj.Pocket(5, n) > pMax Then pMax = pj.Pocket(5, n)
                        If pj.Pocket(6, n) > pMax Then pMax = pj.Pocket(6, n)
                        Pocket(n, 1) = pMax
                        pMax = 0
                        If pj2.Pocket(1, n) > pMax Then pMax = pj2.Pocket(1, n)
                        If pj2.Pocket(2, n) > pMax Then pMax = pj2.Pocket(2, n)
                        If pj2.Pocket(3, n) > pMax Then pMax = pj2.Pocket(3, n)
                        If pj2.Pocket(4, n) > pMax Then pMax = pj2.Pocket(4, n)
                        If pj2.Pocket(5, n) > pMax Then pMax = pj2.Pocket(5, n)
                        If pj2.Pocket(6, n) > pMax Then pMax = pj2.Pocket(6, n)
                        Pocket2(n, 1) = pMax
                        Dim s As Integer = 0
                        If pj.Syuketsu(1, n) = 1 And pj.Haino(1, n) = 1 Then s = 3
                        If pj.Syuketsu(2, n) = 1 And pj.Haino(2, n) = 1 Then s = 3
                        If pj.Syuketsu(3, n) = 1 And pj.Haino(3, n) = 1 Then s = 3
                        If pj.Syuketsu(4, n) = 1 And pj.Haino(4, n) = 1 Then s = 3
                        If pj.Syuketsu(5, n) = 1 And pj.Haino(5, n) = 1 Then s = 3
                        If pj.Syuketsu(6, n) = 1 And pj.Haino(6, n) = 1 Then s = 3
                        If s = 0 Then
                            If pj.Syuketsu(1, n) = 1 Then s = 1
                            If pj.Syuketsu(2, n) = 1 Then s = 1
                            If pj.Syuketsu(3, n) = 1 Then s = 1
                            If pj.Syuketsu(4, n) = 1 Then s = 1
                            If pj.Syuketsu(5, n) = 1 Then s = 1
                            If pj.Syuketsu(6, n) = 1 Then s = 1
                        End If
                        If s = 0 Then
                            If pj.Haino(1, n) = 1 Then s = 2
                            If pj.Haino(2, n) = 1 Then s = 2
                            If pj.Haino(3, n) = 1 Then s = 2
                            If pj.Haino(4, n) = 1 Then s = 2
                            If pj.Haino(5, n) = 1 Then s = 2
                            If pj.Haino(6, n) = 1 Then s = 2
                        End If
                        img.Syuketsu(n, 1) = s
                    Next
                Next
                img.PocketLineColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketLine1)
                img.PocketLineColor2 = ColorTranslator.FromHtml(bs.ColorInfo.PocketLine2)
                img.SyuketsuColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketSyuketsu)
                img.HainoColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketHaino)
                img.SyuketsuHainoColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketSyuketsuHaino)
                img.BackColor = ColorTranslator.FromHtml(bs.ColorInfo.PocketBackground)
                img.Pocket4mmColor = ColorTranslator.FromHtml(bs.ColorInfo.Pocket4mm)
                ' Shrink mode off, both line modes on, PocketMode 1 and PocketBloodHa, matching
                ' the single-column data filled above.
                img.PocketTaisyukuMode = False
                img.PocketMode = 1
                img.PocketBMode = PocketBloodModeEnum.PocketBloodHa
                img.Pocket = Pocket
                img.Pocket2 = Pocket2
                img.Doyo = pj.Doyo.Clone

                img.PocketLineMode1 = True
                img.PocketLineMode2 = True
                Dim rtn As New PocketReturnImage
                ' The flipped path takes its image straight from Hanten and always returns rtn.
                ' The unflipped path builds and draws bleeding codes, depths and Doyo numbers, and
                ' returns Nothing if the build fails.
                If bs.HantenFlg Then
                    img.HantenFlg = True
                    img.Hanten(KokuImage.MakeMode.Pocket, False, True, False)
                    rtn.Image1 = img.GetImage
                ElseIf img.MakeShiretsuImages(KokuImage.MakeMode.Pocket) Then
                    img.SetSyuketsu()
                    img.SetPocket()
                    img.SetDoyoNumber()
                    rtn.Image1 = img.GetImage
                Else
                    Return Nothing
                End If
                Return rtn
            End Using
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Tooth-condition chart from a KokuItem. False when the chart is not saved or an exception
    ''' occurs.
    ''' </summary>
    Public Shared Function KokuShiretsuImage(gr As GlobalRegistry, bs As BaseSettingInfo, kj As KokuItem, ML As KokuMaster, KI As KanjyaItem, fn As String) As Boolean
        Try
            Using img As New KokuImage
                ' SetKokuImageData is called once per tooth and swallows its own exceptions. A bad
                ' master color on one tooth only cuts short that tooth's data, and the loop goes
                ' on.
                For nD As Integer = 1 To 4
                    For nW As Integer = 1 To 8
                        SetKokuImageData(kj, nD * 10 + nW, img, ML)
                    Next
                Next
                ' The unflipped path ignores the MakeShiretsuImages result and still calls
                ' SetByomei and saves, so success depends only on SaveShiretsu.
                If bs.HantenFlg Then
                    img.HantenFlg = True
                    img.Hanten(KokuImage.MakeMode.Koku, True, False, False)

                Else
                    img.MakeShiretsuImages(KokuImage.MakeMode.Koku)
                    img.SetByomei()

                End If
                ' The path is handed over through img.filename before SaveShiretsu is called.
                img.filename = fn
                If Not img.SaveShiretsu("") Then Return False
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Loads an existing chart file, applies the flip setting, calls WriteLR and returns GetImage's
    ''' result before the Using block disposes ki. There is no Try, so a missing or unreadable file
    ''' raises to the caller.
    ''' </summary>
    Public Shared Function KokuExistShiretsuImage(gr As GlobalRegistry, bs As BaseSettingInfo, fn As String) As Image
        Using ki As New KokuImage
            ki.LoadKokuFromImage(fn)
            ki.HantenFlg = bs.HantenFlg
            ki.WriteLR()
            Return ki.GetImage
        End Using
    End Function
    ''' <summary>
    ''' Tooth-condition chart in Batei form. False when the chart is not saved or an exception is
    ''' thrown.
    ''' </summary>
    Public Shared Function KokuBateiImage(gr As GlobalRegistry, bs As BaseSettingInfo, kj As KokuItem, ML As KokuMaster, KI As KanjyaItem, fn As String) As Boolean
        Try
            Using img As New BateiImage(False)
                For nD As Integer = 1 To 4
                    For nW As Integer = 1 To 8
                        SetBateiImageData(kj, nD * 10 + nW, img, ML)
                    Next
                Next
                ' MakeBateiImages runs before the optional flip and its result is not checked.
                ' WriteLR comes after the flip, and the path goes in through img.filename.
                img.MakeBateiImages(False)
                If bs.HantenFlg Then
                    img.HantenFlg = True
                    img.Hanten()
                End If
                img.WriteLR()
                img.filename = fn
                If Not img.SaveBatei("") Then Return False

            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Shared Sub SetBateiImageData(KJ As KokuItem, sNo As Integer, ByRef m As BateiImage, ByRef ML As KokuMaster)
        Try
            Dim fc As New List(Of String)
            ' Modes 1 and 3 give identical values, and 2 differs only by Koku 2. Mode 4 gives Mode
            ' 3, 5 gives Mode 1, 6 gives Mode 2, and 7 and 8 set Mode, Shikan and Shikon to 9.
            ' Example: Mode 6 yields Mode 2, Koku 1, Shikan 0, Shikon 0. Other values write
            ' nothing.
            Select Case KJ.Main(sNo).Mode
                Case 1
                    m.Mode(sNo) = 0
                    m.Koku(sNo) = 1
                    m.Shikan(sNo) = 0
                    m.Shikon(sNo) = 0
                Case 2
                    m.Mode(sNo) = 0
                    m.Koku(sNo) = 2
                    m.Shikan(sNo) = 0
                    m.Shikon(sNo) = 0
                Case 3
                    m.Mode(sNo) = 0
                    m.Koku(sNo) = 1
                    m.Shikan(sNo) = 0
                    m.Shikon(sNo) = 0
                Case 4
                    m.Mode(sNo) = 3
                    m.Koku(sNo) = 1
                    m.Shikan(sNo) = 0
                    m.Shikon(sNo) = 0
                Case 5
                    m.Mode(sNo) = 1
                    m.Koku(sNo) = 1
                    m.Shikan(sNo) = 0
                    m.Shikon(sNo) = 0
                Case 6
                    m.Mode(sNo) = 2
                    m.Koku(sNo) = 1
                    m.Shikan(sNo) = 0
                    m.Shikon(sNo) = 0
                Case 7
                    m.Mode(sNo) = 9
                    m.Koku(sNo) = 1
                    m.Shikan(sNo) = 9
                    m.Shikon(sNo) = 9
                Case 8
                    m.Mode(sNo) = 9
                    m.Koku(sNo) = 1
                    m.Shikan(sNo) = 9
                    m.Shikon(sNo) = 9

            End Select
            ' Any positive implant ID sets Shikon to 1 without consulting ML, overriding the value
            ' from the Mode table.
            If KJ.Main(sNo).Imp > 0 Then m.Shikon(sNo) = 1
            ' The lookup takes the first master with a matching ID. ShikanFlg sets 9 and ShidaiFlg
            ' sets 1; ShidaiFlg is checked second, so it wins when both are set. An empty color
            ' clears ShikanColor, and a non-empty one goes through FromHtml. ShikanColor is
            ' cleared when C is 0 or less but left alone when the ID is not found.
            If KJ.Main(sNo).C > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).C).FirstOrDefault
                If KM IsNot Nothing Then
                    If KM.ShikanFlg Then m.Shikan(sNo) = 9
                    If KM.ShidaiFlg Then m.Shikan(sNo) = 1
                    If KM.Color = "" Then
                        m.ShikanColor(sNo) = Nothing
                    Else
                        m.ShikanColor(sNo) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.ShikanColor(sNo) = Nothing
            End If
            ' An EasyMode master for C1 writes slot 5 instead of slot 1. A later C5 entry also
            ' writes slot 5 and, since it is processed afterwards, overwrites it.
            If KJ.Main(sNo).C1 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).C1).FirstOrDefault
                If KM IsNot Nothing Then
                    If KM.EasyMode Then
                        m.CSize(sNo, 5) = KM.Width
                        If KM.Color = "" Then
                            m.CColor(sNo, 5) = Nothing
                        Else
                            m.CColor(sNo, 5) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                        End If
                    Else
                        m.CSize(sNo, 1) = KM.Width
                        If KM.Color = "" Then
                            m.CColor(sNo, 1) = Nothing
                        Else
                            m.CColor(sNo, 1) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                        End If
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            End If
            ' C2 to C5 each write the slot matching their number with the master's Width and
            ' Color.
            If KJ.Main(sNo).C2 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).C2).FirstOrDefault
                If KM IsNot Nothing Then
                    m.CSize(sNo, 2) = KM.Width
                    If KM.Color = "" Then
                        m.CColor(sNo, 2) = Nothing
                    Else
                        m.CColor(sNo, 2) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            End If
            If KJ.Main(sNo).C3 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).C3).FirstOrDefault
                If KM IsNot Nothing Then
                    m.CSize(sNo, 3) = KM.Width
                    If KM.Color = "" Then
                        m.CColor(sNo, 3) = Nothing
                    Else
                        m.CColor(sNo, 3) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            End If
            If KJ.Main(sNo).C4 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).C4).FirstOrDefault
                If KM IsNot Nothing Then
                    m.CSize(sNo, 4) = KM.Width
                    If KM.Color = "" Then
                        m.CColor(sNo, 4) = Nothing
                    Else
                        m.CColor(sNo, 4) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            End If
            If KJ.Main(sNo).C5 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).C5).FirstOrDefault
                If KM IsNot Nothing Then
                    m.CSize(sNo, 5) = KM.Width
                    If KM.Color = "" Then
                        m.CColor(sNo, 5) = Nothing
                    Else
                        m.CColor(sNo, 5) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            End If
            If KJ.Main(sNo).I1 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).I1).FirstOrDefault
                If KM IsNot Nothing Then
                    If KM.EasyMode Then
                        m.ISize(sNo, 5) = KM.Width
                        If KM.Color = "" Then
                            m.IColor(sNo, 5) = Nothing
                        Else
                            m.IColor(sNo, 5) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                        End If
                    Else
                        m.ISize(sNo, 1) = KM.Width
                        If KM.Color = "" Then
                            m.IColor(sNo, 1) = Nothing
                        Else
                            m.IColor(sNo, 1) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                        End If
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            End If
            If KJ.Main(sNo).I2 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).I2).FirstOrDefault
                If KM IsNot Nothing Then
                    m.ISize(sNo, 2) = KM.Width
                    If KM.Color = "" Then
                        m.IColor(sNo, 2) = Nothing
                    Else
                        m.IColor(sNo, 2) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            End If
            If KJ.Main(sNo).I3 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).I3).FirstOrDefault
                If KM IsNot Nothing Then
                    m.ISize(sNo, 3) = KM.Width
                    If KM.Color = "" Then
                        m.IColor(sNo, 3) = Nothing
                    Else
                        m.IColor(sNo, 3) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            End If
            If KJ.Main(sNo).I4 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).I4).FirstOrDefault
                If KM IsNot Nothing Then
                    m.ISize(sNo, 4) = KM.Width
                    If KM.Color = "" Then
                        m.IColor(sNo, 4) = Nothing
                    Else
                        m.IColor(sNo, 4) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            End If
            If KJ.Main(sNo).I5 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).I5).FirstOrDefault
                If KM IsNot Nothing Then
                    m.ISize(sNo, 5) = KM.Width
                    If KM.Color = "" Then
                        m.IColor(sNo, 5) = Nothing
                    Else
                        m.IColor(sNo, 5) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
    Public Shared Sub SetKokuImageData(KJ As KokuItem, sNo As Integer, ByRef m As KokuImage, ByRef ML As KokuMaster)
        Try
            Dim fc As New List(Of String)
            ' The table matches SetBateiImageData except that Mode 3 sets Shikon to 9.
            Select Case KJ.Main(sNo).Mode
                Case 1
                    m.Mode(sNo) = 0
                    m.Koku(sNo) = 1
                    m.Shikan(sNo) = 0
                    m.Shikon(sNo) = 0
                Case 2
                    m.Mode(sNo) = 0
                    m.Koku(sNo) = 2
                    m.Shikan(sNo) = 0
                    m.Shikon(sNo) = 0
                Case 3
                    m.Mode(sNo) = 0
                    m.Koku(sNo) = 1
                    m.Shikan(sNo) = 0
                    m.Shikon(sNo) = 9
                Case 4
                    m.Mode(sNo) = 3
                    m.Koku(sNo) = 1
                    m.Shikan(sNo) = 0
                    m.Shikon(sNo) = 0
                Case 5
                    m.Mode(sNo) = 1
                    m.Koku(sNo) = 1
                    m.Shikan(sNo) = 0
                    m.Shikon(sNo) = 0
                Case 6
                    m.Mode(sNo) = 2
                    m.Koku(sNo) = 1
                    m.Shikan(sNo) = 0
                    m.Shikon(sNo) = 0
                Case 7
                    m.Mode(sNo) = 9
                    m.Koku(sNo) = 1
                    m.Shikan(sNo) = 9
                    m.Shikon(sNo) = 9
                Case 8
                    m.Mode(sNo) = 9
                    m.Koku(sNo) = 1
                    m.Shikan(sNo) = 9
                    m.Shikon(sNo) = 9
            End Select
            ' The implant sets Shikon 1 only when its ID is found in ML, and its short name joins
            ' the Byomei list.
            If KJ.Main(sNo).Imp > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).Imp).FirstOrDefault
                If KM IsNot Nothing Then
                    fc.Add(KM.Ryakumei)
                    m.Shikon(sNo) = 1
                End If
            End If
            If KJ.Main(sNo).C > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).C).FirstOrDefault
                If KM IsNot Nothing Then
                    If KM.ShikanFlg Then m.Shikan(sNo) = 9
                    If KM.ShidaiFlg Then m.Shikan(sNo) = 1
                    If KM.Color = "" Then
                        m.ShikanColor(sNo) = Nothing
                    Else
                        m.ShikanColor(sNo) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.ShikanColor(sNo) = Nothing
            End If
            ' C1 always uses slot 1 here, with no EasyMode redirect. When the ID is 0 or less, the
            ' slot's color and width are cleared so earlier values in the same KokuImage do not
            ' linger. A positive ID not found in ML leaves the slot as it was.
            If KJ.Main(sNo).C1 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).C1).FirstOrDefault
                If KM IsNot Nothing Then
                    m.CSize(sNo, 1) = KM.Width
                    If KM.Color = "" Then
                        m.CColor(sNo, 1) = Nothing
                    Else
                        m.CColor(sNo, 1) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.CColor(sNo, 1) = Nothing
                m.CSize(sNo, 1) = 0
            End If
            If KJ.Main(sNo).C2 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).C2).FirstOrDefault
                If KM IsNot Nothing Then
                    m.CSize(sNo, 2) = KM.Width
                    If KM.Color = "" Then
                        m.CColor(sNo, 2) = Nothing
                    Else
                        m.CColor(sNo, 2) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.CColor(sNo, 2) = Nothing
                m.CSize(sNo, 2) = 0
            End If
            If KJ.Main(sNo).C3 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).C3).FirstOrDefault
                If KM IsNot Nothing Then
                    m.CSize(sNo, 3) = KM.Width
                    If KM.Color = "" Then
                        m.CColor(sNo, 3) = Nothing
                    Else
                        m.CColor(sNo, 3) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.CColor(sNo, 3) = Nothing
                m.CSize(sNo, 3) = 0
            End If
            If KJ.Main(sNo).C4 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).C4).FirstOrDefault
                If KM IsNot Nothing Then
                    m.CSize(sNo, 4) = KM.Width
                    If KM.Color = "" Then
                        m.CColor(sNo, 4) = Nothing
                    Else
                        m.CColor(sNo, 4) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.CColor(sNo, 4) = Nothing
                m.CSize(sNo, 4) = 0
            End If
            If KJ.Main(sNo).C5 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).C5).FirstOrDefault
                If KM IsNot Nothing Then
                    m.CSize(sNo, 5) = KM.Width
                    If KM.Color = "" Then
                        m.CColor(sNo, 5) = Nothing
                    Else
                        m.CColor(sNo, 5) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.CColor(sNo, 5) = Nothing
                m.CSize(sNo, 5) = 0
            End If
            If KJ.Main(sNo).I1 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).I1).FirstOrDefault
                If KM IsNot Nothing Then
                    m.ISize(sNo, 1) = KM.Width
                    If KM.Color = "" Then
                        m.IColor(sNo, 1) = Nothing
                    Else
                        m.IColor(sNo, 1) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.IColor(sNo, 1) = Nothing
                m.ISize(sNo, 1) = 0
            End If
            If KJ.Main(sNo).I2 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).I2).FirstOrDefault
                If KM IsNot Nothing Then
                    m.ISize(sNo, 2) = KM.Width
                    If KM.Color = "" Then
                        m.IColor(sNo, 2) = Nothing
                    Else
                        m.IColor(sNo, 2) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.IColor(sNo, 2) = Nothing
                m.ISize(sNo, 2) = 0
            End If
            If KJ.Main(sNo).I3 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).I3).FirstOrDefault
                If KM IsNot Nothing Then
                    m.ISize(sNo, 3) = KM.Width
                    If KM.Color = "" Then
                        m.IColor(sNo, 3) = Nothing
                    Else
                        m.IColor(sNo, 3) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.IColor(sNo, 3) = Nothing
                m.ISize(sNo, 3) = 0
            End If
            If KJ.Main(sNo).I4 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).I4).FirstOrDefault
                If KM IsNot Nothing Then
                    m.ISize(sNo, 4) = KM.Width
                    If KM.Color = "" Then
                        m.IColor(sNo, 4) = Nothing
                    Else
                        m.IColor(sNo, 4) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.IColor(sNo, 4) = Nothing
                m.ISize(sNo, 4) = 0
            End If
            If KJ.Main(sNo).I5 > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).I5).FirstOrDefault
                If KM IsNot Nothing Then
                    m.ISize(sNo, 5) = KM.Width
                    If KM.Color = "" Then
                        m.IColor(sNo, 5) = Nothing
                    Else
                        m.IColor(sNo, 5) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.IColor(sNo, 5) = Nothing
                m.ISize(sNo, 5) = 0
            End If
            ' For P, an empty master color falls back to ShinikuDColor and leaves ShinikuHeight
            ' unchanged, while a set color also copies the master's Height. No P entry also
            ' restores the default color.
            If KJ.Main(sNo).P > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).P).FirstOrDefault
                If KM IsNot Nothing Then
                    If KM.Color = "" Then
                        m.ShinikuColor(sNo) = m.ShinikuDColor
                    Else
                        m.ShinikuColor(sNo) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                        m.ShinikuHeight(sNo) = KM.Height
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.ShinikuColor(sNo) = m.ShinikuDColor
            End If
            ' Pul and Per only set a color, which is cleared when the master color is empty or the
            ' ID is 0 or less.
            If KJ.Main(sNo).Pul > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).Pul).FirstOrDefault
                If KM IsNot Nothing Then
                    If KM.Color = "" Then
                        m.ShikonColor(sNo) = Nothing
                    Else
                        m.ShikonColor(sNo) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.ShikonColor(sNo) = Nothing
            End If
            If KJ.Main(sNo).Per > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).Per).FirstOrDefault
                If KM IsNot Nothing Then
                    If KM.Color = "" Then
                        m.PerColor(sNo) = Nothing
                    Else
                        m.PerColor(sNo) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.PerColor(sNo) = Nothing
            End If
            ' WSD sets width and color like a C slot and clears both when the ID is 0 or less.
            If KJ.Main(sNo).WSD > 0 Then
                Dim KM = ML.Items.Where(Function(c) c.ID = KJ.Main(sNo).WSD).FirstOrDefault
                If KM IsNot Nothing Then
                    m.WSDSize(sNo) = KM.Width
                    If KM.Color = "" Then
                        m.WSDColor(sNo) = Nothing
                    Else
                        m.WSDColor(sNo) = System.Drawing.ColorTranslator.FromHtml(KM.Color)
                    End If
                    fc.Add(KM.Ryakumei)
                End If
            Else
                m.WSDColor(sNo) = Nothing
                m.WSDSize(sNo) = 0
            End If
            ' Duplicate short names are dropped before storing. Example: C and C1 masters with the
            ' same Ryakumei produce one entry. Once this point is reached, Byomei is always
            ' replaced, with an empty list if no master was found.
            If fc.Count > 0 Then
                Dim s = fc.Distinct.ToList
                m.Byomei(sNo) = s
            Else
                m.Byomei(sNo) = fc
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Quotation chart. False when the chart is not saved or an exception occurs.
    ''' </summary>
    Public Shared Function QuotationBateiImage(gr As GlobalRegistry, bs As BaseSettingInfo, q As QuotationDataItem, KI As KanjyaItem, qq As List(Of QuotationMasterItem), FromLast As Boolean, AllColor As String, fn As String) As Boolean
        Try
            Using img As New BateiImage(False)
                SetQuotaionImageData(q, img, qq, FromLast, AllColor)
                img.MakeBateiImages(False)
                If bs.HantenFlg Then
                    img.HantenFlg = True
                    img.Hanten()
                End If
                img.WriteLR()
                img.filename = fn
                If Not img.SaveBatei("") Then Return False

            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Colors each tooth of the Batei chart by the quotation items that cover it. Items are visited
    ''' in an order set by FromLast, each picks one color, and every tooth with a positive S value
    ''' takes it, so the last visited item covering a tooth decides that tooth's color. Mode, Shikan
    ''' and Shikon are reset to 0 for all 32 teeth.
    ''' </summary>
    Public Shared Sub SetQuotaionImageData(q As QuotationDataItem, ByRef m As BateiImage, qq As List(Of QuotationMasterItem), FromLast As Boolean, AllColor As String)
        Dim QILIst As New List(Of QuotationItem)
        Dim Colors(50) As String '51個あるけど1から使う
        ' FromLast False visits QI from the end back to the start, so QI(0) is applied last and
        ' wins. FromLast True keeps the original order, so the final item wins. Example: QI(0)
        ' with color A and QI(1) with color B, both covering tooth 11, give A when FromLast is
        ' False and B when it is True.
        If Not FromLast Then
            For n = q.QI.Count - 1 To 0 Step -1
                QILIst.Add(q.QI(n))
            Next
        Else
            For n = 0 To q.QI.Count - 1
                QILIst.Add(q.QI(n))
            Next
        End If
        ' A non-empty AllColor overrides every item, then the item's own Color is used, then the
        ' Color of the first master whose Meisyo equals the item's. An item with no color from any
        ' source marks no tooth.
        For Each qi In QILIst
            Dim SColor = ""
            If AllColor <> "" Then
                SColor = AllColor
            Else
                If qi.Color <> "" Then
                    SColor = qi.Color
                Else
                    Dim QM = qq.Where(Function(cc) cc.Meisyo = qi.Meisyo).FirstOrDefault
                    If QM IsNot Nothing Then
                        SColor = QM.Color
                    End If
                End If
            End If
            ' Only teeth with S greater than 0 are colored. A later item overwrites an earlier
            ' color, but a tooth never loses its color to an item that does not cover it.
            If Not String.IsNullOrEmpty(SColor) Then
                For D = 1 To 4
                    For W = 1 To 8
                        Dim sNo = D * 10 + W
                        If qi.S(sNo) > 0 Then
                            Colors(sNo) = SColor
                        End If
                    Next
                Next
            End If
        Next
        ' Each tooth has its own Try, so an invalid color string affects only that tooth. The
        ' Mode, Shikan and Shikon resets that come before the color still take effect.
        For D = 1 To 4
            For W = 1 To 8
                Dim sNo = D * 10 + W
                Try
                    m.Mode(sNo) = 0
                    m.Shikan(sNo) = 0
                    m.Shikon(sNo) = 0
                    ' Slots never colored hold Nothing, and VB string comparison treats Nothing as
                    ' equal to an empty string, so those teeth get no ShikanColor.
                    If Colors(sNo) = "" Then
                        m.ShikanColor(sNo) = Nothing
                    Else
                        m.ShikanColor(sNo) = System.Drawing.ColorTranslator.FromHtml(Colors(sNo))
                    End If
                Catch ex As Exception
                End Try
            Next
        Next

    End Sub

End Class
