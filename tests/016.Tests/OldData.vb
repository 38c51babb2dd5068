Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' An old system's data folder, made for the tests (.mdb files as JetTables makes them). Patients:
''' code 10 chart 101 (its data in every table), code 11 chart 102 (referred by 101), code 12 chart
''' "A-3" (not a number), code 1 SAMPLE. Staff: 1 doctor, 2 hygienist.
''' </summary>
Public Module OldData
    Public ReadOnly Visit As New Date(2015, 6, 1)

    Private Function Chars(c As String, n As Integer, ParamArray Sets As Integer()) As String
        Dim s As Char() = New String(c(0), n).ToCharArray
        For Each i As Integer In Sets
            s(i - 1) = "1"c
        Next
        Return New String(s)
    End Function

    Public Sub Picture(File As String, Format As ImageFormat)
        Directory.CreateDirectory(Path.GetDirectoryName(File))
        Using b As New Bitmap(64, 48)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.SteelBlue)
            End Using
            b.Save(File, Format)
        End Using
    End Sub

    Public Sub Make(Folder As String)
        Directory.CreateDirectory(Folder)
        Dim Master As String = "MEISYO:s,SORT_NO,MUKO_FLG"
        Mdb(Folder, "IIN.mdb", T("PERSON", "KANRI_ID,KUBUN,MEISYO:s,MUKO_FLG", {1, 1, "歯科 一郎", 0}, {2, 2, "衛生 花子", 0}))
        Mdb(Folder, "Kanjya.mdb",
            T("KANJYA", "KANJYA_CODE,KARUTE_NO:s,KANJYA_MEI:s,FURIGANA:s,SEIBETU,YUBIN_BANGO:s,JYUSYO1:s,JYUSYO2:s,JYUSYO3:s,TEL:s,TEL2:s,Mail:s,BIKO:s,SEINENGAPI:d,SYOKAISYA_CODE,TANTO_ISHI_CODE,TANTO_EISEISHI_CODE,MUKO_FLG",
              {1, "SAMPLE", "見本", "", 1, "", "", "", "", "", "", "", "", DBNull.Value, 0, 0, 0, 0},
              {10, "101", "山田 太郎", "やまだ たろう", 1, "100-0001", "東京都千代田区千代田1-1", "", "", "03-0000-0001", "", "", "", New Date(1980, 4, 1), 11, 1, 2, 0},
              {11, "102", "佐藤 花子", "ｻﾄｳ ﾊﾅｺ", 2, "", "", "", "", "", "", "", "", DBNull.Value, 0, 0, 0, 0},
              {12, "A-3", "鈴木 次郎", "", 1, "", "", "", "", "", "", "", "", DBNull.Value, 0, 0, 0, 0}),
            T("MONSHIN1", Master, {"和食", 1, 0}), T("MONSHIN2", Master, {"朝晩", 1, 0}), T("MONSHIN3", Master, {"矯正", 1, 0}),
            T("MONSHIN", "KANJYA_NO,HABURASHI0,HABURASHI1,HABURASHI2,HABURASHI3,HABURASHI4,HABURASHI_TIME:s,OTHER_HABURASHI0,OTHER_HABURASHI1,OTHER_HABURASHI2,CHIRYO0,CHIRYO1,CHIRYO2,CHIRYO3,CHIRYO4,CHIRYO_TEXT:s,SYUKAN0,SYUKAN1,SYUKAN2,SYUKAN1_TEXT:s,SYUKAN2_TEXT:s,SYUKAN3_TEXT:s,KIO0,KIO1,KIO2,KIO3,KIO4_TEXT:s,KUSURI_TEXT:s,MOKUHYO,MOKUHYO1_TEXT:s,MOKUHYO2_TEXT:s,MUKO_FLG",
              {10, 1, 0, 1, 0, 0, "3", 1, 0, 0, 1, 0, 0, 0, 0, "", 1, 0, 1, "", "10本", "7", 0, 0, 1, 0, "", "降圧剤", 0, "", "", 0}))
        Mdb(Folder, "KanjyaKbn.mdb", T("MASTER", "KANJYA_KBN_ID," & Master, {1, "自費", 1, 0}), T("TR", "KANJYA_NO,KANJYA_KBN_ID,MUKO_FLG", {10, 1, 0}))
        Dim Teeth As String = Chars("0", 50, 11, 12, 21)
        ' Six rows a reading, two characters a tooth for depths: tooth 11 is 4 mm deep and bleeds,
        ' tooth 12 is 7 mm deep.
        Dim Sites = Function(First As String) {First}.Concat(Enumerable.Repeat(New String("0"c, First.Length), 5))
        Dim Pocket As New List(Of Object) From {10, 1, 0, Visit, Chars("0", 50), Teeth}
        Pocket.AddRange(Sites("00000000000000000000040702".PadRight(100, "0"c)))
        Pocket.AddRange(Sites(Chars("0", 50, 11)))
        Pocket.AddRange(Sites(Chars("0", 50)))
        Pocket.AddRange(Sites(Chars("0", 50)))
        Pocket.AddRange({New String("0"c, 100), "", Chars("0", 50), "", 2, 0})
        Mdb(Folder, "PP.mdb",
            T("PLAQUE_BIKO", Master & ",BIKO:s,D_FLG", {"要注意", 1, 0, "磨き残し", 1}), T("SHIDO", Master & ",SHIDO_NAIYO:s", {"歯間", 1, 0, "フロス"}),
            T("PLAQUE_TITLE", Master, {"プラーク記録", 1, 0}),
            T("PLAQUE", "KANJYA_NO,PMODE,PLAQUE1:s,PLAQUE2:s,PLAQUE3:s,PLAQUE4:s,PLAQUE5:s,KENSASHI:s,SHISHIKI:s,TAISYO_MEN,CHECK_MEN,TAISYO_SHI,PSCORE,SHINRYOBI:d,STIME:d,ETIME:d,TANTO_ISHI,PERSON,BIKO:s,SHIDO_NAIYO:s,GRAPH_FLG,MUKO_FLG",
              {10, 0, "", "", "", "", "", Chars("0", 50), Teeth, 12, 3, 3, 25, Visit, Visit, Visit, 1, 2, "", "", 0, 0}),
            T("POCKET_BIKO", Master & ",BIKO:s,D_FLG", {"出血", 1, 0, "", 0}), T("POCKET_TITLE", Master, {"歯周検査", 1, 0}),
            T("SOKUTEIHO", "NAME:s,MODE1:s,MODE4:s,MODE6:s,SORT_NO,MUKO_FLG", {"標準", "1", "4", "6", 1, 0}),
            T("POCKET", "KANJYA_NO,PMODE,BMODE,SHINRYOBI:d,KENSASHI:s,SHISHIKI:s,POCKET1:s,POCKET2:s,POCKET3:s,POCKET4:s,POCKET5:s,POCKET6:s,SYUKETSU1:s,SYUKETSU2:s,SYUKETSU3:s,SYUKETSU4:s,SYUKETSU5:s,SYUKETSU6:s,HAINO1:s,HAINO2:s,HAINO3:s,HAINO4:s,HAINO5:s,HAINO6:s,FURCATION1:s,FURCATION2:s,FURCATION3:s,FURCATION4:s,FURCATION5:s,FURCATION6:s,SHINIKU_TAISYUKU:s,FUCHAKU_SHINIKU:s,DOYO:s,BIKO:s,PERSON,MUKO_FLG",
              Pocket))
        Mdb(Folder, "Shiga.mdb", T("TITLE", Master, {"口腔内", 1, 0}), T("BIKO", Master & ",BIKO:s", {"経過観察", 1, 0, "要観察"}),
            T("SYUSO", Master, {"冷水痛", 1, 0}), T("SYOJYO", Master, {"冷水痛", 1, 0}, {"咬合痛", 2, 0}),
            T("BYOMEI", "HOSHIKI_KBN,BYOMEI_ID,BYOMEI_NAME:s,BYOMEI_RYAKUMEI:s,SHIGA_BEFORE_TEXT:s,SHIGA_AFTER_TEXT:s,BYOMEI_KBN,COLOR,E_COLOR,EASY_FLG,SHIKAN_FLG,CIRCLE_R,RGN_WIDTH,C_FLG,S_FLG,K_FLG,SORT_NO,MUKO_FLG",
              {1, 1, "う蝕1度", "C1", "", "", 1, 255, 0, 1, 0, 8, 0, 1, 0, 0, 1, 0}),
            T("SHIGA", "KANJYA_NO,SHINRYOBI:d,BIKO:s,KIKAN:s,SYUSO:s,TANTO_ISHI_CODE,SONOTA:s,SHISHIKI_K:s,SHISHIKI_C:s,SHISHIKI_Cb:s,SHISHIKI_Cd:s,SHISHIKI_Cl:s,SHISHIKI_Cm:s,SHISHIKI_Co:s,SHISHIKI_Ib:s,SHISHIKI_Id:s,SHISHIKI_Il:s,SHISHIKI_Im:s,SHISHIKI_Io:s,SHISHIKI_T:s,SHISHIKI_S:s,SHISHIKI_M:s,SHISHIKI_N:s,SHISHIKI_PUL:s,SHISHIKI_PER:s,SHISHIKI_END:s,MUKO_FLG",
              {10, Visit, "", "", "冷水痛", 1, "3", "", Chars("0", 50, 16), "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 0}))
        Mdb(Folder, "Estimate.mdb", T("TITLE", Master, {"お見積", 1, 0}), T("MASTER", Master & ",TANKA,BIKO:s", {"セラミック", 1, 0, 80000, ""}),
            T("BIKO", Master & ",BIKO:s,D_FLG", {"有効期限", 1, 0, "1か月", 1}),
            T("HEDA", "ID,KANJYA_NO,BIKO:s,NEBIKI,SAKUSEIBI:d,MUKO_FLG", {5, 10, "", 1000, Visit, 0}),
            T("MEISAI", "ID,SUB_ID,MEISYO:s,SHISHIKI:s,BIKO:s,SURYO,TANKA", {5, 1, "セラミック", "16", "", 2, 55000}, {5, 2, "", "", "", 1, 100}))
        Dim Reading As String() = Enumerable.Repeat("0", 1350).ToArray
        ' Readings 30 at tooth position 19 and 40 at 61, which folds onto 21.
        Reading((19 - 1) * 15 + 2) = "30"
        Reading((61 - 1) * 15 + 2) = "40"
        ' Items 1 (age 35, level 1) and 2 (plaque 20, level 2) of 16.
        Dim RC As New List(Of Object) From {10, Visit, " ", "間食が多い", 1, 1, 35, 1, 2, 20, 2}
        RC.AddRange(Enumerable.Repeat(CObj(0), 43))
        Mdb(Folder, "RC.mdb",
            T("KOMOKU", "KOMOKU_ID,MODE,ICHI,HYOKA,MEISYO:s,VALUE_FLG,NENREI_FLG,DIAG_FLG,PLAQUE_FLG,POCKET_FLG,BLOOD_FLG,USE_FLG,MUKO_FLG",
              {1, 1, 1, 3, "年齢", 1, 1, 0, 0, 0, 0, 1, 0}, {2, 1, 2, 2, "プラーク", 1, 0, 0, 1, 0, 0, 1, 0}),
            T("HYOKA", "MODE,KOMOKU_ID,HYOKA_NO,HYOKA_ID,VALUE_MAX:f,VALUE_MIN:f,MEISYO:s,COMMENT:s", {1, 1, 3, 1, 29.5, 0, "若年", ""}, {1, 1, 3, 2, 99, 29.5, "成人", ""}),
            T("C_BIKO", Master & ",BIKO:s,D_FLG", {"生活", 1, 0, "間食が多い", 0}), T("P_BIKO", Master & ",BIKO:s,D_FLG", {"生活", 1, 0, "間食が多い", 0}, {"歯磨き", 2, 0, "夜だけ", 1}),
            T("DIAGNODENT", "KANJYA_NO,SHINRYOBI:d,D_VALUE:s,MUKO_FLG", {10, Visit, String.Join(",", Reading), 0}),
            T("RC", "KANJYA_NO,SHINRYOBI:d,C_BIKO:s,P_BIKO:s,PERSON,K1,V1,H1,K2,V2,H2,K3,V3,H3,K4,V4,H4,K5,V5,H5,K6,V6,H6,K7,V7,H7,K8,V8,H8,K9,V9,H9,K10,V10,H10,K11,V11,H11,K12,V12,H12,K13,V13,H13,K14,V14,H14,K15,V15,H15,K16,V16,H16,MUKO_FLG",
              RC))
        Mdb(Folder, "Sweden.mdb", T("MEISYO_MASTER", "KBN,MEISYO:s,MUKO_FLG", {1, "インプラントA", 0}, {4, "4.0mm", 0}),
            T("MEMO_MASTER", "KBN,MEMO_WORD:s,MUKO_FLG", {1, "腫れ", 0}),
            T("MEMO_DATA", "ID,KANJYA_NO,SHINRYOBI:d,MEMO_WORD:s,SHISHIKI:s,MUKO_FLG", {1, 10, Visit, "腫れ", "16", 0}, {2, 10, Visit, "二度目", "16", 0}),
            T("SHINDAN", "KANJYA_ID,SHINRYOBI:d,G:s,PL:s,PG:s,PC:s", {10, Visit, Chars("0", 50, 11), Chars("0", 50, 12), Chars("0", 50, 21), Chars("0", 50, 21)}, {99, Visit, Chars("0", 50), Chars("0", 50), Chars("0", 50), Chars("0", 50)}),
            T("KANJYA_MEMO", "KANJYA_ID,SNO,MEMO_DATA:s", {10, 11, "動揺あり"}, {10, 12, " "}),
            T("IMPLANT_DATA", "KANJYA_NO,SHINRYOBI:d,IMPLANT_MEISYO:s,HOTETSU:s,WIDTH:s,HEIGHT:s,BIKO:s,ABUTMENT:s,SERIAL_NO:s,SNO:s,JYOKYO_FLG,MUKO_FLG", {10, Visit, "インプラントA", "", "4.0mm", "10mm", "", "", "S-1", "36", 1, 0}))
        Mdb(Folder, "OptionalData.mdb", T("BUNRUI", "BID,BMEISYO:s,DATE_FLG,SORT_NO,MUKO_FLG", {1, "体重", 1, 1, 0}), T("KOMOKU", "KID,BID,KMEISYO:s,SORT_NO,MUKO_FLG", {1, 1, "測定値", 1, 0}),
            T("DATA", "ID,KANJYA_NO,BID,KID,KVALUE:f,BIKO:s,SHINRYOBI:d,MUKO_FLG", {1, 10, 1, 1, 62.5, "", Visit, 0}, {2, 99, 1, 1, 1.0, "", Visit, 0}))
        Mdb(Folder, "Kusuri.mdb", T("YOHO", "YOHO_ID,YOHO_NAME:s,YOHO_KAISU,YOHO_KBN,MUKO_FLG", {1, "毎食後", 3, 0, 0}),
            T("TITLE", Master, {"お薬の説明", 1, 0}), T("BIKO", Master & ",BIKO:s", {"注意", 1, 0, "眠気"}),
            T("MASTER", "KUSURI_ID,NAME:s,YORYO,SYOHORYO_TANI:s,YAKUJYO_TANI:s,KBN,B1_FC,B2_FC,B3_FC,B1_TEXT:s,B2_TEXT:s,B3_TEXT:s,KARUTE_MEISYO:s,YOHO_ID,HYOJYUN_SYOHORYO,MODE_KBN,SORT_NO,MUKO_FLG",
              {1, "ロキソニン錠", 1, "錠", "mg", 1, 255, 0, 0, "痛み止め", "", "", "ロキソ", 1, 3, 1, 1, 0}),
            T("SET_HEDA", "ID,NAME:s,SORT_NO,MUKO_FLG", {1, "抜歯後", 1, 0}), T("SET_MEISAI", "HEDA_ID,KUSURI_ID,MUKO_FLG", {1, 1, 0}))
        Picture(Path.Combine(Folder, "YAK", "1.tif"), ImageFormat.Tiff)
        Mdb(Folder, "Pamphlet.mdb", T("TITLE", "TITLE:s,SORT_NO,MUKO_FLG", {"歯周病について", 1, 0}), T("COMMENT", Master & ",COMMENT:s", {"定期健診", 1, 0, "3か月ごとに"}))
        Mdb(Folder, "Letter.mdb", T("COMMENT", Master & ",COMMENT:s", {"お誕生日", 1, 0, "おめでとうございます"}))
        Mdb(Folder, "Data.mdb", T("PRINT_MEISYO", "MEISYO:s", New Object() {"写真記録"}), T("SYOREI_KOMOKU", "ID," & Master, {1, "矯正", 1, 0}),
            T("SYOREI", "ID,SYUBETSU,NAME:s,MUKO_FLG", {1, 1, "叢生", 0}), T("BIKO", "BIKO:s", {"術前"}, {"術後"}),
            T("KOMOKU", "KANRI_ID," & Master, {2, "要確認", 1, 0}),
            T("PICTURE", "PICTURE,KANJYA_NO,MUKO_FLG,ADR_NAME:s,AVI_FLG,SATSUEIBI:d,BIKO:s,KOMOKU:s,SHISHIKI1:s,SHISHIKI2:s,SHISHIKI3:s,SHISHIKI4:s,SAMPLE_AVI_FLG",
              {1, 10, 0, "", 0, Visit, "術前", "2", "00000100", "00000000", "00000000", "00000000", 0}))
        Picture(Path.Combine(Folder, "DATA", "10", "000001.jpg"), ImageFormat.Jpeg)
        Picture(Path.Combine(Folder, "DATA", "SYOREI", "1.tif"), ImageFormat.Tiff)
        Picture(Path.Combine(Folder, "FACE", "10.tif"), ImageFormat.Tiff)
    End Sub
End Module
