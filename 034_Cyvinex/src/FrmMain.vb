' Imports folder trees in bulk by handing ranges of numbered subfolders to the external
' PicImport2.exe, one child process at a time. The import handler checks the inputs, reads each
' subfolder of the source whose name starts with digits, and sorts them by that number. It then
' launches the tool once per slice of Tani folders. After each batch it waits for the tool and
' only goes on if the tool exits with code 1. A last call covers everything from the last reached
' number up to the final number the user typed.
Imports System.IO

Public Class FrmMain
    ''' <summary>
    ''' GetBaseFolder supplies both the default output folder and the root of the LOG\Import folder.
    ''' </summary>
    Dim gr As New GlobalRegistry(False, True, False, False)
    ''' <summary>
    ''' Holds only subfolders whose leading characters parse as a number, each paired with that
    ''' number.
    ''' </summary>
    Dim kiLst As New List(Of KItem) 'DirectoryInfoの内部クラス
    Dim PBValue As Integer = 0
    ''' <summary>
    ''' Batch size; the default is replaced by the text box value on every run.
    ''' </summary>
    Dim Tani As Integer = 25
    ''' <summary>
    ''' Folder of the running assembly; PicImport2.exe is looked for here, not in the working
    ''' directory.
    ''' </summary>
    Dim curDir As String

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        curDir = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        TxtDcf.Text = gr.GetBaseFolder()

    End Sub


    Private Sub BtnImport_Click(sender As System.Object, e As System.EventArgs) Handles BtnImport.Click
        If String.IsNullOrEmpty(TxtParent.Text) Then
            MessageBox.Show("コピー元フォルダを指定してください")
            Exit Sub
        End If
        If String.IsNullOrEmpty(TxtDcf.Text) Then
            MessageBox.Show("出力先フォルダを指定してください")
            Exit Sub
        End If

        If Not IsNumeric(TxtTani.Text) Then
            MessageBox.Show("以降単位を設定してください。")
            Exit Sub
        End If
        If Not IsNumeric(TxtLastKno.Text) Then
            MessageBox.Show("最終患者番号を設定してください。")
            Exit Sub
        End If
        ' Zero is rejected below because a For loop with Step 0 would never advance.
        Tani = CInt(TxtTani.Text)
        If Tani = 0 Then
            MessageBox.Show("以降単位を設定してください。")
            Exit Sub
        End If

        If MessageBox.Show("一括インポート処理を開始します。コピー元と出力先は正しいですか？", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

            ' A failure to create the log folder is swallowed, so the import still runs without
            ' it.
            If Not NFol.FolderExt(NFil.GetFullPath(gr.GetBaseFolder(), "LOG\Import")) Then

                Try
                    Directory.CreateDirectory(NFil.GetFullPath(gr.GetBaseFolder(), "LOG\Import"))
                Catch ex As Exception

                End Try
            End If

            ' Disabling the form blocks a second click while child processes run; DoEvents below
            ' keeps it repainting.
            Me.Enabled = False
            PBValue = 0
            Try
                Dim diItms As New DirectoryInfo(TxtParent.Text)

                For Each di As DirectoryInfo In diItms.GetDirectories
                    Dim kno As Long = -1
                    Dim tx As String = di.Name

                    ' Strips digits and spaces to find the first other character, then keeps the
                    ' name up to it. For example, "123山田" leaves "山田", the cut falls at "山", and
                    ' the number is "123". A name such as "山田" yields an empty prefix, which is
                    ' not numeric, so it is skipped.
                    Dim reg As New System.Text.RegularExpressions.Regex("[０-９ 0-9]")
                    tx = reg.Replace(tx, "")
                    If Not String.IsNullOrEmpty(tx) Then
                        tx = tx.Substring(0, 1)
                        tx = di.Name.Substring(0, di.Name.IndexOf(tx))
                    Else
                        tx = di.Name
                    End If
                    If IsNumeric(tx) Then
                        ' A number outside Long range throws, and the outer handler ends the
                        ' whole run.
                        kno = CLng(tx)
                        Dim kitm As New KItem
                        kiLst.Add(kitm)
                        kitm.D = di
                        kitm.Kno = kno
                    End If
                Next

                ' The bar counts folders, while each successful batch adds Tani.
                If kiLst.Count > 0 Then
                    PB.Maximum = kiLst.Count


                    ' Sorting makes each slice a contiguous range of numbers, whatever order the
                    ' folders came back from the directory.
                    Dim sdy = From c In kiLst Order By c.Kno

                    If Not sdy Is Nothing Then
                        Dim serList As List(Of KItem) = sdy.ToList

                        Dim MadeKno As Long = 0

                        Dim proc As New System.Diagnostics.Process

                        Dim fpath As String = TxtParent.Text
                        Dim tpath As String = TxtDcf.Text


                        Try

                            ' Each batch runs from the first to the last number of one slice, and
                            ' MadeKno then holds the first number of the next. With Tani 50 and 120
                            ' folders, the runs are kno[0]–kno[49] and kno[50]–kno[99]. The
                            ' remainder, from kno[100], goes to the final call below.
                            For i As Long = 0 To serList.Count Step Tani

                                ' Batches stop once the last reached number is at or past the
                                ' final number the user entered.
                                If MadeKno < CInt(TxtLastKno.Text) Then
                                    ' A slice runs here only when another folder follows it, so
                                    ' the last slice always falls to the final call.
                                    If serList.Count > i + Tani Then

                                        proc = New System.Diagnostics.Process
                                        proc.StartInfo.FileName = Path.Combine(curDir, "PicImport2.exe")

                                        Dim ToNo As Long = 0
                                        ' ToNo becomes the number of the first folder of the next
                                        ' slice.
                                        If serList(CInt(i + Tani)) Is Nothing Then
                                            ToNo = CInt(TxtLastKno.Text)
                                        Else
                                            ToNo = serList(CInt(i + Tani)).Kno
                                        End If

                                        ' The tool takes /f and /t as the first and last number of
                                        ' the slice, and /fp and /tp as the quoted source and
                                        ' destination folders.
                                        proc.StartInfo.Arguments = " /f " & serList(CInt(i)).Kno & " /t " & serList(CInt(i + Tani - 1)).Kno & " /fp """ & fpath & """ /tp """ & tpath & """"

                                        proc.Start()
                                        proc.WaitForExit()
                                        Dim Succeeded As Boolean = (proc.ExitCode = 1)
                                        proc.Dispose()

                                        ' Only exit code 1 advances MadeKno and the progress bar.
                                        ' A failed batch leaves MadeKno where it was and no later
                                        ' batch runs, so the final call restarts from there.
                                        If Succeeded Then
                                            MadeKno = ToNo
                                            PB.Value += Tani
                                        Else
                                            Exit For
                                        End If
                                        Application.DoEvents()
                                    End If
                                End If
                            Next

                            ' The closing range runs from MadeKno (0 if no batch succeeded) to the
                            ' typed final number, and its exit code is not checked.
                            If MadeKno < CInt(TxtLastKno.Text) Then
                                proc = New System.Diagnostics.Process
                                proc.StartInfo.FileName = Path.Combine(curDir, "PicImport2.exe")
                                proc.StartInfo.Arguments = " /f " & MadeKno & " /t " & TxtLastKno.Text & " /fp """ & fpath & """ /tp """ & tpath & """"
                                proc.Start()
                                proc.WaitForExit()
                                proc.Dispose()
                            End If

                        Catch ex As Exception
                            MessageBox.Show("エラーが発生しました。最終患者番号までインポートされていない可能性があります。")
                        End Try

                    End If

                Else
                    MessageBox.Show("有効なデータが存在しません。")
                End If
                ' The form is re-enabled and the bar filled whether or not every batch succeeded.
                Me.Enabled = True
                PB.Value = PB.Maximum
                MessageBox.Show("インポートが終了しました。ログを確認してください。（エラーがない場合は生成されません。）")
            Catch ex As Exception
                MessageBox.Show("エラーが発生しました。ログを確認してください。")
            End Try
            ' The form closes after any confirmed run, so the field list is filled only once per
            ' form.
            Me.Close()
        End If
    End Sub


    Private Sub BtnRef_Click(sender As System.Object, e As System.EventArgs) Handles BtnRef.Click
        ' Both browse buttons share one folder dialog and differ only in which text box they fill.
        If FBD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TxtParent.Text = FBD.SelectedPath
        End If
    End Sub

    Private Sub BtnRef2_Click(sender As System.Object, e As System.EventArgs) Handles BtnRef2.Click
        If FBD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TxtDcf.Text = FBD.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Pairs a source subfolder with the number parsed from the start of its name; the list is
    ''' sorted on that number.
    ''' </summary>
    Public Class KItem
        Public D As DirectoryInfo
        Public Kno As Long
    End Class


End Class
