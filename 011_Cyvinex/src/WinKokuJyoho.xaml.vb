' Edits a per-tooth value grid for the patient record in KI. There are 32 buttons, B11 to B48,
' addressed by the index row*10+column, and each button's Tag mirrors the integer stored in
' KI.Shishiki at that index. On load the grid is filled from the digit string KI.ShishikiSave.
' Single clicks, whole-grid buttons or an import from the latest clinical record then overwrite
' entries and set DataChange, and the radio buttons choose the value a single click writes. On
' closing, a changed grid is logged, re-encoded into ShishikiSave and saved through gr unless
' NotSaveFlg is set. KI must be assigned before the window loads, while gr falls back to a new
' instance there.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports BaseSetting
Public Class WinKokuJyoho

    Public Property KI As KanjyaItem

    ''' <summary>
    ''' Maps a grid index (11–18, 21–28, 31–38, 41–48) to its button, so loops can reach each button
    ''' by the same index used in KI.Shishiki.
    ''' </summary>
    Public TargetButton As New Dictionary(Of Integer, Button)
    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    ''' <summary>
    ''' Set by click, whole-grid and import edits but not by loading; only when it is true does
    ''' closing rebuild ShishikiSave and save.
    ''' </summary>
    Dim DataChange As Boolean = False
    ''' <summary>
    ''' When true, closing still logs and rebuilds ShishikiSave in KI but skips gr.SetKanjya.
    ''' </summary>
    Public Property NotSaveFlg As Boolean = False
    Private Sub B_Click(sender As Object, e As RoutedEventArgs) Handles _
        B11.Click, B12.Click, B13.Click, B14.Click, B15.Click, B16.Click, B17.Click, B18.Click, _
        B21.Click, B22.Click, B23.Click, B24.Click, B25.Click, B26.Click, B27.Click, B28.Click, _
        B31.Click, B32.Click, B33.Click, B34.Click, B35.Click, B36.Click, B37.Click, B38.Click, _
        B41.Click, B42.Click, B43.Click, B44.Click, B45.Click, B46.Click, B47.Click, B48.Click
        Dim R As Button = CType(sender, Button)
        ' The index comes from the button name, so clicking B23 gives "23", which is index 23 (row
        ' 2, column 3). With Mode 2, a click on columns 6 to 8 (I Mod 10 > 5) changes nothing.
        Dim I As Integer = CType(R.Name.Substring(1, 2), Integer)
        If Mode = 2 And I Mod 10 > 5 Then
            '定期未来記号は白いボタンが存在しない
        Else
            KI.Shishiki(I) = Mode
            ' Tag is kept equal to the stored value as a string, the same form that Loaded and the
            ' other edit paths write.
            R.Tag = CStr(KI.Shishiki(I))
            DataChange = True
        End If
    End Sub

    Public Sub New()

        ' この呼び出しは、デザイナーで必要です。
        InitializeComponent()
        ' Registration has to follow InitializeComponent, because the B fields are only set once
        ' the XAML has been loaded.
        TargetButton.Add(11, B11)
        TargetButton.Add(12, B12)
        TargetButton.Add(13, B13)
        TargetButton.Add(14, B14)
        TargetButton.Add(15, B15)
        TargetButton.Add(16, B16)
        TargetButton.Add(17, B17)
        TargetButton.Add(18, B18)
        TargetButton.Add(21, B21)
        TargetButton.Add(22, B22)
        TargetButton.Add(23, B23)
        TargetButton.Add(24, B24)
        TargetButton.Add(25, B25)
        TargetButton.Add(26, B26)
        TargetButton.Add(27, B27)
        TargetButton.Add(28, B28)
        TargetButton.Add(31, B31)
        TargetButton.Add(32, B32)
        TargetButton.Add(33, B33)
        TargetButton.Add(34, B34)
        TargetButton.Add(35, B35)
        TargetButton.Add(36, B36)
        TargetButton.Add(37, B37)
        TargetButton.Add(38, B38)
        TargetButton.Add(41, B41)
        TargetButton.Add(42, B42)
        TargetButton.Add(43, B43)
        TargetButton.Add(44, B44)
        TargetButton.Add(45, B45)
        TargetButton.Add(46, B46)
        TargetButton.Add(47, B47)
        TargetButton.Add(48, B48)

    End Sub
    Public Sub SetPamMode()
        ' Hides the import button, leaving single and whole-grid edits available.
        CmdImport.Visibility = Windows.Visibility.Hidden
    End Sub
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Unchanged grids skip logging and saving, so closing without edits leaves ShishikiSave as
        ' it was loaded.
        If DataChange Then
            gr.SetLog("KJ", KI.KaruteNo, KI.KanjyaMei, "", 0, Date.MinValue, "")
            KI.ShishikiSave = ""
            ' Each index from 1 to 50 adds one character, so position Index-1 matches what Loaded
            ' reads. This holds because every value the edit paths write is a single digit from 1
            ' to 7.
            For i = 1 To 50
                KI.ShishikiSave &= CStr(KI.Shishiki(i))
            Next
            If Not NotSaveFlg Then gr.SetKanjya(KI)
        End If
    End Sub
    ''' <summary>
    ''' Value a single button click writes; it starts at 1 on load and is changed by the CmdA to
    ''' CmdG radio buttons.
    ''' </summary>
    Dim Mode As Integer
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If gr Is Nothing Then gr = New GlobalRegistry(False, True, False, False)
        If BS Is Nothing Then BS = gr.BS
        If KI.ShishikiSave = "" Then KI.ShishikiSave = "00000000001111111700111111170011111117001111111700"
        Mode = 1
        CmdA.IsChecked = True

        For i2 = 1 To 4
            For i = 1 To 8
                Dim Index As Integer = i2 * 10 + i
                ' Index 23 reads the character at position 22. A stored 0 becomes 1, so every grid
                ' tooth ends with a nonzero value.
                KI.Shishiki(Index) = CInt(KI.ShishikiSave.Substring(Index - 1, 1))
                If KI.Shishiki(Index) = 0 Then KI.Shishiki(Index) = 1
                TargetButton(Index).Tag = CStr(KI.Shishiki(Index))
            Next
        Next
    End Sub

    Private Sub CmdA_Click(sender As Object, e As RoutedEventArgs) Handles CmdG.Click, CmdF.Click, CmdE.Click, CmdD.Click, CmdC.Click, CmdB.Click, CmdA.Click
        ' CmdA to CmdG give Mode 1 to 7 in order, which only affects later single clicks.
        Select Case CType(sender, RadioButton).Name
            Case "CmdA"
                Mode = 1
            Case "CmdB"
                Mode = 2
            Case "CmdC"
                Mode = 3
            Case "CmdD"
                Mode = 4
            Case "CmdE"
                Mode = 5
            Case "CmdF"
                Mode = 6
            Case "CmdG"
                Mode = 7
        End Select

    End Sub

    Private Sub CmdAA_Click(sender As Object, e As RoutedEventArgs) Handles CmdAC.Click, CmdAB.Click, CmdAA.Click
        ' This local Mode hides the field, so a whole-grid button leaves the radio selection's
        ' Mode as it was.
        Dim Mode As Integer
        Select Case CType(sender, Button).Name
            Case "CmdAA"
                Mode = 1
            Case "CmdAB"
                Mode = 2
            Case "CmdAC"
                Mode = 5
        End Select
        For i2 = 1 To 4
            For i = 1 To 8
                Dim Index As Integer = i2 * 10 + i
                Dim WorkMode As Integer = Mode
                ' Columns 6 to 8 receive 7 instead of 2, whereas B_Click simply ignores value 2
                ' there.
                If WorkMode = 2 And i > 5 Then WorkMode = 7 '定期未来記号は白いボタンが存在しない
                KI.Shishiki(Index) = WorkMode
                TargetButton(Index).Tag = CStr(KI.Shishiki(Index))
            Next
        Next
        DataChange = True
    End Sub

    Private Sub CmdImport_Click(sender As Object, e As RoutedEventArgs) Handles CmdImport.Click
        '過去の口腔情報があればそれを取り込む
        Dim P As New System.IO.DirectoryInfo(System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical"))
        Dim KokuList As New List(Of KokuItem)
        Dim LastKoku As KokuItem = Nothing
        KokuList.Clear()
        If P.Exists Then
            ' Files that load as Nothing are skipped, and the record with the latest Shinryobi is
            ' chosen.
            For Each fi In P.GetFiles("KOKU*.xml")
                Dim TmpKoku As KokuItem = CType(GlobalRegistry.NXmlClass.LoadXmlClass(fi.FullName, GetType(KokuItem)), KokuItem)
                If TmpKoku IsNot Nothing Then KokuList.Add(TmpKoku)
            Next
            LastKoku = KokuList.OrderByDescending(Function(c As KokuItem) c.Shinryobi).FirstOrDefault
        End If
        ' When the folder is missing or holds no loadable record, the grid is left untouched.
        If LastKoku Is Nothing Then
            MessageBox.Show("取り込める口腔内情報がありませんでした")
            Exit Sub
        End If
        Dim M As KokuMaster
        ' The master list is required to look up the ByokiKbn of the codes below, so import stops
        ' without it.
        If NFil.FileExt(NFil.GetFullPath(gr.BaseFolder, "Master\Koku.xml")) Then
            M = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.BaseFolder, "Master\Koku.xml"), GetType(KokuMaster)), KokuMaster)
        Else
            MessageBox.Show("マスタ情報が読込めませんでした")
            Exit Sub
        End If
        For i2 = 1 To 4
            For i = 1 To 8
                Dim Index As Integer = i2 * 10 + i
                Dim MS As Integer = 1
                ' 現在の記号
                Select Case LastKoku.Main(Index).Mode
                    Case 1  '健全・未処置
                        If LastKoku.Main(Index).C > 0 Then
                            Dim UM As KokuMasterItem = M.Items.Where(Function(c As KokuMasterItem) c.ID = LastKoku.Main(Index).C).FirstOrDefault
                            If UM Is Nothing Then
                                MS = 1
                            ElseIf UM.ByokiKbn = 2 Then
                                MS = 3
                            Else
                                MS = 1
                            End If
                        Else
                            '健全
                            MS = 1
                        End If

                    Case 2  '定期・メインテナンス 
                        If LastKoku.Main(Index).C > 0 Then
                            Dim UM As KokuMasterItem = M.Items.Where(Function(c As KokuMasterItem) c.ID = LastKoku.Main(Index).C).FirstOrDefault
                            If UM Is Nothing Then
                                MS = 2
                            ElseIf UM.ByokiKbn = 2 Then
                                MS = 3
                            Else
                                MS = 2
                            End If
                        Else
                            '未処置
                            MS = 2
                        End If

                    Case 3 '生き残しインプラント
                        If LastKoku.Main(Index).Imp > 0 Then
                            Dim UM As KokuMasterItem = M.Items.Where(Function(c As KokuMasterItem) c.ID = LastKoku.Main(Index).Imp).FirstOrDefault
                            If UM Is Nothing Then
                                MS = 4
                            ElseIf UM.ByokiKbn = 2 Then
                                MS = 6
                            Else
                                MS = 4
                            End If
                        Else
                            '健全
                            MS = 4
                        End If
                    Case 4 '半埋伏
                        ' The base setting decides whether Mode 4 becomes 7 or 1.
                        If BS.KokuHanmaifukuKessonMode Then
                            MS = 7
                        Else
                            MS = 1
                        End If
                    Case 5 '埋伏
                        MS = 7
                    Case 6 '喪失
                        MS = 7
                    Case 7 '欠損 
                        MS = 5
                    Case 8
                        MS = 7
                End Select
                ' Tag and KI are written together so the buttons and the later save string stay in
                ' step.
                TargetButton(Index).Tag = CStr(MS)
                KI.Shishiki(Index) = MS
            Next
        Next
        ' Import counts as a change, so closing will save the imported grid.
        DataChange = True
    End Sub
End Class
