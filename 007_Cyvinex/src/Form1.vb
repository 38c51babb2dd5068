''' <summary>
''' Checks a 16-digit hexadecimal code typed across four boxes and, if it matches the stored
''' registration, saves a new expiry date. The constructor loads shared settings and registration
''' info through GlobalRegistry and ends the process when either is missing, when the info is a
''' trial, or when its PID is empty, so CmdOK_Click can rely on gr and Iinfo. The click handler
''' reorders the code's digits into an ID part and a day-count part, checks them against the stored
''' PID and phone number, then writes the result back with SetIinInfo.
''' </summary>
Public Class Form1
    Dim gr As GlobalRegistry
    Dim Iinfo As IINInfo
    Public Sub New()

        ' デザイナの呼び出しに必要です。
        InitializeComponent()

        gr = New GlobalRegistry(False, True, False)

        ' Without the shared settings nothing else can work, so the process exits instead of
        ' showing the form.
        If gr.BS Is Nothing Then
            System.Windows.Forms.MessageBox.Show("共通設定を呼び出せません")
            Environment.Exit(0)
        End If

        Iinfo = gr.GetIinInfo
        If Iinfo Is Nothing Then
            System.Windows.Forms.MessageBox.Show("初期設定を行って下さい")
            Environment.Exit(0)
        End If
        If Iinfo.Trial Then
            System.Windows.Forms.MessageBox.Show("初期設定を行って下さい")
            Environment.Exit(0)
        End If

        If Iinfo.PID = "" Then
            System.Windows.Forms.MessageBox.Show("初期設定を行って下さい")
            Environment.Exit(0)
        End If

    End Sub

    ''' <summary>
    ''' All four boxes share this handler, and hyphens are stripped as they are typed.
    ''' </summary>
    Private Sub TextBox_TextChanged(sender As Object, e As EventArgs) Handles t1.TextChanged, t2.TextChanged, t3.TextChanged, t4.TextChanged

        Dim TB1 As TextBox = CType(sender, TextBox)
        TB1.Text = TB1.Text.Replace("-", "")

        ' Only a length of exactly 4 moves focus on: t1 to t2, then t3, then t4, and t4 to the OK
        ' button.
        If TB1.TextLength = 4 Then

            Select Case TB1.Name

                Case "t1"

                    t2.Focus()

                Case "t2"

                    t3.Focus()

                Case "t3"

                    t4.Focus()

                Case "t4"

                    CmdOK.Focus()

            End Select

        End If

    End Sub


    Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles CmdOK.Click

        Dim sbInc As System.Text.StringBuilder
        Dim strPID As String
        Dim strINC As String
        Dim Gsyuhasei As Integer
        Dim StrCode As String
        Dim numpid As Long
        Dim NewExp As DateTime
        Dim BaseDate As DateTime

        '数字の列を取り込む
        Dim workstr1 As String = Replace(Replace(t1.Text + t2.Text + t3.Text + t4.Text, "-", ""), " ", "")
        ' Spaces and hyphens are removed first, so "1A2B-3C4D 5E6F 7A8B" passes as 16 hex digits.
        If workstr1.Length <> 16 OrElse Not workstr1.All(AddressOf Uri.IsHexDigit) Then
            System.Windows.Forms.MessageBox.Show("コードが正しくありません", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Return
        End If

        Dim Workstr As String = workstr1
        Workstr = Replace(Workstr, "-", "")
        Workstr = Replace(Workstr, " ", "")

        Dim code_base As String = "2001/01/01"
        BaseDate = CDate(code_base)

        ' Nine digits are taken in a fixed shuffled order to form the ID part in hex.
        Dim sbPID As New System.Text.StringBuilder()
        sbPID.Append(Workstr.Substring(2, 1))
        sbPID.Append(Workstr.Substring(14, 1))
        sbPID.Append(Workstr.Substring(1, 1))
        sbPID.Append(Workstr.Substring(4, 1))
        sbPID.Append(Workstr.Substring(6, 1))
        sbPID.Append(Workstr.Substring(13, 1))
        sbPID.Append(Workstr.Substring(7, 1))
        sbPID.Append(Workstr.Substring(10, 1))
        sbPID.Append(Workstr.Substring(12, 1))
        strPID = sbPID.ToString()
        ' When digit 3 is "8", the first of the nine digits is dropped, leaving eight.
        If Workstr.Substring(3, 1) = "8" Then
            strPID = strPID.Substring(1, 8)
        End If

        ' Five other digits form the day count, and digit 11 being "4" drops the first of them,
        ' leaving four.
        sbInc = New System.Text.StringBuilder()
        sbInc.Append(Workstr.Substring(9, 1))
        sbInc.Append(Workstr.Substring(5, 1))
        sbInc.Append(Workstr.Substring(8, 1))
        sbInc.Append(Workstr.Substring(15, 1))
        sbInc.Append(Workstr.Substring(0, 1))
        strINC = sbInc.ToString
        If Workstr.Substring(11, 1) = "4" Then
            strINC = strINC.Substring(1, 4)
        End If

        ' For example, "0016E" parses to 366, so NewExp is 2001/01/01 + 366 days = 2002/01/02.
        Gsyuhasei = Integer.Parse(strINC, System.Globalization.NumberStyles.HexNumber)

        '有効期限計算
        NewExp = BaseDate.AddDays(Gsyuhasei)

        numpid = Long.Parse(strPID, System.Globalization.NumberStyles.HexNumber)

        ' The ID is offset by the day count times 5348 plus the last six digits of the phone
        ' number without hyphens or brackets, and it must equal the 10 PID characters from index
        ' 2.
        numpid = numpid - (Gsyuhasei * 5348) + CDbl(Microsoft.VisualBasic.Right(Replace(Replace(Replace(Iinfo.TEL, "-", ""), ")", ""), "(", ""), 6))

        If numpid <> CLng(Iinfo.PID.Substring(2, 10)) Then
            System.Windows.Forms.MessageBox.Show("このコードはご利用になれません(E=11)")
            Return
        End If


        ' A code whose expiry is already past is refused.
        If NewExp < Today() Then
            System.Windows.Forms.MessageBox.Show("このコードはご利用になれません(E=21)")
            Return
        End If

        ' The expiry must also not fall before the registry's reference date.
        If NewExp < gr.GetKijyunbi() Then
            System.Windows.Forms.MessageBox.Show("このコードはご利用になれません(E=31)")
            Return
        End If

        Iinfo.YukoKigen = NewExp
        ' The date is set on Iinfo before saving, and the form closes only when the save succeeds.
        If gr.SetIinInfo(Iinfo) Then
            If Iinfo.GetsujiFlg Then
                System.Windows.Forms.MessageBox.Show("ライセンスの確認が終了しました。")
                ' When BS.xml is absent from the base folder, DSet.exe is started to continue
                ' setup.
                If System.IO.File.Exists(System.IO.Path.Combine(gr.GetBaseFolder, "BS.xml")) = False Then
                    System.Windows.Forms.MessageBox.Show("引き続き初期設定を行ってください")
                    Shell(System.IO.Path.Combine(gr.GetApplicationFolder, "DSet.exe"))
                End If
                Me.Close()
            Else
                System.Windows.Forms.MessageBox.Show("有効期限の延長処理が正常に終了しました。" & vbCrLf & vbCrLf & "新しい有効期限は" & Iinfo.YukoKigen.ToString("yyyy/MM/dd") & "です")
                Me.Close()
            End If
        Else
            ' On a failed save the form stays open, so the same code can be tried again.
            System.Windows.Forms.MessageBox.Show("コードは有効ですが、ディスク処理に失敗しました", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End If

    End Sub

End Class
