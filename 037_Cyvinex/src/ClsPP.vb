''' <summary>
''' Writes one day's plaque and pocket results for a patient into an INI file through the NIni
''' instance given to the constructor, and uses the GlobalRegistry only to find the patient's
''' folder. ExportPP is the single entry point. It records KaruteNo and the date in a GLOBAL
''' section, then loads that day's PLAQUE and POCKET XML files from the folder's Clinical subfolder
''' and copies their fields into the PLAQUE, POCKET and RETURN sections. Pocket rows are rewritten
''' into 1-point, 4-point and 6-point key sets whatever form was recorded, and the private GetMax
''' and GetDual helpers merge rows position by position. ExportPP catches every error itself and
''' reports it only through its numeric return code.
''' </summary>
Public Class ClsPP
    ''' <summary>
    ''' Used only to look up the patient folder that holds the two XML files.
    ''' </summary>
    Private gr As GlobalRegistry
    ''' <summary>
    ''' Receives every value ExportPP writes. This class never reads from it.
    ''' </summary>
    Private Ini As NIni

    Public Sub New(ByVal gr As GlobalRegistry, ByVal Ini As NIni)
        Me.Ini = Ini
        Me.gr = gr
    End Sub

    ''' <summary>
    ''' Input to ExportPP. Of its properties, ExportPP reads only KaruteNo, for the GLOBAL KNO key
    ''' and the folder lookup, and Shinryobi, for the DATE key and both XML file names.
    ''' </summary>
    Public Class DI
        Public Property KanjyaNo As Int32
        Public Property KaruteNo As String
        Public Property Plaque As Int32
        Public Property Pocket As Int32
        Public Property Shinryobi As Date
    End Class

    '************************************************
    '機能：O-Communication用データ作成
    '引数: DInfo.KaruteNo:カルテ番号
    '      DInfo.Shinryobi:診療日
    '戻り値：エラーコード
    '　　　　　　　　　　0   正常終了
    '　　　　　　　　　　108  Dinfoのカルテ番号がブランク
    '　　　　　　　　　　110  グローバルエリアのKaruteNo書込みエラー
    '　　　　　　　　　　111  グローバルエリアのDate書込みエラー
    '************************************************
    Public Function ExportPP(ByVal DInfo As DI) As Int32
        ' The return code also marks progress. It is set before each stage, and the Catch swallows
        ' every exception, so the caller gets the code of the stage that failed. It stays 108
        ' through the whole plaque section, is 114 during the pocket header and SHISHIKI writes,
        ' and is 115 during the mode-specific keys.
        ExportPP = 108

        Dim PatientPath As String
        Dim PlqFilename As String

        Try
            ' A VB string compared with "" is also equal when it is Nothing. So a missing or blank
            ' KaruteNo stops the export before anything is written to the INI file.
            If DInfo.KaruteNo = "" Then
                ExportPP = 108
                Throw New Exception
            End If


            If DInfo.KaruteNo = "" Then
                ExportPP = 109
                Throw New Exception
            End If

            ' SetIniString signals failure by returning False. That result is turned into an
            ' exception so the Catch ends the export with code 110. The plaque writes further down
            ' do not check this return value.
            If Not Ini.SetIniString("GLOBAL", "KNO", DInfo.KaruteNo) Then
                ExportPP = 110
                Throw New Exception
            End If

            ' The date goes into GLOBAL DATE with a year/month/day pattern. The XML file names
            ' below use the eight-digit yyyyMMdd form of the same Shinryobi value.
            If Not Ini.SetIniString("GLOBAL", "DATE", Format(DInfo.Shinryobi, "yyyy/MM/dd")) Then
                ExportPP = 111
                Throw New Exception
            End If

            ' Both XML files are looked up under this folder's Clinical subfolder. Each name is a
            ' fixed prefix, the yyyyMMdd digits of Shinryobi and .xml, so each date has its own
            ' PLAQUE and POCKET file.
            PatientPath = gr.GetPatientFolder(DInfo.KaruteNo)

            'プラークデータ出力
            PlqFilename = System.IO.Path.Combine(PatientPath, "Clinical\PLAQUE" & DInfo.Shinryobi.ToString("yyyyMMdd") & ".xml")

            If System.IO.File.Exists(PlqFilename) Then
                Dim PlqXml As PlaqueItem = GlobalRegistry.NXmlClass.LoadXmlClass(PlqFilename, GetType(PlaqueItem))

                ' A Nothing result from the loader takes the same blank-value path as a missing
                ' file.
                If PlqXml IsNot Nothing Then
                    Ini.SetIniString("RETURN", "PLAQUE", "1")
                    Ini.SetIniString("PLAQUE", "SUCCESS", "1")
                    Dim StrBuf As String = ""
                    Dim i As Int32

                    ' SHISHIKI is built from the first 50 characters of KensashiSave. If the
                    ' string is shorter, Substring throws and the export ends with code 108. Codes
                    ' 0 and 1 both become 0, 2 becomes 1 and 3 becomes 2, so a source beginning
                    ' 0123 gives output beginning 0012. Any other character appends nothing and
                    ' makes the result shorter than 50.
                    For i = 1 To 50
                        Select Case PlqXml.KensashiSave.Substring(i - 1, 1)
                            Case "0", "1"
                                StrBuf &= "0"
                            Case "2"
                                StrBuf &= "1"
                            Case "3"
                                StrBuf &= "2"
                        End Select
                    Next
                    Ini.SetIniString("PLAQUE", "SHISHIKI", StrBuf)
                    ' P1 to P5 copy PlaqueSave items 1 to 5 unchanged. None of the plaque writes
                    ' affects the return code, even when SetIniString returns False.
                    Ini.SetIniString("PLAQUE", "P1", PlqXml.PlaqueSave.Item(1))
                    Ini.SetIniString("PLAQUE", "P2", PlqXml.PlaqueSave.Item(2))
                    Ini.SetIniString("PLAQUE", "P3", PlqXml.PlaqueSave.Item(3))
                    Ini.SetIniString("PLAQUE", "P4", PlqXml.PlaqueSave.Item(4))
                    Ini.SetIniString("PLAQUE", "P5", PlqXml.PlaqueSave.Item(5))
                    ' SOKUTEIHO is 0 for the OLeary mode and 1 for every other plaque mode.
                    If PlqXml.PMode = PlaqueModeEnum.OLeary Then
                        Ini.SetIniString("PLAQUE", "SOKUTEIHO", "0")
                    Else
                        Ini.SetIniString("PLAQUE", "SOKUTEIHO", "1")
                    End If
                    ' Comparing a Date with Nothing tests for the default DateTime value. An unset
                    ' time is therefore written directly as 00:00 instead of being formatted.
                    If PlqXml.StartTime = Nothing Then
                        Ini.SetIniString("PLAQUE", "S_TIME", "00:00")
                    Else
                        Ini.SetIniString("PLAQUE", "S_TIME", PlqXml.StartTime.ToString("HH:mm"))
                    End If
                    If PlqXml.EndTime = Nothing Then
                        Ini.SetIniString("PLAQUE", "E_TIME", "00:00")

                    Else
                        Ini.SetIniString("PLAQUE", "E_TIME", PlqXml.EndTime.ToString("HH:mm"))
                    End If
                    Ini.SetIniString("PLAQUE", "DH_NAME", PlqXml.TantoEiseishi)
                    Ini.SetIniString("PLAQUE", "DR_NAME", PlqXml.TantoIshi)

                Else
                    ' Even when the XML could not be loaded, every PLAQUE key is still written, as
                    ' an empty string. Both success flags are written as 0, so the section has the
                    ' same set of keys as in the loaded case.
                    Ini.SetIniString("RETURN", "PLAQUE", "0")
                    Ini.SetIniString("PLAQUE", "SUCCESS", "0")
                    Ini.SetIniString("PLAQUE", "SHISHIKI", "")
                    Ini.SetIniString("PLAQUE", "P1", "")
                    Ini.SetIniString("PLAQUE", "P2", "")
                    Ini.SetIniString("PLAQUE", "P3", "")
                    Ini.SetIniString("PLAQUE", "P4", "")
                    Ini.SetIniString("PLAQUE", "P5", "")
                    Ini.SetIniString("PLAQUE", "SOKUTEIHO", "")
                    Ini.SetIniString("PLAQUE", "E_TIME", "")
                    Ini.SetIniString("PLAQUE", "S_TIME", "")
                    Ini.SetIniString("PLAQUE", "DH_NAME", "")
                    Ini.SetIniString("PLAQUE", "DR_NAME", "")

                End If
            Else
                ' A missing plaque file produces the same blank PLAQUE section as a failed load,
                ' and processing continues to the pocket file.
                Ini.SetIniString("RETURN", "PLAQUE", "0")
                Ini.SetIniString("PLAQUE", "SUCCESS", "0")
                Ini.SetIniString("PLAQUE", "SHISHIKI", "")
                Ini.SetIniString("PLAQUE", "P1", "")
                Ini.SetIniString("PLAQUE", "P2", "")
                Ini.SetIniString("PLAQUE", "P3", "")
                Ini.SetIniString("PLAQUE", "P4", "")
                Ini.SetIniString("PLAQUE", "P5", "")
                Ini.SetIniString("PLAQUE", "SOKUTEIHO", "")
                Ini.SetIniString("PLAQUE", "E_TIME", "")
                Ini.SetIniString("PLAQUE", "S_TIME", "")
                Ini.SetIniString("PLAQUE", "DH_NAME", "")
                Ini.SetIniString("PLAQUE", "DR_NAME", "")
            End If

            ' From here on, a failure reports 114 until the mode-specific keys begin. A missing or
            ' unreadable plaque file does not stop the pocket export.
            ExportPP = 114
            'ポケットデータ処理
            Dim Filename As String = System.IO.Path.Combine(PatientPath, "Clinical\POCKET" & DInfo.Shinryobi.ToString("yyyyMMdd") & ".xml")

            'ポケットデータ出力
            If System.IO.File.Exists(Filename) Then
                Dim PocketXml As PocketItem = GlobalRegistry.NXmlClass.LoadXmlClass(Filename, GetType(PocketItem))
                ' As with the plaque file, a Nothing load result falls to the 117 branch together
                ' with a missing file.
                If PocketXml IsNot Nothing Then
                    Ini.SetIniString("RETURN", "POCKET", "1")
                    Ini.SetIniString("POCKET", "SUCCESS", "1")
                    Dim StrBuf As String = ""
                    Dim j As Int32

                    ' This uses the same 50-character SHISHIKI mapping as the plaque section, read
                    ' from the pocket file's own KensashiSave.
                    For j = 1 To 50
                        Select Case PocketXml.KensashiSave.Substring(j - 1, 1)
                            Case "0", "1"
                                StrBuf &= "0"
                            Case "2"
                                StrBuf &= "1"
                            Case "3"
                                StrBuf &= "2"
                        End Select
                    Next
                    Ini.SetIniString("POCKET", "SHISHIKI", StrBuf)
                    ' SOKUTEIHO gives the point count of the recorded form. Mode1 writes 1, Mode4
                    ' writes 4, and every other mode, Mode6 included, writes 6.
                    If PocketXml.PMode = PocketModeEnum.Mode1 Then
                        Ini.SetIniString("POCKET", "SOKUTEIHO", "1")
                    ElseIf PocketXml.PMode = PocketModeEnum.Mode4 Then
                        Ini.SetIniString("POCKET", "SOKUTEIHO", "4")
                    Else
                        Ini.SetIniString("POCKET", "SOKUTEIHO", "6")
                    End If
                    ' This comparison is also true for an empty string. A Nothing name is
                    ' therefore replaced by an empty one on the loaded object itself before the
                    ' value is written.
                    If PocketXml.TantoIshi = Nothing Then
                        PocketXml.TantoIshi = ""
                    End If
                    Ini.SetIniString("POCKET", "DR_NAME", PocketXml.TantoIshi)

                    If PocketXml.TantoEiseishi = Nothing Then
                        PocketXml.TantoEiseishi = ""
                    End If
                    Ini.SetIniString("POCKET", "DH_NAME", PocketXml.TantoEiseishi)
                    ' Every mode-specific write below is checked. A failed write, or a malformed
                    ' row string inside the GetMax and GetDual helpers, ends the export with 115.
                    ExportPP = 115
                    ' The 1-point, 4-point and 6-point key sets are all written whatever form was
                    ' recorded, so a reader can use any of them. A PMode other than Mode1, Mode4
                    ' or Mode6 matches no Case. It leaves only the header keys and SOKUTEIHO 6,
                    ' and the export still returns 0.
                    Select Case PocketXml.PMode
                        Case PocketModeEnum.Mode1

                            ' For the 1-point form only item 1 of each save list is read. It fills
                            ' the 1-point keys and is copied unchanged to every 4-point and
                            ' 6-point position, so all three key sets carry the same values.
                            If Not Ini.SetIniString("POCKET", "1P", PocketXml.PocketSave.Item(1)) Then Throw New Exception
                            If Not Ini.SetIniString("POCKET", "1S", PocketXml.SyuketsuSave.Item(1)) Then Throw New Exception
                            If Not Ini.SetIniString("POCKET", "1H", PocketXml.HainoSave.Item(1)) Then Throw New Exception
                            If Not Ini.SetIniString("POCKET", "1D", PocketXml.DoyoSave) Then Throw New Exception

                            Dim i As Int32
                            For i = 1 To 4
                                If Not Ini.SetIniString("POCKET", "4P" & i, PocketXml.PocketSave.Item(1)) Then Throw New Exception
                                If Not Ini.SetIniString("POCKET", "4S" & i, PocketXml.SyuketsuSave.Item(1)) Then Throw New Exception
                                If Not Ini.SetIniString("POCKET", "4H" & i, PocketXml.HainoSave.Item(1)) Then Throw New Exception
                            Next
                            If Not Ini.SetIniString("POCKET", "4D", PocketXml.DoyoSave) Then Throw New Exception
                            For i = 1 To 6
                                If Not Ini.SetIniString("POCKET", "6P" & i, PocketXml.PocketSave.Item(1)) Then Throw New Exception
                                If Not Ini.SetIniString("POCKET", "6S" & i, PocketXml.SyuketsuSave.Item(1)) Then Throw New Exception
                                If Not Ini.SetIniString("POCKET", "6H" & i, PocketXml.HainoSave.Item(1)) Then Throw New Exception
                            Next
                            If Not Ini.SetIniString("POCKET", "6D", PocketXml.DoyoSave) Then Throw New Exception

                        ' The 1-point keys merge six rows. 1P keeps the larger two-digit value at
                        ' each position, and 1S and 1H set a position to 1 when any row holds 1
                        ' there. Items 5 and 6 of each list are read here even in the 4-point
                        ' form.
                        Case PocketModeEnum.Mode4
                            'Mode2は単にデータをMAXするだけで、初期値のモードと同じ処理でいけそう

                            If Not Ini.SetIniString("POCKET", "1P", GetMaxP(PocketXml.PocketSave.Item(1), PocketXml.PocketSave.Item(2), PocketXml.PocketSave.Item(3), PocketXml.PocketSave.Item(4), PocketXml.PocketSave.Item(5), PocketXml.PocketSave.Item(6))) Then Throw New Exception
                            If Not Ini.SetIniString("POCKET", "1S", GetMaxS(PocketXml.SyuketsuSave.Item(1), PocketXml.SyuketsuSave.Item(2), PocketXml.SyuketsuSave.Item(3), PocketXml.SyuketsuSave.Item(4), PocketXml.SyuketsuSave.Item(5), PocketXml.SyuketsuSave.Item(6))) Then Throw New Exception
                            If Not Ini.SetIniString("POCKET", "1H", GetMaxH(PocketXml.HainoSave.Item(1), PocketXml.HainoSave.Item(2), PocketXml.HainoSave.Item(3), PocketXml.HainoSave.Item(4), PocketXml.HainoSave.Item(5), PocketXml.HainoSave.Item(6))) Then Throw New Exception
                            If Not Ini.SetIniString("POCKET", "1D", PocketXml.DoyoSave) Then Throw New Exception
                            Dim i As Int32
                            ' The four recorded rows go straight to 4P1 to 4P4. With
                            ' PocketBloodHa, SyuketsuSave and HainoSave row 1 is used for every
                            ' position. Otherwise each position uses its own row.
                            For i = 1 To 4
                                If Not Ini.SetIniString("POCKET", "4P" & i, PocketXml.PocketSave.Item(i)) Then Throw New Exception
                                If PocketXml.BMode = PocketBloodModeEnum.PocketBloodHa Then     '診療録出血Mode=1(BMode=列全体で１日(0))ならSaveは１列目共通
                                    If Not Ini.SetIniString("POCKET", "4S" & i, PocketXml.SyuketsuSave.Item(1)) Then Throw New Exception
                                    If Not Ini.SetIniString("POCKET", "4H" & i, PocketXml.HainoSave.Item(1)) Then Throw New Exception
                                Else                  '  Mode2の場合は、Save分けて扱う
                                    If Not Ini.SetIniString("POCKET", "4S" & i, PocketXml.SyuketsuSave.Item(i)) Then Throw New Exception
                                    If Not Ini.SetIniString("POCKET", "4H" & i, PocketXml.HainoSave.Item(i)) Then Throw New Exception
                                End If

                                '6mm出力
                                Select Case i
                                    ' Inside the same loop, each 4-point row also fills the
                                    ' 6-point keys. Row 1 goes to positions 1 and 4, row 2 to 2,
                                    ' row 3 to 3 and 6, and row 4 to 5. All six positions are
                                    ' therefore written by the end of the loop.
                                    Case 1
                                        'Pocket
                                        If Not Ini.SetIniString("POCKET", "6P1", PocketXml.PocketSave.Item(1)) Then Throw New Exception
                                        ' Both branches of the If below write identical values
                                        ' here, because row 1 is also the shared row under
                                        ' PocketBloodHa.
                                        If Not Ini.SetIniString("POCKET", "6P4", PocketXml.PocketSave.Item(1)) Then Throw New Exception

                                        If PocketXml.BMode = PocketBloodModeEnum.PocketBloodHa Then     '診療録出血Mode=1(BMode=列全体で１日(0))ならSaveは１列目共通
                                            If Not Ini.SetIniString("POCKET", "6S1", PocketXml.SyuketsuSave.Item(1)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6H1", PocketXml.HainoSave.Item(1)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6S4", PocketXml.SyuketsuSave.Item(1)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6H4", PocketXml.HainoSave.Item(1)) Then Throw New Exception
                                        Else                  '  Mode2の場合は、Save分けて扱う
                                            If Not Ini.SetIniString("POCKET", "6S1", PocketXml.SyuketsuSave.Item(1)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6H1", PocketXml.HainoSave.Item(1)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6S4", PocketXml.SyuketsuSave.Item(1)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6H4", PocketXml.HainoSave.Item(1)) Then Throw New Exception
                                        End If
                                    ' Row 2 fills position 2 only. Its S and H values come from
                                    ' row 1 under PocketBloodHa and from row 2 otherwise.
                                    Case 2
                                        'Pocket
                                        If Not Ini.SetIniString("POCKET", "6P2", PocketXml.PocketSave.Item(2)) Then Throw New Exception
                                        'Syuketsu
                                        If PocketXml.BMode = PocketBloodModeEnum.PocketBloodHa Then     '診療録出血Mode=1(BMode=列全体で１日(0))ならSaveは１列目共通
                                            If Not Ini.SetIniString("POCKET", "6S2", PocketXml.SyuketsuSave.Item(1)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6H2", PocketXml.HainoSave.Item(1)) Then Throw New Exception
                                        Else                  '  Mode2の場合は、Save分けて扱う
                                            If Not Ini.SetIniString("POCKET", "6S2", PocketXml.SyuketsuSave.Item(2)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6H2", PocketXml.HainoSave.Item(2)) Then Throw New Exception
                                        End If
                                    ' Row 3 is copied to both positions 3 and 6, mirroring how row
                                    ' 1 fills positions 1 and 4.
                                    Case 3
                                        'Pocket
                                        If Not Ini.SetIniString("POCKET", "6P3", PocketXml.PocketSave.Item(3)) Then Throw New Exception
                                        If Not Ini.SetIniString("POCKET", "6P6", PocketXml.PocketSave.Item(3)) Then Throw New Exception

                                        If PocketXml.BMode = PocketBloodModeEnum.PocketBloodHa Then     '診療録出血Mode=1(BMode=列全体で１日(0))ならSaveは１列目共通
                                            If Not Ini.SetIniString("POCKET", "6S3", PocketXml.SyuketsuSave.Item(1)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6H3", PocketXml.HainoSave.Item(1)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6S6", PocketXml.SyuketsuSave.Item(1)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6H6", PocketXml.HainoSave.Item(1)) Then Throw New Exception
                                        Else                  '  Mode2の場合は、Save分けて扱う
                                            If Not Ini.SetIniString("POCKET", "6S3", PocketXml.SyuketsuSave.Item(3)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6H3", PocketXml.HainoSave.Item(3)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6S6", PocketXml.SyuketsuSave.Item(3)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6H6", PocketXml.HainoSave.Item(3)) Then Throw New Exception
                                        End If
                                    ' Row 4 fills position 5, which completes the six positions.
                                    Case 4
                                        'Pocket
                                        If Not Ini.SetIniString("POCKET", "6P5", PocketXml.PocketSave.Item(4)) Then Throw New Exception

                                        If PocketXml.BMode = PocketBloodModeEnum.PocketBloodHa Then     '診療録出血Mode=1(BMode=列全体で１日(0))ならSaveは１列目共通
                                            If Not Ini.SetIniString("POCKET", "6S5", PocketXml.SyuketsuSave.Item(1)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6H5", PocketXml.HainoSave.Item(1)) Then Throw New Exception
                                        Else                  '  Mode2の場合は、Save分けて扱う
                                            If Not Ini.SetIniString("POCKET", "6S5", PocketXml.SyuketsuSave.Item(4)) Then Throw New Exception
                                            If Not Ini.SetIniString("POCKET", "6H5", PocketXml.HainoSave.Item(4)) Then Throw New Exception
                                        End If
                                End Select
                            Next
                            ' The same DoyoSave string is written to 1D, 4D and 6D in every mode,
                            ' with no merging.
                            If Not Ini.SetIniString("POCKET", "4D", PocketXml.DoyoSave) Then Throw New Exception

                            If Not Ini.SetIniString("POCKET", "6D", PocketXml.DoyoSave) Then Throw New Exception


                        ' The 4-point form merges pairs of the six rows. 4P1 is the per-tooth
                        ' maximum of rows 1 and 4, and 4P3 of rows 3 and 6, while 4P2 and 4P4 copy
                        ' rows 2 and 5, as 4S4 and 4H4 do. The 6-point keys take rows 1 to 6 unchanged.
                        Case PocketModeEnum.Mode6

                            'Mode3Dual処理 1-4が上顎 4-6が下顎を表している

                            If Not Ini.SetIniString("POCKET", "1P", GetMaxP(PocketXml.PocketSave.Item(1), PocketXml.PocketSave.Item(2), PocketXml.PocketSave.Item(3), PocketXml.PocketSave.Item(4), PocketXml.PocketSave.Item(5), PocketXml.PocketSave.Item(6))) Then Throw New Exception
                            ' As in Mode4, the 1-point keys take the largest value and the OR of
                            ' the S and H flags across all six rows.
                            If Not Ini.SetIniString("POCKET", "1S", GetMaxS(PocketXml.SyuketsuSave.Item(1), PocketXml.SyuketsuSave.Item(2), PocketXml.SyuketsuSave.Item(3), PocketXml.SyuketsuSave.Item(4), PocketXml.SyuketsuSave.Item(5), PocketXml.SyuketsuSave.Item(6))) Then Throw New Exception
                            If Not Ini.SetIniString("POCKET", "1H", GetMaxH(PocketXml.HainoSave.Item(1), PocketXml.HainoSave.Item(2), PocketXml.HainoSave.Item(3), PocketXml.HainoSave.Item(4), PocketXml.HainoSave.Item(5), PocketXml.HainoSave.Item(6))) Then Throw New Exception
                            ' 1D receives DoyoSave unchanged, with no merging across rows.
                            If Not Ini.SetIniString("POCKET", "1D", PocketXml.DoyoSave) Then Throw New Exception

                            '4mm
                            If Not Ini.SetIniString("POCKET", "4P1", GetDualP(PocketXml.PocketSave.Item(1), PocketXml.PocketSave.Item(4))) Then Throw New Exception
                            If Not Ini.SetIniString("POCKET", "4P2", PocketXml.PocketSave.Item(2)) Then Throw New Exception
                            If Not Ini.SetIniString("POCKET", "4P3", GetDualP(PocketXml.PocketSave.Item(3), PocketXml.PocketSave.Item(6))) Then Throw New Exception
                            If Not Ini.SetIniString("POCKET", "4P4", PocketXml.PocketSave.Item(5)) Then Throw New Exception

                            Dim i As Int32
                            ' Under PocketBloodHa all four 4S and 4H keys come from row 1.
                            ' Otherwise they follow the same pairing as the P rows, using GetDualS
                            ' and GetDualH on rows 1 and 4 and on rows 3 and 6.
                            If PocketXml.BMode = PocketBloodModeEnum.PocketBloodHa Then     '診療録出血Mode=1(BMode=列全体で１日(0))ならSaveは１列目共通
                                For i = 1 To 4
                                    If Not Ini.SetIniString("POCKET", "4S" & i, PocketXml.SyuketsuSave.Item(1)) Then Throw New Exception
                                    If Not Ini.SetIniString("POCKET", "4H" & i, PocketXml.HainoSave.Item(1)) Then Throw New Exception
                                Next
                            Else                  '  Mode2の場合は、Save分けて扱う
                                '4S/4H
                                If Not Ini.SetIniString("POCKET", "4S2", PocketXml.SyuketsuSave.Item(2)) Then Throw New Exception
                                If Not Ini.SetIniString("POCKET", "4H2", PocketXml.HainoSave.Item(2)) Then Throw New Exception
                                If Not Ini.SetIniString("POCKET", "4S4", PocketXml.SyuketsuSave.Item(5)) Then Throw New Exception
                                If Not Ini.SetIniString("POCKET", "4H4", PocketXml.HainoSave.Item(5)) Then Throw New Exception

                                ' Example: if SyuketsuSave row 1 begins 0100 and row 4 begins
                                ' 0010, 4S1 begins 0110.
                                If Not Ini.SetIniString("POCKET", "4S1", GetDualS(PocketXml.SyuketsuSave.Item(1), PocketXml.SyuketsuSave.Item(4))) Then Throw New Exception
                                If Not Ini.SetIniString("POCKET", "4H1", GetDualH(PocketXml.HainoSave.Item(1), PocketXml.HainoSave.Item(4))) Then Throw New Exception
                                If Not Ini.SetIniString("POCKET", "4S3", GetDualS(PocketXml.SyuketsuSave.Item(3), PocketXml.SyuketsuSave.Item(6))) Then Throw New Exception
                                If Not Ini.SetIniString("POCKET", "4H3", GetDualH(PocketXml.HainoSave.Item(3), PocketXml.HainoSave.Item(6))) Then Throw New Exception
                            End If
                            '6mm
                            For i = 1 To 6
                                ' The 6-point keys map row i to position i. Under PocketBloodHa, S
                                ' and H are taken from row 1 instead.
                                If Not Ini.SetIniString("POCKET", "6P" & i, PocketXml.PocketSave.Item(i)) Then Throw New Exception
                                If PocketXml.BMode = PocketBloodModeEnum.PocketBloodHa Then     '診療録出血Mode=1(BMode=列全体で１日(0))ならSaveは１列目共通
                                    If Not Ini.SetIniString("POCKET", "6S" & i, PocketXml.SyuketsuSave.Item(1)) Then Throw New Exception
                                    If Not Ini.SetIniString("POCKET", "6H" & i, PocketXml.HainoSave.Item(1)) Then Throw New Exception
                                Else                  '  Mode2の場合は、Save分けて扱う
                                    If Not Ini.SetIniString("POCKET", "6S" & i, PocketXml.SyuketsuSave.Item(i)) Then Throw New Exception
                                    If Not Ini.SetIniString("POCKET", "6H" & i, PocketXml.HainoSave.Item(i)) Then Throw New Exception
                                End If
                            Next

                            If Not Ini.SetIniString("POCKET", "6D", PocketXml.DoyoSave) Then Throw New Exception
                    End Select
                Else
                    ' A Nothing load result writes only the two zero flags, and no other POCKET
                    ' key is written in this case. Code 117 is returned only if one of these two
                    ' writes fails, because success continues to the final 0.
                    ExportPP = 117
                    If Not Ini.SetIniString("RETURN", "POCKET", "0") Then Throw New Exception
                    If Not Ini.SetIniString("POCKET", "SUCCESS", "0") Then Throw New Exception
                End If

            Else
                ' A missing pocket file is handled exactly like a failed load.
                ExportPP = 117
                If Not Ini.SetIniString("RETURN", "POCKET", "0") Then Throw New Exception
                If Not Ini.SetIniString("POCKET", "SUCCESS", "0") Then Throw New Exception
            End If

            ' This line is also reached when either XML file was missing. A 0 therefore means the
            ' INI writes completed, not that data was found; the RETURN flags record whether each
            ' file was loaded.
            ExportPP = 0
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Reads each argument as 50 two-digit values and returns a 100-character string holding the
    ''' largest value at each position. For example, fields 03, 05, 02, 04, 01 and 00 give 05. Every
    ''' field goes through CInt, so a blank or non-numeric field, or a string shorter than 100
    ''' characters, throws and ends ExportPP with 115.
    ''' </summary>
    Private Function GetMaxP(ByVal D1 As String, ByVal D2 As String,
                            ByVal D3 As String, ByVal D4 As String,
                            ByVal D5 As String, ByVal D6 As String) As String
        Dim BeforeTooth As Int32
        Dim Buffer As String = ""
        ' i steps through 1, 3, 5 up to 99, the start of each two-character field, which gives 50
        ' fields.
        For i As Int32 = 1 To 99 Step 2
            BeforeTooth = 0
            BeforeTooth = CInt(Mid(D1, i, 2))
            If BeforeTooth < CInt(Mid(D2, i, 2)) Then BeforeTooth = CInt(Mid(D2, i, 2))
            If BeforeTooth < CInt(Mid(D3, i, 2)) Then BeforeTooth = CInt(Mid(D3, i, 2))
            If BeforeTooth < CInt(Mid(D4, i, 2)) Then BeforeTooth = CInt(Mid(D4, i, 2))
            If BeforeTooth < CInt(Mid(D5, i, 2)) Then BeforeTooth = CInt(Mid(D5, i, 2))
            If BeforeTooth < CInt(Mid(D6, i, 2)) Then BeforeTooth = CInt(Mid(D6, i, 2))
            ' D2 pads single digits, so 7 is written as 07 and the output keeps the two-character
            ' field width.
            Buffer &= String.Format("{0:D2}", BeforeTooth)
        Next
        GetMaxP = Buffer
    End Function

    ''' <summary>
    ''' The same position-by-position maximum as GetMaxP, for two rows; for example, 04 and 06 give
    ''' 06. Mode6 uses it to merge rows 1 and 4 and rows 3 and 6 into one 4-point row.
    ''' </summary>
    Private Function GetDualP(ByVal D1 As String, ByVal D2 As String) As String
        Dim BeforeTooth As Int32
        Dim Buffer As String = ""
        ' The input width and the exceptions are the same as in GetMaxP.
        For i As Int32 = 1 To 99 Step 2
            BeforeTooth = 0
            BeforeTooth = CInt(Mid(D1, i, 2))
            If BeforeTooth < CInt(Mid(D2, i, 2)) Then BeforeTooth = CInt(Mid(D2, i, 2))
            Buffer &= String.Format("{0:D2}", BeforeTooth)
        Next
        GetDualP = Buffer
    End Function

    '各ビットＯＲ
    Private Function GetMaxS(ByVal D1 As String, ByVal D2 As String,
                            ByVal D3 As String, ByVal D4 As String,
                            ByVal D5 As String, ByVal D6 As String) As String
        Dim BeforeTooth As Int32
        Dim Buffer As String = ""
        ' Reads 50 one-character flags from each row. It outputs 1 where any row holds 1 and 0
        ' otherwise, so a value of 2 or more counts as 0. For example, flags 0, 1, 0, 0, 0, 0 give
        ' 1.
        For i As Int32 = 1 To 50
            BeforeTooth = 0
            ' Each character goes through CInt, and the comparison with "1" is made as numbers. Or
            ' does not short-circuit, so every row is parsed at every position, and a non-digit or
            ' missing character in any row throws.
            If CInt(Mid(D1, i, 1)) = "1" Or CInt(Mid(D2, i, 1)) = "1" Or
            CInt(Mid(D3, i, 1)) = "1" Or CInt(Mid(D4, i, 1)) = "1" Or
            CInt(Mid(D5, i, 1)) = "1" Or CInt(Mid(D6, i, 1)) = "1" Then
                Buffer &= "1"
            Else
                Buffer &= "0"
            End If
        Next
        GetMaxS = Buffer
    End Function

    '各ビットＯＲ
    Private Function GetDualS(ByVal D1 As String, ByVal D2 As String) As String
        Dim BeforeTooth As Int32
        Dim Buffer As String = ""
        ' Two-row form of GetMaxS: a position is 1 when either row holds 1 there. So 0 and 1 give
        ' 1, while 0 and 0 give 0.
        For i As Int32 = 1 To 50
            BeforeTooth = 0
            ' As in GetMaxS, both characters are parsed before the test, so either row may cause
            ' the exception.
            If CInt(Mid(D1, i, 1)) = "1" Or CInt(Mid(D2, i, 1)) = "1" Then
                Buffer &= "1"
            Else
                Buffer &= "0"
            End If
        Next
        GetDualS = Buffer
    End Function

    '各ビットＯＲ
    Private Function GetMaxH(ByVal D1 As String, ByVal D2 As String,
                            ByVal D3 As String, ByVal D4 As String,
                            ByVal D5 As String, ByVal D6 As String) As String
        Dim BeforeTooth As Int32
        Dim Buffer As String = ""
        ' The same six-row OR as GetMaxS. ExportPP applies it to the HainoSave rows to build 1H.
        For i As Int32 = 1 To 50
            BeforeTooth = 0
            ' The parsing and exceptions match GetMaxS.
            If CInt(Mid(D1, i, 1)) = "1" Or CInt(Mid(D2, i, 1)) = "1" Or
            CInt(Mid(D3, i, 1)) = "1" Or CInt(Mid(D4, i, 1)) = "1" Or
            CInt(Mid(D5, i, 1)) = "1" Or CInt(Mid(D6, i, 1)) = "1" Then
                Buffer &= "1"
            Else
                Buffer &= "0"
            End If
        Next
        GetMaxH = Buffer
    End Function

    '各ビットＯＲ
    Private Function GetDualH(ByVal D1 As String, ByVal D2 As String) As String
        Dim BeforeTooth As Int32
        Dim Buffer As String = ""
        ' The same two-row OR as GetDualS. Mode6 applies it to the HainoSave rows for 4H1 and 4H3.
        For i As Int32 = 1 To 50
            BeforeTooth = 0
            ' Both rows are parsed at each position, so a bad character in either one throws.
            If CInt(Mid(D1, i, 1)) = "1" Or CInt(Mid(D2, i, 1)) = "1" Then
                Buffer &= "1"
            Else
                Buffer &= "0"
            End If
        Next
        GetDualH = Buffer
    End Function
End Class
