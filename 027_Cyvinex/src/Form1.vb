' Copies one patient's files from an old DCF folder into a new patient's folder. The user picks
' the old folder and types the old and new numbers, and pressing Enter in either number box looks
' up and shows that patient's name. The OK button repeats both lookups before copying. The old KI
' xml becomes the new patient's KI file only when none exists yet, and jpg images that have
' numbered info files are renumbered into an Import subfolder. Some xml and csv files are skipped,
' while other files and most subfolders are copied as they are, and the old folder path is kept in
' the registry between runs.
Option Explicit On
Imports BaseSetting
Imports System.IO
Public Class Form1
    Dim gr As New GlobalRegistry(False, True, False, False)
    Dim BS As BaseSettingInfo = gr.BS
    ''' <summary>
    ''' SetOldKanjya resets this on each call and fills it only when the old patient folder exists,
    ''' and CmdOK_Click refuses to copy while it is empty.
    ''' </summary>
    Dim OldPatientFolder As String
    Dim NewPatientFolder As String
    Dim OldKI As KanjyaItem
    Dim NewKI As KanjyaItem

    Private Sub CmdFolder_Click(sender As Object, e As EventArgs) Handles CmdFolder.Click
        If FBD.ShowDialog = Windows.Forms.DialogResult.OK Then
            tDCFOld.Text = FBD.SelectedPath
        End If
    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only a non-empty path is saved, so clearing the box leaves the previously stored folder
        ' in the registry.
        If Not tDCFOld.Text = "" Then
            gr.regkey2.SetValue("OLD_DCF_FOLDER", tDCFOld.Text)
        End If
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        tDCFOld.Text = gr.regkey2.GetValue("OLD_DCF_FOLDER", "")
        tDCF.Text = gr.GetBaseFolder
    End Sub

    Private Sub tKOld_KeyDown(sender As Object, e As KeyEventArgs) Handles tKOld.KeyDown
        If e.KeyCode = Keys.Enter Then
            SetOldKanjya()
        End If
    End Sub
    Private Sub SetOldKanjya()
        'D:\testet\DCF\DS\KI10-12.xml
        OldPatientFolder = ""
        ' An empty or non-numeric number returns before any lookup, leaving OldPatientFolder empty
        ' as set just above.
        If String.IsNullOrEmpty(tKOld.Text) Then Exit Sub
        If IsNumeric(tKOld.Text) = False Then Exit Sub

        ' With no old DCF folder, OldPatientFolder stays empty.
        If Not tDCFOld.Text = "" Then
            OldPatientFolder = Path.Combine(tDCFOld.Text, tKOld.Text)
        End If
        ' Directory.Exists returns False for an empty path, so a missing DCF folder also takes the
        ' Else branch and clears the old number.
        If Directory.Exists(OldPatientFolder) Then
            Dim TK As String = Path.Combine(OldPatientFolder, "KI" & tKOld.Text & ".xml")
            If Not System.IO.File.Exists(TK) Then
                tMOld.Text = "患者不明"
                Exit Sub
            End If

            ' The loaded item is reused by CmdOK_Click as the source for the new patient's KI
            ' file.
            OldKI = GlobalRegistry.NXmlClass.LoadXmlClass(TK, GetType(KanjyaItem))
            If OldKI Is Nothing Then
                tMOld.Text = "患者不明"
            Else
                tMOld.Text = OldKI.KanjyaMei
            End If
        Else
            OldPatientFolder = ""
            tKOld.Text = ""
            MessageBox.Show("旧患者が存在しません")
            Exit Sub
        End If
    End Sub

    Private Sub tK_KeyDown(sender As Object, e As KeyEventArgs) Handles tK.KeyDown
        If e.KeyCode = Keys.Enter Then
            If String.IsNullOrEmpty(tK.Text) Then Exit Sub
            If IsNumeric(tK.Text) = False Then Exit Sub
            SetNewKanjya()
        End If
    End Sub

    Private Sub SetNewKanjya()
        ' NewPatientFolder is updated only when the base folder box is filled, otherwise it keeps
        ' its last value.
        If Not tDCF.Text = "" Then
            NewPatientFolder = gr.GetPatientFolder(tK.Text)
        End If
        NewKI = gr.GetKanjya(tK.Text, False)
        If NewKI Is Nothing Then
            tM.Text = "患者不明"
        ElseIf NewKI.KanjyaMei = "" Then
            tM.Text = "患者不明"
        Else
            tM.Text = NewKI.KanjyaMei
        End If

    End Sub


    Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles CmdOK.Click
        SetOldKanjya()
        SetNewKanjya()
        ' Both lookups run first so this check sees the current boxes, since SetOldKanjya may have
        ' cleared tKOld or OldPatientFolder.
        If tK.Text = "" Or tKOld.Text = "" Or OldPatientFolder = "" Then
            MessageBox.Show("カルテ番号を入力してください")
            Exit Sub
        End If


        Dim Import As String = Path.Combine(NewPatientFolder, "Import")
        If Directory.Exists(Import) = False Then
            Directory.CreateDirectory(Import)
        End If
        Dim diol As New DirectoryInfo(OldPatientFolder)
        Dim KI As String = Path.Combine(gr.GetPatientFolder(tK.Text), "KI" & gr.GetPatientNo(tK.Text) & ".xml")
        ' Branches are tested in order: the KI file first, then pl.xml, other xml and csv files,
        ' which are not copied here, then jpg images. Any other file is copied into the new
        ' patient folder, overwriting.
        For Each fi As FileInfo In diol.GetFiles
            If fi.Name.ToLower = ("KI" & tKOld.Text & ".xml").ToLower Then
                If Not System.IO.File.Exists(KI) AndAlso OldKI IsNot Nothing Then
                    OldKI.KaruteNo = gr.GetPatientNo(gr.GetPatientNo(tK.Text))
                    GlobalRegistry.NXmlClass.SaveXmlClass(KI, OldKI, GetType(KanjyaItem), False, Nothing)
                End If
            ElseIf fi.Name.ToLower = "pl.xml" Then

            ElseIf fi.Extension.ToLower = ".xml" Then

            ElseIf Path.GetExtension(fi.Name).ToLower = ".csv" Then

            ElseIf Path.GetExtension(fi.Name).ToLower = ".jpg" Then
                Dim MI As String = Path.GetFileNameWithoutExtension(fi.Name)
                Dim NumberMei As String = ""
                Dim NumberNo As String = ""
                ' The image name is split at a digit position where a matching info xml sits
                ' beside the image and the rest is all digits. For "A1B23", position 2 gives
                ' "1B23", which fails, and position 4 gives prefix "A1B" and number "23".
                For i As Integer = 1 To MI.Length
                    If NumberCheck(Mid(MI, i, 1)) Then
                        Dim Infofile As String = Path.Combine(fi.Directory.FullName, MI & ".xml")
                        If System.IO.File.Exists(Infofile) = True Then
                            NumberMei = Mid(MI, 1, i - 1)
                            NumberNo = Mid(MI, i, MI.Length - i + 1)
                            If Not NumberCheck(NumberNo) Then Continue For
                            ' Adds 1000 to the trailing digits so copied images get new numbers.
                            ' For example, "IMG12.jpg" becomes "IMG1012.jpg" with info file
                            ' "IMG1012.xml".
                            NumberNo = (Numerics.BigInteger.Parse(NumberNo) + 1000).ToString
                            Dim xmlName As String = NumberMei & NumberNo & ".xml"
                            MI = NumberMei & NumberNo & Path.GetExtension(fi.Name)
                            System.IO.File.Copy(fi.FullName, Path.Combine(Import, MI), True)
                            Dim II As ImageInfomation = GlobalRegistry.NXmlClass.LoadXmlClass(Infofile, GetType(ImageInfomation))
                            II.SourceFile = ""
                            GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(Import, xmlName), II, GetType(ImageInfomation), False, Nothing)
                        End If
                    End If
                Next
            Else
                System.IO.File.Copy(fi.FullName, Path.Combine(NewPatientFolder, fi.Name), True)
            End If
        Next
        For Each di As DirectoryInfo In diol.GetDirectories
            ' Names are compared in lower case, and the kept folders are copied recursively with
            ' overwrite.
            If Not di.Name.ToLower = "thumbnail" And Not di.Name.ToLower = "thumbnail500" Then
                My.Computer.FileSystem.CopyDirectory(di.FullName, Path.Combine(NewPatientFolder, di.Name), True)
            End If
        Next
        MessageBox.Show("完了しました。" & vbCrLf & "高速表示を使用している場合は必ず再読み込みを行ってください。")
        ' Only the boxes are cleared, and the stored items and folders stay until the next lookup.
        tK.Text = ""
        tKOld.Text = ""
        tM.Text = ""
        tMOld.Text = ""
    End Sub
    ''' <summary>
    ''' Returns True only for a non-empty string made entirely of the digits 0 to 9, so "007" passes
    ''' while "" and "12a" fail.
    ''' </summary>
    Private Function NumberCheck(Data As String) As Boolean
        If Data = "" Then Return False
        For i As Integer = 1 To Data.Length
            Select Case Mid(Data, i, 1)
                Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "0"

                Case Else
                    Return False
            End Select
        Next
        Return True
    End Function
End Class
