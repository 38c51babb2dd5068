' Runs a window that edits one DiagItem per date for the patient whose number comes on the command
' line. It shows the record as a chart image in Riv and one position's detail in Riv2, and saves
' it through SaveExam. The constructor checks settings and the license, parses switches, loads the
' patient, then picks or creates the record for the requested date and calls OpenData. Switching
' records first goes through CheckAndSave, so unsaved edits are offered for saving before DD is
' replaced. Clicking Riv picks a position, and RivRefresh draws its readings onto Riv2 and fills
' five rows. DataChange is the dirty flag shared by all handlers.
Imports System.IO
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives
Imports Leadtools
Imports Leadtools.Windows.Controls

Public Class MainWindow

    ''' <summary>
    ''' The settings object BS is read from gr in the next initializer, and UI is built from both;
    ''' when BS comes back Nothing the constructor ends the process.
    ''' </summary>
    Dim gr As New GlobalRegistry(False, True, False, False)
    Dim BS As BaseSettingInfo = gr.BS
    Dim UI As New UIHelper(gr, BS)
    ''' <summary>
    ''' Set only by the -c switch; every load, folder lookup and file delete for the patient keys on
    ''' it.
    ''' </summary>
    Dim KNo As String
    Dim KI As KanjyaItem
    Dim NotAction As Boolean = False

    Dim DD As DiagItem
    ''' <summary>
    ''' Dates of the saved records, newest first, rebuilt by MakeList; handed to the calendar and
    ''' date-list dialogs and used to refuse a date that already has a record.
    ''' </summary>
    Dim KL As New List(Of Date)
    ''' <summary>
    ''' Records loaded for the patient; DD is looked up here by Kensabi whenever a date is chosen.
    ''' </summary>
    Dim DL As New List(Of DiagItem)

    Dim MakePictureMode As Boolean = False
    Dim PlusMode As Boolean = False

    ''' <summary>
    ''' Holds the record's previous date after CmdDateChange moves it; passed to SaveExam and reset
    ''' after a successful save.
    ''' </summary>
    Dim OldDate As Date
    ''' <summary>
    ''' Position currently shown in Riv2; 0 means none, and Riv2_MouseDown ignores clicks then.
    ''' </summary>
    Dim NowsNo As Integer
    Dim BikoM As List(Of BikoMasterItem)
    Dim DataChange As Boolean

    Dim MI As New BateiImage
    ''' <summary>
    ''' Five display rows: VS holds reading text and DS the matching delete buttons, so at most five
    ''' readings per position can be listed.
    ''' </summary>
    Dim VS(4) As TextBlock
    Dim DS(4) As Button
    Dim DMI As New Diag
    Public Sub New()

        InitializeComponent()
        ' The license file is expected beside the executing assembly and must be registered before
        ' any Leadtools image work below.
        Dim AssemblyPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        RasterSupport.SetLicense(System.IO.Path.Combine(AssemblyPath, "lead.lic"), "YOUR-LEADTOOLS-DEVELOPER-KEY")
        If BS Is Nothing Then
            System.Windows.MessageBox.Show("初期設定を読めませんでした。" & vbCrLf & "初期設定が終わっていないかデータフォルダにアクセスできません")
            Environment.Exit(0)
        End If
        Dim LicInfo As IINInfo = Nothing
        Dim SS = gr.CheckLicense(LicInfo)
        If Not SS Then
            System.Windows.MessageBox.Show("ライセンス登録を行ってください")
            Environment.Exit(0)
        End If
        Dim PDate As Date
        ' Element 0 is the program path, so scanning starts at 1; switches are lowercased, so "/C"
        ' and "-c" match alike. For "/C 123 -p", KNo becomes "123" and PlusMode True.
        Dim Commands() = Environment.GetCommandLineArgs
        If Commands.Length > 1 Then
            For ii As Integer = 1 To Commands.Length - 1
                Dim S1 = StrConv(Commands(ii), VbStrConv.Lowercase)

                Select Case S1
                    Case "-c", "/c"
                        If Commands.Length > ii + 1 Then
                            KNo = Commands(ii + 1)
                        End If
                    Case "-d", "/d"
                        If Commands.Length > ii + 1 Then
                            ' Implicit String-to-Date conversion, which uses the current culture
                            ' and throws when the text is not a date.
                            PDate = Commands(ii + 1)
                        End If
                    Case "-p", "/p"
                        PlusMode = True
                    Case "-a", "/a"
                        MakePictureMode = True
                End Select
            Next

        End If
        ' Covers both a missing -c and a -c with no following value, since an unset String
        ' compares equal to "".
        If KNo = "" Then
            System.Windows.MessageBox.Show("患者が指定されていません")
            Environment.Exit(0)
        End If
        KI = gr.GetKanjya(KNo, False)
        ' An unknown patient number is recognized by an empty KanjyaMei on the returned item.
        If KI.KanjyaMei = "" Then
            System.Windows.MessageBox.Show("この患者は登録されていません")
            Environment.Exit(0)
        End If
        ' Makes sure the CP and Clinical subfolders exist; a creation failure is swallowed here
        ' and only surfaces when files are written later.
        If Not NFol.FolderExt(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "CP")) Then
            Try
                Directory.CreateDirectory(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "CP"))
            Catch ex As Exception
            End Try
        End If
        If Not NFol.FolderExt(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "Clinical")) Then
            Try
                Directory.CreateDirectory(NFil.GetFullPath(gr.GetPatientFolder(KI.KaruteNo), "Clinical"))
            Catch ex As Exception
            End Try
        End If
        tKanjya.Text = KI.KaruteNo & " " & KI.KanjyaMei & " " & KI.SexName & " "
        ' Age and birth date are shown only when Tanjyobi is not the default Date.
        If KI.Tanjyobi <> Nothing Then
            tKanjya.Text &= KI.Nenrei & "才(" & KI.Tanjyobi.ToString("yyyy/MM/dd") & ")"
        End If

        If KI.TantoIshi <> "" And KI.TantoEiseishi <> "" Then
            tTanto.Text = "担当Dr:" & KI.TantoIshi & " / 担当DH:" & KI.TantoEiseishi
        ElseIf KI.TantoIshi <> "" Then
            tTanto.Text = "担当Dr:" & KI.TantoIshi
        ElseIf KI.TantoEiseishi <> "" Then
            tTanto.Text = "担当DH:" & KI.TantoEiseishi
        Else
            tTanto.Text = ""
        End If
        ' Must run before the lookup below, because DD is searched for in DL.
        MakeList()
        If PDate = Nothing Then
            PDate = Today
        End If


        Functions.SetTantoCmb(BS, CmbEiseishi, TantosyaEnum.Dh, True)
        Functions.SetTantoCmb(BS, CmbIshi, TantosyaEnum.Dr, True)

        ' Each delete button's DataContext is its paired text block, which Delete_Click clears
        ' through the button.
        VS(0) = V1
        VS(1) = V2
        VS(2) = V3
        VS(3) = V4
        VS(4) = V5

        DS(0) = B1
        DS(1) = B2
        DS(2) = B3
        DS(3) = B4
        DS(4) = B5
        For ii As Integer = 0 To 4
            DS(ii).DataContext = VS(ii)
        Next

        ' BikoM stays Nothing when the master file is absent and is passed on as is to the notes
        ' and print dialogs.
        If NFil.FileExt(gr.GetBaseFolder, "Master\DiagBiko.xml") Then
            BikoM = GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetBaseFolder, "Master\DiagBiko.xml"), GetType(List(Of BikoMasterItem)))
        Else
            BikoM = Nothing
        End If
        Dim PF As Boolean = False
        ' Date equality includes the time part; Today and dates parsed without a time both sit at
        ' midnight.
        DD = (From p As DiagItem In DL Where p.Kensabi = PDate).FirstOrDefault
        If DD Is Nothing Then
            SetNewData(PDate)
        End If
        ' If the record cannot be opened, the user is told and a fresh record for the same date
        ' replaces it, except in picture mode, where the process exits with -1.
        Try
            OpenData()
        Catch ex As Exception
            If MakePictureMode = False Then
                System.Windows.MessageBox.Show("エラーが発生し" & PDate.ToString("yyyy/MM/dd") & "のデータを開けませんでした")
                SetNewData(PDate)
                OpenData()
            Else
                Environment.Exit(-1)
            End If
        End Try
        ' OpenData writes tBiko and the combo texts, which can fire the change handlers, so the
        ' flag is cleared after loading.
        DataChange = False
        ' Picture mode forces a save even when nothing changed, then exits with 0 on success and
        ' -1 on failure. Diagnodent.exe's own start (DiagStart) serves -a before any window is made.
        If MakePictureMode Then
            DataChange = True
            If DataSave() Then
                Environment.Exit(0)
            Else
                Environment.Exit(-1)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Shows DD: clears the rows and detail image, fills Kensashi from KensashiSave and rebuilds
    ''' the chart.
    ''' </summary>
    Private Sub OpenData()
        For ii As Integer = 0 To 4
            VS(ii).Text = ""
        Next
        If Riv2.Image IsNot Nothing Then
            Riv2.Image.Dispose()
            Riv2.Image = Nothing
        End If


        ' KensashiSave holds one character per position, so character ii-1 fills Kensashi(ii); it
        ' needs at least 50 characters or Substring throws.
        For ii As Integer = 1 To 50
            DD.Kensashi(ii) = DD.KensashiSave.Substring(ii - 1, 1)
        Next

        tDate.Text = DD.Kensabi
        CmbEiseishi.Text = DD.TantoEiseishi
        CmbIshi.Text = DD.TantoIshi
        tBiko.Text = DD.Biko
        ' When MakeImage fails, Riv keeps whatever image it had.
        If DMI.MakeImage(gr, BS, DD, False) Then
            Riv.Image = DMI.GetImage
        End If
        Riv.SizeMode = SizeMode.Fit
    End Sub
    ''' <summary>
    ''' Reloads every record for KNo into DL, then refills KL with their dates in descending order;
    ''' DL itself keeps load order.
    ''' </summary>
    Public Sub MakeList()
        DL.Clear()
        DL.AddRange(LoadExams(gr, KNo))
        Dim d0 = (From p As DiagItem In DL Order By p.Kensabi Descending)
        KL.Clear()

        For Each D1 As DiagItem In d0
            KL.Add(D1.Kensabi)

        Next
    End Sub

    ''' <summary>
    ''' NewExam builds an empty record for the date; it joins DL only after it is saved and MakeList
    ''' runs again.
    ''' </summary>
    Private Sub SetNewData(D As Date)
        DD = NewExam(KI, D)
    End Sub

    ''' <summary>
    ''' Each row button's Tag holds the DiagSubItem placed there by RivRefresh; an empty row has no
    ''' Tag and is ignored. The local DS shadows the field array of the same name.
    ''' </summary>
    Private Sub Delete_Click(sender As Object, e As RoutedEventArgs) Handles B1.Click, B2.Click, B3.Click, B4.Click, B5.Click
        Dim BB As Button = DirectCast(sender, Button)
        Dim DS As DiagSubItem = BB.Tag
        If DS Is Nothing Then
            Exit Sub
        End If
        DD.Data.Remove(DS)
        BB.Tag = Nothing
        DirectCast(BB.DataContext, TextBlock).Text = ""
        ' Redrawing refills the rows from the first slot, so the remaining readings move up one
        ' row.
        RivRefresh(NowsNo)
        DataChange = True

    End Sub
    ''' <summary>
    ''' Builds the detail image for position sNo, paints its readings on it, lists them in the five
    ''' rows and regenerates the chart.
    ''' </summary>
    Private Sub RivRefresh(sNo As Integer)
        Dim RI As RasterImage
        Dim MscID As Integer = sNo


        Dim Rc As New RasterColor(255, 0, 255)
        ' A Kensashi value of 1 uses picture sNo and 2 uses picture sNo+40; for sNo 14 with value
        ' 2 that is picture 54. Any other value shows nothing and resets NowsNo.
        If DD.Kensashi(MscID) = 1 Then
            RI = DMI.GetHaImage(MscID)
        ElseIf DD.Kensashi(MscID) = 2 Then
            RI = DMI.GetHaImage(MscID + 40)
        Else
            RI = Nothing
            NowsNo = 0
        End If

        If Riv2.Image IsNot Nothing Then
            Riv2.Image.Dispose()
            Riv2.Image = Nothing
        End If
        ' A tooth with no picture leaves no readings on the rows, so their delete buttons act on
        ' nothing.
        If RI Is Nothing Then
            ClearValueList()
        Else
            ' Pixels of the colour (255,0,255) are selected as a region, filled with the
            ' configured PlaqueBackground colour, and the region is then cleared.
            RI.AddColorToRegion(Rc, RasterRegionCombineMode.Set)
            Dim RRF As New Leadtools.ImageProcessing.FillCommand
            RRF.Color = Leadtools.Drawing.RasterColorConverter.FromColor(System.Drawing.ColorTranslator.FromHtml(BS.ColorInfo.PlaqueBackground))
            RRF.Run(RI)
            RI.MakeRegionEmpty()
            Dim d0 = (From p As DiagSubItem In DD.Data Where p.sNo = MscID).ToList
            ClearValueList()
            Dim ID As Integer = 0
            If d0 IsNot Nothing Then
                Using container = New Leadtools.Drawing.RasterImageGdiPlusGraphicsContainer(RI)
                    Dim D1 As New System.Drawing.Font("Meiryo", 14)
                    Dim g As System.Drawing.Graphics = container.Graphics
                    ' Each reading takes the next row slot and is drawn as "●" plus its value at
                    ' its stored X,Y; only five slots exist, and Riv2_MouseDown refuses a sixth
                    ' reading so ID stays within 0 to 4.
                    For Each D In d0
                        DS(ID).Tag = D
                        VS(ID).Text = D.Value
                        ID += 1
                        Dim SS As String = "●" & D.Value
                        g.DrawString(SS, D1, System.Drawing.Brushes.Black, D.X, D.Y)
                    Next
                    g.Dispose()

                End Using
            End If


            Riv2.Image = RI
            Riv2.SizeMode = 0
        End If
        ' The old chart is disposed and rebuilt from DD so it reflects the current edits.
        If Riv.Image IsNot Nothing Then
            Riv.Image.Dispose()
        End If
        If DMI.MakeImage(gr, BS, DD, False) Then
            Riv.Image = DMI.GetImage

        End If
        Riv.SizeMode = SizeMode.Fit

    End Sub

    ''' <summary>
    ''' The button's Tag holds a position number. NowsNo is assigned after RivRefresh, so it keeps
    ''' the clicked number even when RivRefresh reset it to 0; Riv2_MouseDown's image check covers
    ''' that case.
    ''' </summary>
    Private Sub Ha_Click(sender As Object, e As RoutedEventArgs)
        Dim BB As Button = sender
        Dim MscID As Integer = BB.Tag
        RivRefresh(MscID)
        NowsNo = MscID
    End Sub
    ''' <summary>
    ''' Clearing the Tags as well leaves the delete buttons with nothing to act on.
    ''' </summary>
    Private Sub ClearValueList()
        For ii As Integer = 0 To 4
            VS(ii).Text = ""
            DS(ii).Tag = Nothing
        Next
    End Sub
    ''' <summary>
    ''' For Mode 1 or 4, maps 1..8 to 9 minus No (Mode 4, No 3 gives 6) and anything else to 0;
    ''' other modes return No unchanged.
    ''' </summary>
    Private Function ReverseNo(Mode As Integer, No As Integer) As Integer
        If Mode = 1 Or Mode = 4 Then
            Select Case No
                Case 1
                    Return 8
                Case 2
                    Return 7
                Case 3
                    Return 6
                Case 4
                    Return 5
                Case 5
                    Return 4
                Case 6
                    Return 3
                Case 7
                    Return 2
                Case 8
                    Return 1
                Case Else
                    Return 0
            End Select
        Else
            Return No
        End If
    End Function
    ''' <summary>
    ''' Returns a full-width digit for No 1 to 8 when S is 0 or 1, and a full-width letter A to E
    ''' for No 1 to 5 when S is 2. Every other pair, such as No 7 with S 2, falls through to "".
    ''' </summary>
    Private Function SetNo(No As Integer, S As Integer) As String
        Select Case No
            Case 1
                Select Case S
                    Case 0, 1
                        Return "１"
                    Case 2
                        Return "Ａ"
                    Case 3
                        Return ""
                End Select
            Case 2
                Select Case S
                    Case 0, 1
                        Return "２"
                    Case 2
                        Return "Ｂ"
                    Case 3
                        Return ""
                End Select
            Case 3
                Select Case S
                    Case 0, 1
                        Return "３"
                    Case 2
                        Return "Ｃ"
                    Case 3
                        Return ""
                End Select
            Case 4
                Select Case S
                    Case 0, 1
                        Return "４"
                    Case 2
                        Return "Ｄ"
                    Case 3
                        Return ""
                End Select
            Case 5
                Select Case S
                    Case 0, 1
                        Return "５"
                    Case 2
                        Return "Ｅ"
                    Case 3
                        Return ""
                End Select
            Case 6
                Select Case S
                    Case 0, 1
                        Return "６"
                    Case 3
                        Return ""
                    Case Else
                End Select
            Case 7
                Select Case S
                    Case 0, 1
                        Return "７"
                    Case 3
                        Return ""
                    Case Else
                End Select
            Case 8
                Select Case S
                    Case 0, 1
                        Return "８"
                    Case 3
                        Return ""
                End Select
        End Select
        Return ""
    End Function
    ''' <summary>
    ''' True means the caller may go on: nothing changed, the user chose No, or the save worked.
    ''' False comes from Cancel or a failed save, and every caller then stops.
    ''' </summary>
    Private Function CheckAndSave() As Boolean
        If DataChange = False Then
            Return True
        End If

        Select Case MessageBox.Show("保存しますか", "", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
            Case MessageBoxResult.No
                Return True
            Case MessageBoxResult.Cancel
                Return False
            Case MessageBoxResult.Yes
                Return DataSave()
            Case Else
                Return True
        End Select
    End Function
    Private Function DataSave() As Boolean
        ' tDate.Text is converted implicitly to a Date.
        DD.Kensabi = tDate.Text
        DD.Biko = tBiko.Text
        ' The combo items are TextBlocks whose Tag is a TantosyaItem; with no selection the name
        ' is stored empty.
        If CmbEiseishi.SelectedIndex > -1 Then
            Dim tBB As TextBlock = CmbEiseishi.SelectedItem
            Dim TT As TantosyaItem = tBB.Tag
            DD.TantoEiseishi = TT.Meisyo

        Else
            DD.TantoEiseishi = ""

        End If
        If CmbIshi.SelectedIndex > -1 Then
            Dim tBB As TextBlock = CmbIshi.SelectedItem
            Dim TT As TantosyaItem = tBB.Tag
            DD.TantoIshi = TT.Meisyo

        Else
            DD.TantoIshi = ""

        End If

        ' On success the flag and OldDate are reset and MakeList runs, so KL and DL now include
        ' the saved date.
        If SaveExam(gr, BS, KI, KNo, DD, OldDate, DMI) Then
            DataChange = False
            OldDate = Nothing
            MakeList()
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Choosing Cancel at the save prompt keeps the window open. In PlusMode, when CheckTPProcess
    ''' returns True, the executable beside this one is started with "/r".
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If CheckAndSave() = False Then
            e.Cancel = True
            Exit Sub
        End If
        If PlusMode Then
            If Functions.CheckTPProcess() Then
                Dim kCurrentPath As String = System.IO.Path.GetDirectoryName(System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName)
                System.Diagnostics.Process.Start(Path.Combine(kCurrentPath, "DE.exe"), "/r")  '起動
            End If

        End If


    End Sub

    ''' <summary>
    ''' The dialog is seeded with the master list and current notes; DataChange is set even when the
    ''' dialog is cancelled.
    ''' </summary>
    Private Sub CmdBikoM_Click(sender As Object, e As RoutedEventArgs) Handles CmdBikoM.Click
        Dim WE As New WinBikoSelect
        WE.BM = BikoM
        WE.BikoString = tBiko.Text
        WE.Owner = Me
        If WE.ShowDialog = True Then
            tBiko.Text = WE.BikoString
        End If
        DataChange = True

    End Sub

    ''' <summary>
    ''' After the save prompt, the chosen date is looked up in DL, which a save just refreshed; a
    ''' date with no record gets a new one.
    ''' </summary>
    Private Sub CmdCal_Click(sender As Object, e As RoutedEventArgs) Handles CmdCal.Click
        UI.SelectedList = KL
        If CheckAndSave() = False Then
            Exit Sub
        End If
        UI.Owner = Me
        UI.SelectedDate = tDate.Text
        If UI.ShowCalendar() = True Then
            DD = (From p As DiagItem In DL Where p.Kensabi = UI.SelectedDate).FirstOrDefault
            If DD Is Nothing Then
                SetNewData(UI.SelectedDate)
            End If
            OpenData()
        End If
    End Sub

    ''' <summary>
    ''' The date dialog lists KL, newest first, and the chosen date is resolved the same way as in
    ''' CmdCal_Click.
    ''' </summary>
    Private Sub CmdData_Click(sender As Object, e As RoutedEventArgs) Handles CmdData.Click
        If KL.Count = 0 Then
            System.Windows.MessageBox.Show("保存済みデータはありません")
            Exit Sub
        End If
        If CheckAndSave() = False Then
            Exit Sub
        End If
        Dim WS As New WinDateSelect
        WS.Owner = Me
        For Each D1 As Date In KL
            WS.Add(D1)
        Next
        If WS.ShowDialog = True Then
            DD = (From p As DiagItem In DL Where p.Kensabi = WS.SelectedDate).FirstOrDefault
            If DD Is Nothing Then
                SetNewData(CDate(WS.SelectedDate))
            End If
            OpenData()

        End If
    End Sub

    ''' <summary>
    ''' Dispatches on the clicked button's Name.
    ''' </summary>
    Private Sub MainButton_Click(sender As Object, e As RoutedEventArgs) Handles CmdKoku.Click, CmdSave.Click, CmdPrint.Click, CmdRef.Click, CmdDelete.Click, CmdDateChange.Click
        Dim BT As Button = DirectCast(sender, Button)
        Select Case BT.Name
            Case "CmdKoku"
                Dim WK As New WinKokuJyoho
                WK.KI = KI
                WK.Owner = Me
                WK.ShowDialog()
                KI = WK.KI
                ' After the patient dialog, positions 11-18, 21-28, 31-38 and 41-48 (II*10+jj,
                ' e.g. II 2, jj 5 gives 25) take their Kensashi from KI.Shishiki: 0 or 1 give 1, 2
                ' gives 2, 3 to 7 give 3, and other values leave it unchanged.
                For II As Integer = 1 To 4
                    For jj As Integer = 1 To 8
                        Dim MscID As Integer = II * 10 + jj
                        Dim OldNo As Integer = DD.Kensashi(MscID)

                        Select Case KI.Shishiki(MscID)
                            Case 0
                                DD.Kensashi(MscID) = 1
                            Case 1
                                DD.Kensashi(MscID) = 1
                            Case 2
                                DD.Kensashi(MscID) = 2
                            Case 3
                                DD.Kensashi(MscID) = 3
                            Case 4
                                DD.Kensashi(MscID) = 3
                            Case 5
                                DD.Kensashi(MscID) = 3
                            Case 6
                                DD.Kensashi(MscID) = 3
                            Case 7
                                DD.Kensashi(MscID) = 3
                        End Select
                    Next
                Next

                If DMI.MakeImage(gr, BS, DD, False) Then
                    Riv.Image = DMI.GetImage
                    Riv.SizeMode = SizeMode.Fit
                End If
                ' The detail view is dropped because the selected position's state may have
                ' changed.
                Riv2.Image = Nothing
                NowsNo = 0

                DataChange = True
            Case "CmdSave"
                If DataSave() Then
                    UI.ShowSave(FindResource("BG"), FindResource("BD"), Me)
                Else
                    System.Windows.MessageBox.Show("保存に失敗しました")

                End If
            Case "CmdDelete"
                If System.Windows.MessageBox.Show("削除してもよろしいですか", "", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                    Exit Sub
                End If
                ' Removes the Clinical XML and the CP XML and two JPGs named DIAG plus the
                ' yyyyMMdd date, logs it, then opens today's record or a new one.
                Dim FileDeleteName As String = Path.Combine(gr.GetPatientFolder(KNo), "Clinical\DIAG" & DD.Kensabi.ToString("yyyyMMdd") & ".xml")
                NFil.FileDelete(FileDeleteName)
                NFil.FileDelete(gr.GetPatientFolder(KNo), "CP\DIAG" & DD.Kensabi.ToString("yyyyMMdd") & ".xml")
                NFil.FileDelete(gr.GetPatientFolder(KNo), "CP\DIAG" & DD.Kensabi.ToString("yyyyMMdd") & ".jpg")
                NFil.FileDelete(gr.GetPatientFolder(KNo), "CP\DIAG" & DD.Kensabi.ToString("yyyyMMdd") & "_1.jpg")
                gr.SetLog("Diagnodent", KI.KaruteNo, KI.KanjyaMei, "(削除)" & DD.Kensabi.ToString("yyyyMMdd"))
                MakeList()
                tDate.Text = Today.ToString("yyyy/MM/dd")
                DD = (From p As DiagItem In DL Where p.Kensabi = Today).FirstOrDefault
                If DD Is Nothing Then
                    SetNewData(Today)
                End If
                OpenData()
                DataChange = False

            Case "CmdDateChange"
                UI.SelectedList = KL
                UI.Owner = Me
                UI.SelectedDate = tDate.Text
                If UI.ShowCalendar() = True Then
                    ' FirstOrDefault on Dates yields the default Date when KL lacks the choice, so
                    ' only free dates are accepted; nothing is written until the next save.
                    If (From p As Date In KL Where p = UI.SelectedDate).FirstOrDefault = Nothing Then
                        OldDate = tDate.Text
                        tDate.Text = UI.SelectedDate
                        DD.Kensabi = UI.SelectedDate
                        DataChange = True
                    Else
                        System.Windows.MessageBox.Show("検査データが既に存在します")

                    End If

                End If
            Case "CmdPrint"
                ' Forcing the flag makes DataSave write unconditionally; after a successful save
                ' Print's own CheckAndSave finds nothing to ask, but after a failure it prompts
                ' again.
                DataChange = True
                DataSave()

                Print()
            ' Copies the newest record dated before tDate into a new record for tDate; it refuses
            ' when tDate already has a saved record or no earlier record exists.
            Case "CmdRef"
                If KL.Count = 0 Then
                    System.Windows.MessageBox.Show("保存済みデータはありません")
                    Exit Sub
                End If
                If CheckAndSave() = False Then
                    Exit Sub
                End If

                MakeList()
                Dim DDS As DiagItem = (From p As DiagItem In DL Where p.Kensabi = CDate(tDate.Text) Order By p.Kensabi Descending).FirstOrDefault
                If DDS IsNot Nothing Then
                    System.Windows.MessageBox.Show("検査データが既に存在します")
                    Exit Sub
                End If
                DDS = (From p As DiagItem In DL Where p.Kensabi < CDate(tDate.Text) Order By p.Kensabi Descending).FirstOrDefault
                If DDS IsNot Nothing Then
                    Dim DiR As New DirectoryInfo(Path.Combine(gr.GetPatientFolder(KNo), "Clinical"))
                    If DiR.Exists Then

                        For Each FI As FileInfo In DiR.GetFiles("DIAG*.xml")

                            Dim KD As DiagItem = GlobalRegistry.NXmlClass.LoadXmlClass(FI.FullName, GetType(DiagItem))
                            If KD IsNot Nothing Then
                                DL.Add(KD)
                            End If
                        Next
                    End If

                    Dim PlaneFile As String = NFil.GetFullPath(gr.GetPatientFolder(KNo), "Clinical\DIAG" & DDS.Kensabi.ToString("yyyyMMdd") & ".xml")
                    ' The copy keeps the earlier readings but clears the notes and takes the new
                    ' date. When KI.ShishikiSave is set, KensashiSave is rebuilt from NewExam so
                    ' position states follow the current patient data.
                    DD = GlobalRegistry.NXmlClass.LoadXmlClass(PlaneFile, GetType(DiagItem))
                    DD.Biko = ""
                    DD.Kensabi = CDate(tDate.Text)
                    If KI.ShishikiSave <> "" Then
                        DD.KensashiSave = NewExam(KI, DD.Kensabi).KensashiSave
                    End If
                    OpenData()
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Runs the save prompt first; Cancel skips printing. The dialog gets the current record and
    ''' the notes as typed.
    ''' </summary>
    Private Sub Print()
        If CheckAndSave() = False Then
            Exit Sub
        End If

        Dim WT As New WinPrint

        WT.PL.Initialize(gr, BS, GetType(PPPrint), "Diagnodent")
        WT.Owner = Me
        WT.MWindow = Me
        WT.KI = KI
        WT.gr = gr
        WT.BS = BS
        WT.pj1 = DD
        WT.BikoString = tBiko.Text
        WT.BikoM = BikoM
        WT.OriginalDate = DD.Kensabi
        WT.ShowDialog()

    End Sub


    Private Sub Riv_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Riv.MouseDown
        If e.LeftButton = Input.MouseButtonState.Pressed Then
            ' The control position is converted to image coordinates; DMI.GetPosition returns a
            ' position number above 0 on a hit. DMI.NowsNo is set before RivRefresh, which
            ' rebuilds the chart through DMI.MakeImage.
            Dim P As Point = Riv.PointToImageCoordinates(e.GetPosition(Riv))
            Dim JJ As Integer
            JJ = DMI.GetPosition(CInt(P.X), CInt(P.Y))
            If JJ > 0 Then
                DMI.NowsNo = JJ
                RivRefresh(JJ)
                NowsNo = JJ
            End If

        End If
    End Sub

    Private Sub Riv2_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Riv2.MouseDown
        If e.LeftButton = Input.MouseButtonState.Pressed Then
            If Riv2.Image Is Nothing Then
                Exit Sub
            End If
            If NowsNo = 0 Then
                Exit Sub
            End If
            Dim d0 = (From q As DiagSubItem In DD.Data Where q.sNo = NowsNo).ToList
            ' Caps a position at five readings so RivRefresh's five row slots are never exceeded.
            If d0.Count > 4 Then
                Exit Sub
            End If

            Dim SNUM As Integer = 0
            For ii As Integer = 0 To 4
                If DS(ii).Tag Is Nothing Then
                    SNUM = ii
                    Exit For
                End If
            Next
            Dim P As Point = Riv2.PointToImageCoordinates(e.GetPosition(Riv2))
            Dim NP As New ValueNumPad
            NP.Owner = Me
            If NP.ShowDialog = True Then

                Dim ID As New DiagSubItem
                ID.sNo = NowsNo
                ' The stored point is 14 pixels up and left of the click, and RivRefresh draws the
                ' text from there; a click at (100,60) is stored as (86,46).
                ID.X = P.X - 14
                ID.Y = P.Y - 14
                ID.Value = NP.Value

                DD.Data.Add(ID)
                RivRefresh(NowsNo)
                DataChange = True

            End If

        End If

    End Sub

    ''' <summary>
    ''' Any change marks the record dirty, including changes made in code by OpenData.
    ''' </summary>
    Private Sub Cmb_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CmbEiseishi.SelectionChanged, CmbIshi.SelectionChanged
        DataChange = True
    End Sub

    Private Sub tBiko_TextChanged(sender As Object, e As TextChangedEventArgs) Handles tBiko.TextChanged
        DataChange = True
    End Sub

    ''' <summary>
    ''' Closing goes through MainWindow_Closing, so the save prompt and PlusMode launch still apply.
    ''' </summary>
    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub
End Class
