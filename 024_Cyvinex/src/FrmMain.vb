' Imports exam records fetched through the DUCyvinexAPI1 component into per-patient pocket and
' plaque XML files, then redraws their chart images and writes image-info and log entries.
' CmdOK_Click walks a range of patient numbers. For each exam record it builds a blank item with
' SetPocketNewData or SetPlaqueNewData and expands the item's fixed-width Save strings into
' per-tooth arrays with OpenPocketData or OpenPlaqueData. It then overlays the fetched values and
' flattens the arrays back into Save strings before SaveXmlClass is called. PlaqueCalc derives the
' plaque totals between the overlay and the flattening. The form-level gr and BS are shared by
' every helper for folder paths, defaults and mode flags.
Imports MIC.API.DUCyvinexAPI

Public Class FrmMain
    ''' <summary>
    ''' Declared before BS because field initializers run in declaration order. BS reads gr.BS while
    ''' the form is being built, so swapping the two lines would read from a gr that is still
    ''' Nothing.
    ''' </summary>
    Private gr As New GlobalRegistry(False, True, False, False)
    Private BS As BaseSettingInfo = gr.BS
    Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles CmdOK.Click
        ' Every later path is built under folders returned by gr, so the run stops before touching
        ' anything if the base folder cannot be reached.
        If System.IO.Directory.Exists(gr.GetBaseFolder) = False Then
            MessageBox.Show("DCFフォルダにアクセスできません")
            Exit Sub
        End If
        If tStart.Text = "" Then
            MessageBox.Show("開始番号を入力してください")
            Exit Sub
        ElseIf Not IsNumeric(tStart.Text) Then
            MessageBox.Show("開始番号が正しくありません")
            Exit Sub
        End If
        ' A blank end number imports a single patient: start 120 with the end left blank imports
        ' only 120.
        If tEnd.Text = "" Then tEnd.Text = tStart.Text
        If Not IsNumeric(tEnd.Text) Then
            MessageBox.Show("終了番号が正しくありません")
            Exit Sub
        End If
        ' IsNumeric also accepts values such as 2.5, which CLng rounds to even, so 2.5 is read as
        ' 2. The comparison, the bar size and the loop all use the rounded numbers.
        If CLng(tEnd.Text) < CLng(tStart.Text) Then
            MessageBox.Show("終了番号が正しくありません")
            Exit Sub
        End If

        ' Disabling the form blocks a second click, while Application.DoEvents below keeps the
        ' window repainting between patients.
        Me.Enabled = False
        ' One step per patient number, so 100 to 104 gives Maximum 5.
        PB.Maximum = CLng(tEnd.Text) - CLng(tStart.Text) + 1
        PB.Value = 0
        For index As Long = CLng(tStart.Text) To CLng(tEnd.Text)
            ' KI supplies the chart number used for every folder path below and the ShishikiSave
            ' string that the New*Data helpers read.
            Dim KI As KanjyaItem = gr.GetKanjya(index, False)

            ' A number with no registered patient (a record without a name) is skipped: no exam
            ' folders are made and the server is not asked. Skipping here also skips
            ' PB.Value += 1. The bar is filled at the end instead.
            If KI.KanjyaMei = "" Then Continue For

            '患者フォルダに必要なフォルダがない場合生成する
            If System.IO.Directory.Exists(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), ("CP"))) = False Then System.IO.Directory.CreateDirectory(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), ("CP")))
            ' CP receives images and image-info XML, and Clinical receives exam XML. Both are
            ' created before the fetch, so they exist even when the API later returns nothing for
            ' this patient.
            If System.IO.Directory.Exists(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), ("Clinical"))) = False Then System.IO.Directory.CreateDirectory(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), ("Clinical")))

            Dim KD As IEnumerable(Of KensahyoData)
            Try
                ' A failed fetch is swallowed and the loop moves on to the next patient number. No
                ' message is shown, and that patient's progress step is not added.
                KD = DUCyvinexAPI1.GetAllKensahyoData(KI.KaruteNo)
            Catch ex As Exception
                Continue For
            End Try

            ' Each KensahyoData is one exam date. A record can carry pocket data, plaque data or
            ' both, and each part is written to its own dated file.
            For Each K As KensahyoData In KD
                If K IsNot Nothing Then
                    If K.Pockets IsNot Nothing Then
                        ' The file name is keyed by exam date alone, so two records with the same
                        ' date target the same POCKETyyyyMMdd.xml. With Chk checked, the second of
                        ' them is skipped because the first has just written the file.
                        Dim PocketFilePath As String = System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical" & "\POCKET" & K.Date.ToString("yyyyMMdd") & ".xml")
                        ' Chk keeps existing files: if it is checked and the file is present, the
                        ' record's pocket part is not imported. Any other combination overwrites
                        ' the file.
                        If Not Chk.Checked Or System.IO.File.Exists(PocketFilePath) = False Then
                            Dim PTArray As List(Of PocketAndMobility) = K.Pockets
                            Dim PT As PocketItem = Nothing

                            ' KensaPoints chooses how many sites per tooth are filled: 1 gives
                            ' Mode1, 2 gives Mode4 and 3 gives Mode6, meaning one, four or six
                            ' rows. Any other value leaves PT Nothing.
                            Select Case K.KensaPoints
                                Case 1
                                    PT = SetPocketNewData(K.Date, KI, 1)
                                Case 2
                                    PT = SetPocketNewData(K.Date, KI, 4)
                                Case 3
                                    PT = SetPocketNewData(K.Date, KI, 6)
                            End Select
                            ' Continue For here leaves the innermost loop, the For Each over
                            ' records, so the plaque part of this same record is skipped as well.
                            If PT Is Nothing Then Continue For
                            PT.KNo = KI.KaruteNo

                            ' The defaults go through OpenPocketData before any Kensashi is
                            ' overwritten. Teeth that the chart marks above 2 are therefore zeroed
                            ' there, while other teeth keep PocketDefaultDepth wherever the API
                            ' sends a negative depth.
                            PT = OpenPocketData(PT, KI) '現在のデータをPJより代入（OpenPocketBase）

                            ' Resets slots 11-18, 21-28, 31-38 and 41-48 to 3, so only teeth
                            ' present in the API data come out with values. Slots outside that
                            ' pattern (1-10, 19, 20, 29, 30, 39, 40, 49, 50) keep what
                            ' OpenPocketData parsed from the chart.
                            For i = 1 To 4
                                For j = 1 To 8
                                    PT.Kensashi(i * 10 + j) = 3
                                Next
                            Next

                            PT.BMode = PocketBloodModeEnum.PocketBloodBui
                            For Each D As PocketAndMobility In PTArray
                                Dim FDI As Integer = D.FDI
                                ' FDI numbers above 48 are stored 40 lower and flagged 2. FDI 55
                                ' fills slot 15 with Kensashi 2, while FDI 15 fills slot 15 with
                                ' Kensashi 1. Both share one slot, and whichever comes later in
                                ' the list sets the flag.
                                If D.FDI > 48 Then
                                    FDI -= 40
                                    PT.Kensashi(FDI) = 2
                                Else
                                    PT.Kensashi(FDI) = 1
                                End If
                                ' A Mobility of -1 or below leaves the Doyo value parsed from
                                ' DoyoSave, which SetPocketNewData fills with zeros.
                                If D.Mobility > -1 Then

                                    PT.Doyo(FDI) = D.Mobility

                                End If
                                ' OnlyB is set if any of the six EPP entries equals -98 and is not
                                ' cleared in this loop, so a single such tooth marks the whole
                                ' item.
                                For i1 As Integer = 0 To 5
                                    If D.EPP(i1) = -98 Then
                                        PT.OnlyB = True
                                    End If
                                Next
                                'ポケット値
                                Select Case K.KensaPoints
                                    ' Negative depths are not copied, leaving the default depth or
                                    ' the zero set by OpenPocketData. The bleeding flags are
                                    ' always overwritten with 1 or 0.
                                    Case 1
                                        If D.EPP(0) > -1 Then PT.Pocket(1, FDI) = D.EPP(0)
                                        If D.Blood(0) Then
                                            PT.Syuketsu(1, FDI) = 1
                                        Else
                                            PT.Syuketsu(1, FDI) = 0
                                        End If
                                    Case 2
                                        ' In four-site mode the API order is shifted. EPP(3) and
                                        ' Blood(3) go to row 1, and EPP(0)-EPP(2) with
                                        ' Blood(0)-Blood(2) go to rows 2-4. EPP values 2,3,4,5 are
                                        ' therefore stored as rows 1-4 = 5,2,3,4.
                                        If D.EPP(3) > -1 Then PT.Pocket(1, FDI) = D.EPP(3)
                                        If D.EPP(0) > -1 Then PT.Pocket(2, FDI) = D.EPP(0)
                                        If D.EPP(1) > -1 Then PT.Pocket(3, FDI) = D.EPP(1)
                                        If D.EPP(2) > -1 Then PT.Pocket(4, FDI) = D.EPP(2)
                                        If D.Blood(3) Then
                                            PT.Syuketsu(1, FDI) = 1
                                        Else
                                            PT.Syuketsu(1, FDI) = 0
                                        End If
                                        If D.Blood(0) Then
                                            PT.Syuketsu(2, FDI) = 1
                                        Else
                                            PT.Syuketsu(2, FDI) = 0
                                        End If
                                        If D.Blood(1) Then
                                            PT.Syuketsu(3, FDI) = 1
                                        Else
                                            PT.Syuketsu(3, FDI) = 0
                                        End If
                                        If D.Blood(2) Then
                                            PT.Syuketsu(4, FDI) = 1
                                        Else
                                            PT.Syuketsu(4, FDI) = 0
                                        End If
                                    Case 3
                                        ' Six-site mode copies EPP(n) and Blood(n) straight into
                                        ' row n+1.
                                        If D.EPP(0) > -1 Then PT.Pocket(1, FDI) = D.EPP(0)
                                        If D.EPP(1) > -1 Then PT.Pocket(2, FDI) = D.EPP(1)
                                        If D.EPP(2) > -1 Then PT.Pocket(3, FDI) = D.EPP(2)
                                        If D.EPP(3) > -1 Then PT.Pocket(4, FDI) = D.EPP(3)
                                        If D.EPP(4) > -1 Then PT.Pocket(5, FDI) = D.EPP(4)
                                        If D.EPP(5) > -1 Then PT.Pocket(6, FDI) = D.EPP(5)
                                        If D.Blood(0) Then
                                            PT.Syuketsu(1, FDI) = 1
                                        Else
                                            PT.Syuketsu(1, FDI) = 0
                                        End If
                                        If D.Blood(1) Then
                                            PT.Syuketsu(2, FDI) = 1
                                        Else
                                            PT.Syuketsu(2, FDI) = 0
                                        End If
                                        If D.Blood(2) Then
                                            PT.Syuketsu(3, FDI) = 1
                                        Else
                                            PT.Syuketsu(3, FDI) = 0
                                        End If
                                        If D.Blood(3) Then
                                            PT.Syuketsu(4, FDI) = 1
                                        Else
                                            PT.Syuketsu(4, FDI) = 0
                                        End If
                                        If D.Blood(4) Then
                                            PT.Syuketsu(5, FDI) = 1
                                        Else
                                            PT.Syuketsu(5, FDI) = 0
                                        End If
                                        If D.Blood(5) Then
                                            PT.Syuketsu(6, FDI) = 1
                                        Else
                                            PT.Syuketsu(6, FDI) = 0
                                        End If
                                End Select
                            Next

                            '空のデータを書き込んでおく
                            '\r\n状態にならないよう注意

                            For i1 As Integer = 0 To 6
                                ' Index 0 of every Save array stays empty. Rows 1-6 are rebuilt
                                ' below by appending one fixed-width field per slot, so they must
                                ' start empty or the new text would land after the old defaults.
                                PT.PocketSave(i1) = ""
                                PT.SyuketsuSave(i1) = ""
                                PT.HainoSave(i1) = ""
                                PT.FurcationSave(i1) = ""
                                PT.GBISave(i1) = ""
                                PT.AlSave(i1) = ""
                            Next
                            PT.TaisyukuSave = ""
                            PT.FuchakuSave = ""
                            PT.KensashiSave = ""
                            PT.DoyoSave = ""
                            PT.ImplantSave = ""

                            '\r\n状態にならないよう注意
                            '歯ごとに検査指を0,1,2,3のいずれかで記述（失活歯はフォトのみでもO＝1にする）
                            For i1 As Integer = 1 To 50
                                ' Fields are appended for slots 1-50 in order, which is the layout
                                ' OpenPocketData slices back: one-digit fields at position slot-1
                                ' and two-digit fields at slot*2-2.
                                If PT.Kensashi(i1) = 0 Then
                                    PT.KensashiSave &= "0"
                                Else
                                    PT.KensashiSave &= PT.Kensashi(i1)
                                End If

                                ' An Implant value of 0 is written as 1, the same digit
                                ' SetPocketNewData uses for slots whose chart digit is not 6.
                                If PT.Implant(i1) = 0 Then
                                    PT.ImplantSave &= "1"
                                Else
                                    PT.ImplantSave &= PT.Implant(i1)
                                End If

                                ' Teeth with Kensashi 3 or 0 get zero placeholders so every string
                                ' keeps its width: Taisyuku and Fuchaku stay 100 characters and
                                ' Doyo 50.
                                If PT.Kensashi(i1) = 3 Or PT.Kensashi(i1) = 0 Then
                                    PT.TaisyukuSave &= "00"
                                    PT.FuchakuSave &= "00"
                                    PT.DoyoSave &= "0"
                                Else
                                    ' D2 assumes values 0-99. A value of 100, or a negative one
                                    ' such as -1 written as -01, would widen the field and shift
                                    ' every later tooth.
                                    PT.TaisyukuSave &= String.Format("{0:D2}", PT.Taisyuku(i1))
                                    ' Doyo is appended as a bare integer, so it must be a single
                                    ' digit 0-9 for the one-character slices to line up.
                                    PT.DoyoSave &= PT.Doyo(i1)
                                    PT.FuchakuSave &= String.Format("{0:D2}", PT.Fuchaku(i1))
                                End If
                                For j = 1 To 6
                                    ' Rows beyond the active mode are padded with zeros. Mode1
                                    ' writes real values only in row 1, Mode4 in rows 1-4, and
                                    ' Mode6 in all six.
                                    If (PT.PMode = PocketModeEnum.Mode1 And j > 1) Or (PT.PMode = PocketModeEnum.Mode4 And j > 4) Then
                                        'FCBなしの場合のポケットデフォルトは」00（未記入）
                                        PT.PocketSave(j) &= "00"
                                        PT.AlSave(j) &= "00"
                                        PT.SyuketsuSave(j) &= "0"        '17.1.24未記入追加(歯なし）
                                        PT.HainoSave(j) &= "0"
                                        PT.GBISave(j) &= "0"

                                    Else
                                        If PT.Kensashi(i1) = 3 Or PT.Kensashi(i1) = 0 Then
                                            '歯なしの場合ポケットデフォルトは00（歯なし）
                                            PT.PocketSave(j) &= "00"
                                            PT.AlSave(j) &= "00"
                                            PT.SyuketsuSave(j) &= "0"
                                            PT.HainoSave(j) &= "0"
                                            PT.GBISave(j) &= "0"
                                        Else
                                            ' Pocket and AL take two digits per tooth, giving 100
                                            ' characters per row. Bleeding, Haino and GBI take one
                                            ' digit, giving 50 characters.
                                            PT.PocketSave(j) &= String.Format("{0:D2}", PT.Pocket(j, i1))
                                            PT.AlSave(j) &= String.Format("{0:D2}", PT.AL(j, i1))
                                            PT.SyuketsuSave(j) &= PT.Syuketsu(j, i1)
                                            PT.HainoSave(j) &= PT.Haino(j, i1)
                                            PT.GBISave(j) &= PT.GBI(j, i1)
                                        End If
                                    End If

                                    ' Furcation depends only on Kensashi, not on the mode, so all
                                    ' six rows carry values for present teeth.
                                    If PT.Kensashi(i1) = 3 Or PT.Kensashi(i1) = 0 Then
                                        PT.FurcationSave(j) &= "0"
                                    Else
                                        PT.FurcationSave(j) &= PT.Furcation(j, i1)
                                    End If
                                Next j
                            Next i1

                            ' Runs after the Save strings are rebuilt and before the item is
                            ' serialized.
                            PPFunction.CalcPocket(PT, KI, BS)
                            ' Images, Euro data, image-info files and the log entry are produced
                            ' only when the XML save returns True.
                            If GlobalRegistry.NXmlClass.SaveXmlClass(PocketFilePath, PT, GetType(PocketItem), False, Nothing) = True Then
                                '画像の保存
                                '画像を削除
                                PocketImageDelete.Delete(gr, KI.KaruteNo, PT.Kensabi, True)
                                ' Both images are named from PT.Kensabi, which SetPocketNewData
                                ' set to K.Date, so they pair with the XML of the same date.
                                Ope.PocketSaveImage(gr, BS, PT, KI, System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\POCKET" & PT.Kensabi.ToString("yyyyMMdd") & ".jpg"))
                                Ope.PocketKarteImageWithDoyo(gr, BS, PT, System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\POCKET" & PT.Kensabi.ToString("yyyyMMdd") & "_4.jpg"), Nothing, 0, False, "")

                                'ユーロデータが存在しない場合は空のユーロを作る
                                If BS.PocketWithEuroData = True Then
                                    ' Looks for an existing Euro record dated on or before this
                                    ' exam. Only when none exists is an empty one written for the
                                    ' exam date.
                                    Dim DI As New System.IO.DirectoryInfo(System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical"))
                                    Dim EI As List(Of EuroItem) = New List(Of EuroItem)

                                    If DI.Exists = True Then
                                        'EURO.xmlのあるファイルを全て開く
                                        For Each Fil As System.IO.FileInfo In DI.GetFiles("EURO*.xml")
                                            ' Files that load as Nothing are left out rather than
                                            ' stopping the scan.
                                            Dim EZ As EuroItem = GlobalRegistry.NXmlClass.LoadXmlClass(Fil.FullName, GetType(EuroItem))
                                            If EZ IsNot Nothing Then EI.Add(EZ)
                                        Next
                                    End If

                                    ' Picks the newest record not later than the exam. If records
                                    ' exist both before and after the exam, the latest earlier one
                                    ' is found and nothing is written. An exam earlier than every
                                    ' record finds none.
                                    Dim AR = From D1 As EuroItem In EI
                                             Where D1.Kensabi <= PT.Kensabi
                                             Order By D1.Kensabi Descending

                                    Dim ED As EuroItem = AR.FirstOrDefault
                                    If ED Is Nothing Then
                                        ED = New EuroItem
                                        ED.Kensabi = PT.Kensabi
                                        ED.KNo = PT.KNo
                                        ' ShindanSave holds 50 zeros, one character per slot, like
                                        ' the other one-digit Save strings.
                                        ED.ShindanSave = "00000000000000000000000000000000000000000000000000"
                                        ED.Kensabi = PT.Kensabi
                                        Dim fPath As String = System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical" & "\EURO" & ED.Kensabi.ToString("yyyyMMdd") & ".xml")
                                        GlobalRegistry.NXmlClass.SaveXmlClass(fPath, ED, GetType(EuroItem), False, Nothing)
                                    End If
                                End If

                                '画像ファイル xmlの保存（バックアップ用）
                                If BS.PPSavePictureKbn = 0 Or BS.PPSavePictureKbn = 1 Or BS.PPSavePictureKbn = 3 Then
                                    ' PPSavePictureKbn 0, 1 or 3 writes the info file named like
                                    ' POCKET….jpg, and 2 or 3 writes the one for the _4 image.
                                    ' Value 3 therefore writes both and any other value writes
                                    ' neither. Both files point SourceFile at the Clinical POCKET
                                    ' XML.
                                    Dim IF1 As New ImageInfomation
                                    IF1.SourceFile = "POCKET" & PT.Kensabi.ToString("yyyyMMdd") & ".xml"
                                    IF1.ImageDate = PT.Kensabi
                                    IF1.ExeID = ExeIDEnum.Pocket
                                    IF1.ImageType = ImageTypeEnum.Clinical
                                    IF1.KNo = gr.GetPatientNo(KI.KaruteNo)
                                    GlobalRegistry.NXmlClass.SaveXmlClass(System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\POCKET" & PT.Kensabi.ToString("yyyyMMdd") & ".xml"), IF1, GetType(ImageInfomation), False, gr)
                                End If

                                If BS.PPSavePictureKbn = 2 Or BS.PPSavePictureKbn = 3 Then
                                    Dim IF1 As New ImageInfomation
                                    IF1.SourceFile = "POCKET" & PT.Kensabi.ToString("yyyyMMdd") & ".xml"
                                    IF1.ImageDate = PT.Kensabi
                                    IF1.ExeID = ExeIDEnum.Pocket
                                    IF1.ImageType = ImageTypeEnum.Clinical
                                    IF1.KNo = gr.GetPatientNo(KI.KaruteNo)
                                    GlobalRegistry.NXmlClass.SaveXmlClass(System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\POCKET" & PT.Kensabi.ToString("yyyyMMdd") & "_4.xml"), IF1, GetType(ImageInfomation), False, gr)
                                End If

                                gr.SetLog("Pocket", KI.KaruteNo, KI.KanjyaMei, "(Paletteインポート保存)" & PT.Kensabi.ToString("yyyyMMdd"), 0, Date.MinValue, "")
                            End If
                        End If
                    End If
                    ' Plaque handling runs for the same record whether or not a pocket file was
                    ' written, unless the Continue For above ended the record early.
                    If K.PlaqueScores IsNot Nothing Then
                        Dim PlaqueFilePath As String = System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical" & "\PLAQUE" & K.Date.ToString("yyyyMMdd") & ".xml")
                        If Not Chk.Checked Or System.IO.File.Exists(PlaqueFilePath) = False Then
                            Dim PT As PlaqueItem = SetPlaqueNewData(K.Date, KI)
                            ' SetPlaqueNewData's zero strings are parsed here, so chart teeth with
                            ' Kensashi 3 get zero plaque before the imported sites are overlaid.
                            PT = OpenPlaqueData(PT)     '現在のデータをPJより代入
                            For i = 1 To 4
                                For j = 1 To 8
                                    PT.Kensashi(i * 10 + j) = 3
                                Next
                            Next
                            ' Forces PlaqueModeEnum.OLeary, replacing the BS.PlaqueMode set in
                            ' SetPlaqueNewData. PlaqueCalc therefore counts four sites for every
                            ' tooth.
                            PT.PMode = PlaqueModeEnum.OLeary
                            For Each D As PlaqueScore In K.PlaqueScores
                                Dim FDI As Integer = D.FDI
                                If D.FDI > 48 Then
                                    FDI -= 40
                                    PT.Kensashi(FDI) = 2
                                Else
                                    PT.Kensashi(FDI) = 1
                                End If

                                ' Sites are only ever set to 1 here, so a site stays 0 unless a
                                ' PCR flag marks it. PCR(0) to PCR(3) map to rows 1, 4, 3 and 2.
                                If D.PCR(0) = True Then PT.Plaque(1, FDI) = 1
                                If D.PCR(1) = True Then PT.Plaque(4, FDI) = 1
                                If D.PCR(2) = True Then PT.Plaque(3, FDI) = 1
                                If D.PCR(3) = True Then PT.Plaque(2, FDI) = 1

                            Next
                            ' Totals are computed from the arrays, using the Kensashi values just
                            ' assigned, before KNo and the Save strings are set.
                            PlaqueCalc(PT)
                            PT.KNo = KI.KaruteNo

                            '\r\n状態にならないよう注意
                            For i1 As Integer = 0 To 5
                                PT.PlaqueSave(i1) = ""
                            Next
                            PT.KensashiSave = ""

                            '歯ごとに検査指を0,1,2,3のいずれかで記述（失活歯はフォトのみでもO＝1にする）
                            For i1 As Integer = 1 To 50
                                If PT.Kensashi(i1) = 0 Then
                                    PT.KensashiSave &= "0"
                                Else
                                    PT.KensashiSave &= PT.Kensashi(i1)
                                End If
                                ' Five rows are written even though this import fills at most
                                ' four, so row 5 stays 0 for present teeth.
                                For j = 1 To 5
                                    '歯ごとにポケットを記述。（101-　～犬歯まで
                                    If PT.Kensashi(i1) = 3 Or PT.Kensashi(i1) = 0 Then
                                        PT.PlaqueSave(j) &= "0"
                                    Else
                                        PT.PlaqueSave(j) &= PT.Plaque(j, i1)
                                    End If
                                Next j
                            Next i1
                            ' Old images are deleted and redrawn only when the plaque XML saved.
                            If GlobalRegistry.NXmlClass.SaveXmlClass(PlaqueFilePath, PT, GetType(PlaqueItem), False, Nothing) = True Then
                                '画像の削除
                                NFil.FileDelete(System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\PLAQUE" & PT.Kensabi.ToString("yyyyMMdd") & "_1.jpg"))
                                ' The _1 image and the thumbnail copies are deleted before
                                ' redrawing. The main PLAQUE jpg is passed straight to PlaqueImage
                                ' without a prior delete.
                                NFil.FileDelete(System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\Thumbnail\PLAQUE" & PT.Kensabi.ToString("yyyyMMdd") & ".jpg"))
                                NFil.FileDelete(System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\Thumbnail500\PLAQUE" & PT.Kensabi.ToString("yyyyMMdd") & ".jpg"))
                                NFil.FileDelete(System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\Thumbnail\PLAQUE" & PT.Kensabi.ToString("yyyyMMdd") & "_1.jpg"))
                                NFil.FileDelete(System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\Thumbnail500\PLAQUE" & PT.Kensabi.ToString("yyyyMMdd") & "_1.jpg"))

                                Ope.PlaqueImage(gr, BS, PT, System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\PLAQUE" & PT.Kensabi.ToString("yyyyMMdd") & ".jpg"))
                                Ope.PlaqueKarteImage(gr, BS, PT, System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\PLAQUE" & PT.Kensabi.ToString("yyyyMMdd") & "_1.jpg"), "")

                                ' Uses the same PPSavePictureKbn rule as the pocket part, with the
                                ' second info file named _1 to match PlaqueKarteImage's output.
                                If BS.PPSavePictureKbn = 0 Or BS.PPSavePictureKbn = 1 Or BS.PPSavePictureKbn = 3 Then
                                    '画像ファイル xmlの保存（バックアップ用）
                                    Dim IF1 As New ImageInfomation
                                    IF1.SourceFile = "PLAQUE" & PT.Kensabi.ToString("yyyyMMdd") & ".xml"
                                    IF1.ImageDate = PT.Kensabi
                                    IF1.ExeID = ExeIDEnum.Plaque
                                    IF1.ImageType = ImageTypeEnum.Clinical
                                    IF1.KNo = gr.GetPatientNo(KI.KaruteNo)
                                    GlobalRegistry.NXmlClass.SaveXmlClass(System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\PLAQUE" & PT.Kensabi.ToString("yyyyMMdd") & ".xml"), IF1, GetType(ImageInfomation), False, gr)
                                End If

                                If BS.PPSavePictureKbn = 2 Or BS.PPSavePictureKbn = 3 Then
                                    Dim IF1 As New ImageInfomation
                                    IF1.SourceFile = "PLAQUE" & PT.Kensabi.ToString("yyyyMMdd") & ".xml"
                                    IF1.ImageDate = PT.Kensabi
                                    IF1.ExeID = ExeIDEnum.Plaque
                                    IF1.ImageType = ImageTypeEnum.Clinical
                                    IF1.KNo = gr.GetPatientNo(KI.KaruteNo)
                                    GlobalRegistry.NXmlClass.SaveXmlClass(System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "CP\PLAQUE" & PT.Kensabi.ToString("yyyyMMdd") & "_1.xml"), IF1, GetType(ImageInfomation), False, gr)
                                End If
                                ' Logged only when the plaque XML saved. The date uses the default
                                ' date format, not yyyyMMdd.
                                gr.SetLog("Plaque", KI.KaruteNo, KI.KanjyaMei, PT.Kensabi & "のデータをPaletteインポート保存しました", 0, Date.MinValue, "")
                            End If
                        End If
                    End If
                End If
            Next
            ' Not reached when the fetch failed or the patient had no name. Otherwise it adds one
            ' step per patient number, even if some records were skipped.
            PB.Value += 1
            Application.DoEvents()
        Next
        PB.Value = PB.Maximum
        MessageBox.Show("終了しました")
        ' The form closes after one run. Mono does not close a disabled form.
        Me.Enabled = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Expands KensashiSave and PlaqueSave rows 1-5 into arrays, one character per slot 1-50. Each
    ''' string needs at least 50 digit characters, because a shorter string or a non-digit makes
    ''' Substring or CInt throw. Slots with Kensashi 3 or more get 0 in every row, whatever digits
    ''' are stored.
    ''' </summary>
    Private Function OpenPlaqueData(ByVal PJ As PlaqueItem) As PlaqueItem

        For i1 As Integer = 1 To 50
            '検査元号ごとに検査指を一旦呼び出し
            '\r\n状態にならないよう注意
            PJ.Kensashi(i1) = CInt(PJ.KensashiSave.Substring(i1 - 1, 1))
            '検査指が3なら以下は0にする
            For j = 1 To 5
                If PJ.Kensashi(i1) < 3 Then
                    '\r\n状態にならないよう注意

                    PJ.Plaque(j, i1) = CInt(PJ.PlaqueSave(j).Substring(i1 - 1, 1))

                Else
                    PJ.Plaque(j, i1) = 0
                End If
            Next j
        Next i1

        Return PJ
    End Function
    ''' <summary>
    ''' Computes the plaque percentage over slots 11-48 with Kensashi 1 or 2. Slots whose last digit
    ''' is below 4 count 4 sites, and the others count SCOUNT: 5 in Tsuho mode, 4 otherwise. A site
    ''' counts when its Plaque value is 1. For example, 20 teeth give 80 sites, and 20 marked sites
    ''' give Pcr 25.
    ''' </summary>
    Private Sub PlaqueCalc(ByVal PJ As PlaqueItem)
        Dim CheckCount As Integer
        Dim ToothCount As Integer = 0
        Dim AllCount As Integer = 0
        CheckCount = 0

        Dim SCOUNT As Integer = 0

        If PJ.PMode = PlaqueModeEnum.Tsuho Then
            '大臼歯
            SCOUNT = 5
        Else
            SCOUNT = 4
        End If
        For i = 1 To 4
            For j1 As Integer = 1 To 8
                Dim TEETH As Integer = i * 10 + j1
                If PJ.Kensashi(TEETH) = 1 Or PJ.Kensashi(TEETH) = 2 Then
                    Dim ST As Integer = 0
                    ToothCount += 1
                    If (j1) < 4 Then
                        ST = 4
                    Else
                        ST = SCOUNT
                    End If

                    AllCount += ST

                    For j1_1 As Integer = 1 To ST
                        If PJ.Plaque(j1_1, TEETH) = 1 Then

                            CheckCount += 1


                        End If
                    Next

                End If
            Next
        Next

        If AllCount > 0 Then
            ' CInt rounds halves to even: 1 marked site of 8 is 12.5 and becomes 12, while 3 of 8
            ' is 37.5 and becomes 38.
            PJ.Pcr = CInt(CheckCount / AllCount * 100)
        Else
            ' With no counted teeth, Pcr is set to 0 instead of dividing by zero.
            PJ.Pcr = 0
        End If
        PJ.AllCount = AllCount
        PJ.CheckCount = CheckCount
        PJ.ToothCount = ToothCount
    End Sub

    ''' <summary>
    ''' Builds a blank plaque item for date D. PlaqueSave rows 1-5 are 50 zeros, and KensashiSave is
    ''' derived one character per slot from the patient's ShishikiSave. Chart digits 0 and 1 map to
    ''' 1, 2 maps to 2, and 5 and 7 map to 3. Digits 3, 4 and 6 map to 1 when BS.PlaqueCrownFlg is
    ''' True, else to 3.
    ''' </summary>
    Private Function SetPlaqueNewData(ByVal D As DateTime, KI As KanjyaItem) As PlaqueItem
        Dim pj As New PlaqueItem
        pj.PlaqueSave(0) = ""
        pj.PlaqueSave(1) = "00000000000000000000000000000000000000000000000000"
        pj.PlaqueSave(2) = "00000000000000000000000000000000000000000000000000"
        pj.PlaqueSave(3) = "00000000000000000000000000000000000000000000000000"
        pj.PlaqueSave(4) = "00000000000000000000000000000000000000000000000000"
        pj.PlaqueSave(5) = "00000000000000000000000000000000000000000000000000"
        pj.Kensabi = D

        ' CmdOK_Click replaces this with OLeary after the data is loaded.
        pj.PMode = BS.PlaqueMode

        ' A missing chart string is replaced by a fixed default, assigned to KI.ShishikiSave.
        If KI.ShishikiSave = "" Or KI.ShishikiSave = Nothing Then
            KI.ShishikiSave = "00000000001111111700111111170011111117001111111700"
        End If

        For index As Integer = 1 To 50
            ' Each chart character must be 0-7. Any other character matches no Case and appends
            ' nothing, leaving KensashiSave shorter than 50, and a chart shorter than 50 makes
            ' Substring throw here.
            Select Case KI.ShishikiSave.Substring(index - 1, 1)
                Case 0
                    pj.KensashiSave &= "1"
                Case 1
                    pj.KensashiSave &= "1"
                Case 2
                    pj.KensashiSave &= "2"
                Case 3
                    If BS.PlaqueCrownFlg = True Then
                        pj.KensashiSave &= "1"
                    Else
                        pj.KensashiSave &= "3"
                    End If
                Case 4
                    If BS.PlaqueCrownFlg = True Then
                        pj.KensashiSave &= "1"
                    Else
                        pj.KensashiSave &= "3"
                    End If
                Case 5
                    pj.KensashiSave &= "3"
                Case 6
                    If BS.PlaqueCrownFlg = True Then
                        pj.KensashiSave &= "1"
                    Else
                        pj.KensashiSave &= "3"
                    End If
                Case 7
                    pj.KensashiSave &= "3"
            End Select
        Next
        Return pj
    End Function

    ''' <summary>
    ''' Builds a blank pocket item for date D whose Save strings hold one field per slot 1-50. Mode
    ''' 0 uses BS.PocketMode, 1, 4 and 6 pick the matching PocketModeEnum, and any other value
    ''' leaves PMode unset. Pocket rows up to the mode's site count get BS.PocketDefaultDepth and
    ''' the rest 00, and every other measure starts as zeros.
    ''' </summary>
    Private Function SetPocketNewData(ByVal D As DateTime, KI As KanjyaItem, Optional Mode As Integer = 0) As PocketItem
        Dim pj As New PocketItem
        pj.Kensabi = D
        pj.BMode = PocketBloodModeEnum.PocketBloodBui
        Select Case Mode
            Case 0
                pj.PMode = BS.PocketMode
            Case 1
                pj.PMode = PocketModeEnum.Mode1
            Case 4
                pj.PMode = PocketModeEnum.Mode4
            Case 6
                pj.PMode = PocketModeEnum.Mode6
        End Select
        pj.PocketSave(0) = ""

        ' With PocketDefaultDepth 3 in Mode4, rows 1-4 become fifty "03" pairs (100 characters)
        ' and rows 5-6 become fifty "00" pairs.
        For i2 As Integer = 1 To 50
            '\r\n状態にならないよう注意

            pj.PocketSave(1) &= String.Format("{0:D2}", BS.PocketDefaultDepth)
            If pj.PMode = PocketModeEnum.Mode4 Or pj.PMode = PocketModeEnum.Mode6 Then
                pj.PocketSave(2) &= String.Format("{0:D2}", BS.PocketDefaultDepth)
                pj.PocketSave(3) &= String.Format("{0:D2}", BS.PocketDefaultDepth)
                pj.PocketSave(4) &= String.Format("{0:D2}", BS.PocketDefaultDepth)

            Else
                pj.PocketSave(2) &= "00"
                pj.PocketSave(3) &= "00"
                pj.PocketSave(4) &= "00"
            End If
            If pj.PMode = PocketModeEnum.Mode6 Then
                pj.PocketSave(5) &= String.Format("{0:D2}", BS.PocketDefaultDepth)
                pj.PocketSave(6) &= String.Format("{0:D2}", BS.PocketDefaultDepth)
            Else
                pj.PocketSave(5) &= "00"
                pj.PocketSave(6) &= "00"
            End If

            ' Taisyuku uses BS.PocketDefaultTaisyuku for every slot, at two digits each.
            pj.TaisyukuSave &= String.Format("{0:D2}", BS.PocketDefaultTaisyuku)
        Next i2

        pj.HainoSave(0) = ""
        pj.HainoSave(1) = "00000000000000000000000000000000000000000000000000"
        pj.HainoSave(2) = "00000000000000000000000000000000000000000000000000"
        pj.HainoSave(3) = "00000000000000000000000000000000000000000000000000"
        pj.HainoSave(4) = "00000000000000000000000000000000000000000000000000"
        pj.HainoSave(5) = "00000000000000000000000000000000000000000000000000"
        pj.HainoSave(6) = "00000000000000000000000000000000000000000000000000"


        pj.SyuketsuSave(0) = ""
        pj.SyuketsuSave(1) = "00000000000000000000000000000000000000000000000000"
        pj.SyuketsuSave(2) = "00000000000000000000000000000000000000000000000000"
        pj.SyuketsuSave(3) = "00000000000000000000000000000000000000000000000000"
        pj.SyuketsuSave(4) = "00000000000000000000000000000000000000000000000000"
        pj.SyuketsuSave(5) = "00000000000000000000000000000000000000000000000000"
        pj.SyuketsuSave(6) = "00000000000000000000000000000000000000000000000000"

        pj.FurcationSave(0) = ""
        pj.FurcationSave(1) = "00000000000000000000000000000000000000000000000000"
        pj.FurcationSave(2) = "00000000000000000000000000000000000000000000000000"
        pj.FurcationSave(3) = "00000000000000000000000000000000000000000000000000"
        pj.FurcationSave(4) = "00000000000000000000000000000000000000000000000000"
        pj.FurcationSave(5) = "00000000000000000000000000000000000000000000000000"
        pj.FurcationSave(6) = "00000000000000000000000000000000000000000000000000"

        pj.GBISave(0) = ""
        pj.GBISave(1) = "00000000000000000000000000000000000000000000000000"
        pj.GBISave(2) = "00000000000000000000000000000000000000000000000000"
        pj.GBISave(3) = "00000000000000000000000000000000000000000000000000"
        pj.GBISave(4) = "00000000000000000000000000000000000000000000000000"
        pj.GBISave(5) = "00000000000000000000000000000000000000000000000000"
        pj.GBISave(6) = "00000000000000000000000000000000000000000000000000"


        ' Doyo takes one digit per slot (50 characters), while Fuchaku and AL take two digits per
        ' slot (100 characters).
        pj.DoyoSave = "00000000000000000000000000000000000000000000000000"


        pj.FuchakuSave = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"

        pj.AlSave(0) = ""
        pj.AlSave(1) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
        pj.AlSave(2) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
        pj.AlSave(3) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
        pj.AlSave(4) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
        pj.AlSave(5) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
        pj.AlSave(6) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"


        If KI.ShishikiSave = "" Or KI.ShishikiSave = Nothing Then
            KI.ShishikiSave = "00000000001111111700111111170011111117001111111700"
        End If
        For index As Integer = 1 To 50

            ' The mapping differs from the plaque one. Chart digits 0, 1 and 3 give 1, 2 gives 2,
            ' and 4, 5 and 7 give 3. Digit 6 gives 1 only when BS.PocketImplantFlg is True, else
            ' 3.
            Select Case KI.ShishikiSave.Substring(index - 1, 1)
                Case 0
                    pj.KensashiSave &= "1"
                Case 1
                    pj.KensashiSave &= "1"
                Case 2
                    pj.KensashiSave &= "2"
                Case 3
                    pj.KensashiSave &= "1"
                Case 4
                    pj.KensashiSave &= "3"
                Case 5
                    pj.KensashiSave &= "3"
                Case 6
                    If BS.PocketImplantFlg = True Then
                        pj.KensashiSave &= "1"
                    Else
                        pj.KensashiSave &= "3"
                    End If
                Case 7
                    pj.KensashiSave &= "3"
            End Select

            ' ImplantSave marks chart digit 6 as 2 and every other digit as 1, the same rule
            ' OpenPocketData applies when ImplantSave is missing.
            If KI.ShishikiSave.Substring(index - 1, 1) = "6" Then
                pj.ImplantSave &= "2"
            Else
                pj.ImplantSave &= "1"
            End If

        Next

        pj.NewFlg = True        '新規構造体フラグ（警告なしで0埋めする）

        Return pj
    End Function

    ''' <summary>
    ''' ポケットデータを古い形式から置き換える：PocketBase用。Trueなら保存OK
    ''' 50-43以降のデータ読み込み対応
    ''' データの歯ごとに、検査指の状態に基づき削除する
    ''' ’Mobilityはこの時点ですべて-1（未計測）の形になっている
    ''' </summary>
    Private Function OpenPocketData(ByVal PJ As PocketItem, KI As KanjyaItem) As PocketItem
        'PJをPlatformPocketItemに変換するbaseRoutine（50-43以降データロード対応）()
        '\r\n状態にならないよう注意（クイックデータでOpen後、パレットで再オープンすれば終了）
        If PJ.AlSave Is Nothing OrElse PJ.AlSave.Length = 0 Then
            '0にAL歯ごとに初期化
            ReDim PJ.AlSave(6)
            ' Fallbacks for items lacking AL or implant strings. When called from CmdOK_Click the
            ' item comes from SetPocketNewData, which fills both, so these branches leave it
            ' unchanged.
            PJ.AlSave(0) = ""
            PJ.AlSave(1) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
            PJ.AlSave(2) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
            PJ.AlSave(3) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
            PJ.AlSave(4) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
            PJ.AlSave(5) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
            PJ.AlSave(6) = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"
        End If

        If PJ.ImplantSave Is Nothing OrElse PJ.ImplantSave.Length = 0 Then
            Try
                ' A Nothing ShishikiSave compares equal to an empty string in VB, so it takes the
                ' Else branch and every slot becomes 1. A chart shorter than 50 throws inside the
                ' loop, and the Catch replaces the partly built string with 50 zeros.
                If KI.ShishikiSave <> "" Then
                    For i1 As Integer = 1 To 50

                        If KI.ShishikiSave.Substring(i1 - 1, 1) = "6" Then
                            PJ.ImplantSave += "2"
                        Else
                            PJ.ImplantSave += "1"
                        End If
                    Next
                Else
                    PJ.ImplantSave = "11111111111111111111111111111111111111111111111111"
                End If
            Catch ex As Exception
                PJ.ImplantSave = "00000000000000000000000000000000000000000000000000"
            End Try

        End If
        ' Slices every Save string by slot. Slot 11 reads its one-digit field at index 10 and its
        ' two-digit field at index 20. Each string must hold at least 50 or 100 digit characters,
        ' or Substring or CInt throws.
        For i1 As Integer = 1 To 50
            '検査元号ごとに検査指を一旦呼び出し
            '\r\n状態にならないよう注意
            PJ.Kensashi(i1) = CInt(PJ.KensashiSave.Substring(i1 - 1, 1))
            PJ.Implant(i1) = CInt(PJ.ImplantSave.Substring(i1 - 1, 1))
            PJ.Doyo(i1) = CInt(PJ.DoyoSave.Substring(i1 - 1, 1))    'Save時にMobが計測記録の度数があればそちらから改めてセットする
            '３アイテム用(遠近中） 
            PJ.Taisyuku(i1) = CInt(PJ.TaisyukuSave.Substring(i1 * 2 - 2, 2))
            PJ.Fuchaku(i1) = CInt(PJ.FuchakuSave.Substring(i1 * 2 - 2, 2))

            '歯ごとにポケットを記述。
            For j = 1 To 6
                ' All six pocket rows are read whatever the mode, so rows unused by the mode must
                ' still be present as 00 pairs.
                PJ.Pocket(j, i1) = CInt(PJ.PocketSave(j).Substring(i1 * 2 - 2, 2))
                '１．１．２AL節
                '\r\n状態にならないよう注意
                PJ.AL(j, i1) = CInt(PJ.AlSave(j).Substring(i1 * 2 - 2, 2))
                PJ.Syuketsu(j, i1) = CInt(PJ.SyuketsuSave(j).Substring(i1 - 1, 1))
                PJ.GBI(j, i1) = CInt(PJ.GBISave(j).Substring(i1 - 1, 1))
                PJ.Haino(j, i1) = CInt(PJ.HainoSave(j).Substring(i1 - 1, 1))
                PJ.Furcation(j, i1) = CInt(PJ.FurcationSave(j).Substring(i1 - 1, 1))
            Next j
            '①は検査指３、検査指が3なら以下は0にする
            '3=除去=歯になし（０）
            '2=奥歯位置付け=見えてる失活=No表示とする

        Next i1
        ' Clears every measure on slots 11-48 whose Kensashi is above 2, whatever the Save strings
        ' held. Slots outside that pattern are not cleared here.
        For i = 1 To 4
            For j = 1 To 8
                Dim TEETH As Integer = i * 10 + j
                If PJ.Kensashi(TEETH) > 2 Then
                    PJ.Doyo(TEETH) = 0
                    PJ.Taisyuku(TEETH) = 0
                    PJ.Fuchaku(TEETH) = 0
                    For j1 As Integer = 1 To 6
                        PJ.AL(j1, TEETH) = 0
                        PJ.Pocket(j1, TEETH) = 0
                        PJ.Syuketsu(j1, TEETH) = 0
                        PJ.GBI(j1, TEETH) = 0
                        PJ.Haino(j1, TEETH) = 0
                        PJ.Furcation(j1, TEETH) = 0

                    Next

                End If
            Next
        Next

        Return PJ
    End Function

End Class
