Imports System.IO
Imports System.Drawing.Printing
Imports System.Text
Imports Microsoft.Win32
''' <summary>
''' Form for registering or extending a license. It offers three routes: an online call that
''' rewrites Iin.xml, a password-protected zip file whose i.xml, k.xml and Iin.xml replace the local
''' copies, and a 16-digit hex code that sets a new expiry date. It also prints an application sheet
''' and shows a QR code carrying the same key data.
''' </summary>
Public Class FrmMain
    ''' <summary>
    ''' Loaded once in the constructor and shared by every handler. The print page, the QR string
    ''' and the code check all read its fields, and the code check also writes YukoKigen back
    ''' through gr.
    ''' </summary>
    Dim IInfo As IINInfo
    ''' <summary>
    ''' Set to True only after a registration or code check succeeds. FrmFirstActivate and
    ''' FrmMain_FormClosing both read it: True closes the form at once and suppresses the closing
    ''' hint.
    ''' </summary>
    Dim EndFlg As Boolean = False
    Dim gr As New GlobalRegistry(True, False, False, False)

    ''' <summary>
    ''' Runs on the first Activated event only, because it removes its own handler. A .tprt file
    ''' given as the first command-line argument is fed straight into CheckLicense, whatever its
    ''' extension's case.
    ''' </summary>
    Private Sub FrmFirstActivate(sender As System.Object, e As System.EventArgs)
        RemoveHandler Me.Activated, AddressOf FrmFirstActivate
        If EndFlg = True Then
            Me.Close()
        Else
            Dim cmds As String() = Environment.GetCommandLineArgs()
            If cmds.Length > 1 Then
                Dim cFile As String = cmds(1)
                If NFil.FileExt(cFile) = True Then
                    ' StrConv lowercases the extension, so ".TPRT" is accepted as well.
                    If StrConv(Path.GetExtension(cFile), VbStrConv.Lowercase) = ".tprt" Then
                        CheckLicense(cFile)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The Activated handler is attached here and not through Handles, so that FrmFirstActivate can
    ''' detach it after its first run.
    ''' </summary>
    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        AddHandler Me.Activated, AddressOf FrmFirstActivate

        IInfo = gr.GetIinInfo()
        ' Without IIN info there is nothing to register or print. The process ends before the form
        ' is ever shown, so Load and the buttons can assume IInfo is set.
        If IInfo Is Nothing Then
            MessageBox.Show("初期設定を行ってください", "確認", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Environment.Exit(0)
        End If

    End Sub
    ''' <summary>
    ''' Online registration: sends the k and i byte arrays and the raw Iin.xml to the service, then
    ''' writes the returned bytes as the new Iin.xml. The outer Try swallows errors raised before
    ''' the inner Try, such as a failure while loading Url.xml.
    ''' </summary>
    Private Sub CmdNet_Click(sender As System.Object, e As System.EventArgs) Handles CmdNet.Click
        Try
            Dim pathi As String
            Dim i() As Byte
            Dim k() As Byte
            Dim pathk As String

            ' If Url.xml cannot be loaded, a default UrlItem supplies the server URL.
            Dim ei As UrlItem = CType(GlobalRegistry.NXmlClass.LoadXmlClass(NFil.GetFullPath(gr.GetApplicationFolder(), "Url.xml"), GetType(UrlItem)), UrlItem)
            If ei Is Nothing Then
                ei = New UrlItem
            End If
            Dim srv As New [Ref].It6wappClient("CustomBinding_It6wapp1", ei.ServerHttpsUrl)
            pathk = NFil.GetFullPath(gr.GetBaseFolder(), "k.xml")
            pathi = NFil.GetFullPath(gr.GetBaseFolder(), "i.xml")
            Dim p As String = NFil.GetFullPath(gr.GetBaseFolder(), "activation.dat")
            Try


                ' Both files are XML-serialized byte arrays. They are sent as Base64 text, the
                ' same form MakeUrlString puts in the QR URL.
                k = CType(GlobalRegistry.NXmlClass.LoadXmlClass(pathk, GetType(Byte())), Byte())
                i = CType(GlobalRegistry.NXmlClass.LoadXmlClass(pathi, GetType(Byte())), Byte())

                Dim sk As String = System.Convert.ToBase64String(k)
                Dim si As String = System.Convert.ToBase64String(i)

                ' Iin.xml is read as raw bytes, not deserialized, so the server receives the file
                ' exactly as it is stored.
                Dim fs As New System.IO.FileStream(System.IO.Path.Combine(gr.GetBaseFolder(), "Iin.xml"), System.IO.FileMode.Open, System.IO.FileAccess.Read)
                Dim b2 As Byte() = New Byte(CInt(fs.Length - 1)) {}
                Dim rByte As Long = fs.Read(b2, 0, CInt(fs.Length))
                fs.Close()
                Dim iiS As String = System.Convert.ToBase64String(b2)

                Dim strAct As String

                ' A trial install identifies itself by its phone number with hyphens removed, for
                ' example 03-1234-5678 becomes 0312345678. Otherwise it uses the product ID.
                If IInfo.Trial Then
                    strAct = srv.SetLicense(Replace(IInfo.TEL, "-", ""), iiS, sk, si, IInfo.Trial)
                Else
                    strAct = srv.SetLicense(IInfo.PID, iiS, sk, si, IInfo.Trial)
                End If

                ' The response is read by length: empty means the ID is already registered, and
                ' two characters are an error code shown to the user. Anything else is treated as
                ' Base64 file content.
                If strAct = "" Then
                    MessageBox.Show("既に登録済みのプロダクトIDです。")
                    Exit Sub
                End If

                If strAct.Length = 2 Then
                    MessageBox.Show("エラーが発生し、登録できませんでした。(ErrCode" & strAct & ")")
                    Exit Sub
                End If

                Dim ba As Byte() = Convert.FromBase64String(strAct)
                ' Iin.xml is copied to Iin2.xml first, so the old content still exists before the
                ' file is overwritten with the server's bytes.
                If NFil.FileCopy(NFil.GetFullPath(gr.GetBaseFolder(), "Iin.xml"), NFil.GetFullPath(gr.GetBaseFolder(), "Iin2.xml"), False) Then
                    Dim path As String = NFil.GetFullPath(gr.GetBaseFolder(), "Iin.xml")
                    Using fsw As New System.IO.FileStream(path, IO.FileMode.Create, IO.FileAccess.Write)
                        fsw.Write(ba, 0, ba.Length)
                        fsw.Close()
                    End Using
                    MessageBox.Show("ライセンスファイルの登録が完了しました。")
                    ' BS.xml is used as a marker. While it is missing, the separate settings
                    ' program DSet.exe is started after registration. The same check appears in
                    ' CheckLicense and CmdCode_Click.
                    If IO.File.Exists(IO.Path.Combine(gr.GetBaseFolder, "BS.xml")) = False Then
                        MessageBox.Show("引き続き各種設定を行ってください")
                        Shell(IO.Path.Combine(gr.GetApplicationFolder, "DSet.exe"), AppWinStyle.NormalFocus)
                    End If
                    ' EndFlg must be set before Close, so that FormClosing skips the reopen hint.
                    EndFlg = True
                    Me.Close()
                Else
                    MessageBox.Show("予期せぬエラーが発生しました（コピーエラー）")
                End If

            Catch ex As Exception
                MessageBox.Show("エラーが発生し、登録できませんでした。")
            End Try
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The chosen printer settings are copied into PD before Print, so PD_PrintPage draws on the
    ''' selected device.
    ''' </summary>
    Private Sub CmdPrint_Click(sender As System.Object, e As System.EventArgs) Handles CmdPrint.Click
        If PDialog.ShowDialog(Me) = DialogResult.OK Then
            PD.PrinterSettings = Me.PDialog.PrinterSettings
            PD.Print()
        End If
    End Sub
    ''' <summary>
    ''' Draws the one-page application form: a header with addressee, date and fax, a title, label
    ''' and value rows with underlines, a PC-information block and two blank lines for comments.
    ''' Coordinates are in page units, 1/100 inch unless the Mono branch rescales them.
    ''' </summary>
    Private Sub PD_PrintPage(sender As System.Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles PD.PrintPage
        Dim MFont10 As New Font("ＭＳ ゴシック", 10, FontStyle.Regular, GraphicsUnit.Point)
        Dim MFont16 As New Font("ＭＳ ゴシック", 16, FontStyle.Regular, GraphicsUnit.Point)
        Dim MFont14 As New Font("ＭＳ ゴシック", 14, FontStyle.Regular, GraphicsUnit.Point)
        Dim canvas As Graphics = e.Graphics
        ' Under Mono (libgdiplus) text on the printed page goes in points, lines and MeasureString in the page's 1/100 inch; in points scaled by 0.72 all go in 1/100 inch
        If Type.GetType("Mono.Runtime") IsNot Nothing Then canvas.PageUnit = GraphicsUnit.Point : canvas.ScaleTransform(0.72F, 0.72F)
        Dim string1 As String
        Dim startX As Single
        Dim startY As Single
        Dim sp1 As Single
        Dim sp2 As Single
        Dim top1 As Single
        Dim top2 As Single
        Dim mar As Integer = CInt(e.PageSettings.HardMarginX)
        Dim topmar As Integer = CInt(e.PageSettings.HardMarginY)
        ' 用紙の幅
        Dim pageWidth As Integer = e.PageSettings.PaperSize.Width
        ' 用紙の高さ
        Dim pageHeight As Integer = e.PageSettings.PaperSize.Height
        ' プリントする文字列
        string1 = ""
        e.PageSettings.Margins.Left = mar
        e.PageSettings.Margins.Top = topmar
        e.PageSettings.Margins.Bottom = topmar
        e.PageSettings.Margins.Right = mar

        Dim hname As String = "達人プラス"

        ' 前の文字列の最後からの位置

        startX = 0.0

        ' マージン上端からの位置

        startY = 0.0
        ' The application name comes from HKLM AppName, falling back to the built-in default when
        ' the key or value is missing. It is used both in the addressee line and as the subtitle.
        Using rKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Cyvinex\DE")
            If rKey IsNot Nothing Then
                hname = CStr(rKey.GetValue("AppName", "達人プラス"))
                rKey.Close()
            End If
        End Using
        ' Only the default name gets the fixed addressee text. Any other name is built into "TO  :
        ' <name>登録係行".
        If hname = "達人プラス" Then
            string1 = "TO  : 株式会社サンプル　達人プラス登録係行"
        Else
            string1 = "TO  : " & hname & "登録係行"
        End If


        startX = 0.0
        startY = 40 - topmar
        ' 文字の描画
        canvas.DrawString(string1, MFont10, Brushes.Black, startX, startY)

        string1 = Format(Today, "yyyy年M月d日")
        ' Right-aligns the date: its right edge lands at pageWidth - 2*mar, mirroring the left
        ' offset.
        startX = (pageWidth - mar * 2) - StrWidth(canvas, string1, MFont10)
        startY = 40 - (topmar)
        ' 文字の描画
        canvas.DrawString(string1, MFont10, Brushes.Black, startX, startY)

        string1 = "FAX : 000-000-0000"
        startX = 0.0
        startY += 20
        ' 文字の描画
        canvas.DrawString(string1, MFont10, Brushes.Black, startX, startY)

        string1 = "ライセンス登録申請用紙"
        ' Centers the text on the paper. For example, with pageWidth 827, mar 25 and a text width
        ' of 300, startX = 413.5 - 150 - 25 = 238.5.
        startX = (pageWidth / 2) - (StrWidth(canvas, string1, MFont16) / 2) - mar

        startY += 100

        ' 文字の描画
        canvas.DrawString(string1, MFont16, Brushes.Black, startX, startY)

        string1 = hname
        startX = (pageWidth / 2) - (StrWidth(canvas, string1, MFont14) / 2) - mar
        startY += 30
        ' 文字の描画
        canvas.DrawString(string1, MFont14, Brushes.Black, startX, startY)

        ' sp1 is the row pitch and sp2 the underline's offset below a row's top. Labels start at
        ' startX and values at top1. Each underline ends 80 units short of the right printable
        ' edge.
        sp1 = 40
        sp2 = 30
        startX = 100 - mar
        ' top1 is an x position despite its name, and it is offset by the horizontal margin mar.
        top1 = 250 - mar
        startY += sp1
        top2 = startY + sp2

        string1 = "医院名"
        ' 文字の描画
        canvas.DrawString(string1, MFont14, Brushes.Black, startX, startY)

        string1 = IInfo.Name
        canvas.DrawString(string1, MFont14, Brushes.Black, top1, startY)
        canvas.DrawLine(Pens.Black, startX, top2, pageWidth - mar * 2 - 80, top2)

        startY += sp1
        top2 = startY + sp2

        string1 = "郵便番号"
        ' 文字の描画
        canvas.DrawString(string1, MFont14, Brushes.Black, startX, startY)

        ' ZIP is split 3 and 4, so 1234567 prints as 〒123-4567. A shorter value just yields
        ' shorter parts, because Mid does not fail past the end.
        string1 = "〒" & Mid(IInfo.ZIP, 1, 3) & "-" & Mid(IInfo.ZIP, 4, 4)
        canvas.DrawString(string1, MFont14, Brushes.Black, top1, startY)
        canvas.DrawLine(Pens.Black, startX, top2, pageWidth - mar * 2 - 80, top2)

        startY += sp1
        top2 = startY + sp2

        string1 = "住所"
        ' 文字の描画
        canvas.DrawString(string1, MFont14, Brushes.Black, startX, startY)

        string1 = IInfo.J1
        canvas.DrawString(string1, MFont14, Brushes.Black, top1, startY)
        canvas.DrawLine(Pens.Black, startX, top2, pageWidth - mar * 2 - 80, top2)

        startY += sp1
        top2 = startY + sp2

        string1 = IInfo.J2
        canvas.DrawString(string1, MFont14, Brushes.Black, top1, startY)
        canvas.DrawLine(Pens.Black, startX, top2, pageWidth - mar * 2 - 80, top2)

        startY += sp1
        top2 = startY + sp2

        string1 = "TEL"
        ' 文字の描画
        canvas.DrawString(string1, MFont14, Brushes.Black, startX, startY)

        string1 = IInfo.TEL
        canvas.DrawString(string1, MFont14, Brushes.Black, top1, startY)
        canvas.DrawLine(Pens.Black, startX, top2, pageWidth - mar * 2 - 80, top2)

        startY += sp1
        top2 = startY + sp2

        string1 = "FAX"
        ' 文字の描画
        canvas.DrawString(string1, MFont14, Brushes.Black, startX, startY)

        string1 = IInfo.FAX
        canvas.DrawString(string1, MFont14, Brushes.Black, top1, startY)
        canvas.DrawLine(Pens.Black, startX, top2, pageWidth - mar * 2 - 80, top2)

        startY += sp1
        top2 = startY + sp2

        string1 = "メール"
        ' 文字の描画
        canvas.DrawString(string1, MFont14, Brushes.Black, startX, startY)

        string1 = IInfo.Mail
        canvas.DrawString(string1, MFont14, Brushes.Black, top1, startY)
        canvas.DrawLine(Pens.Black, startX, top2, pageWidth - mar * 2 - 80, top2)

        startY += sp1
        top2 = startY + sp2

        string1 = "URL"
        ' 文字の描画
        canvas.DrawString(string1, MFont14, Brushes.Black, startX, startY)

        string1 = IInfo.URL
        canvas.DrawString(string1, MFont14, Brushes.Black, top1, startY)
        canvas.DrawLine(Pens.Black, startX, top2, pageWidth - mar * 2 - 80, top2)

        startY += sp1
        top2 = startY + sp2

        string1 = "プロダクトID"
        ' 文字の描画
        canvas.DrawString(string1, MFont14, Brushes.Black, startX, startY)

        ' PID is printed in three groups of four, so ABCD1234EFGH becomes ABCD-1234-EFGH.
        string1 = Mid(IInfo.PID, 1, 4) & "-" & Mid(IInfo.PID, 5, 4) & "-" & Mid(IInfo.PID, 9, 4)
        canvas.DrawString(string1, MFont14, Brushes.Black, top1, startY)
        canvas.DrawLine(Pens.Black, startX, top2, pageWidth - mar * 2 - 80, top2)

        startY += sp1
        top2 = startY + sp2

        ' Five lines of system information in the 10-pt font, stepped by half a row pitch (20
        ' units). A single underline is drawn after the last line.
        string1 = "PC情報"
        ' 文字の描画
        canvas.DrawString(string1, MFont14, Brushes.Black, startX, startY)

        string1 = NSys.GetComputerInfo
        canvas.DrawString(string1, MFont10, Brushes.Black, top1, startY)

        startY += (sp1 / 2)

        string1 = NSys.GetOS
        canvas.DrawString(string1, MFont10, Brushes.Black, top1, startY)

        startY += (sp1 / 2)

        string1 = NSys.GetCpuName
        canvas.DrawString(string1, MFont10, Brushes.Black, top1, startY)

        startY += (sp1 / 2)

        string1 = "Memory : " & NSys.GetMemoryStatus
        canvas.DrawString(string1, MFont10, Brushes.Black, top1, startY)

        startY += (sp1 / 2)

        string1 = "解像度 : " & NSys.GetScreenSize.Width & "*" & NSys.GetScreenSize.Height & " " & NSys.GetScreenFontSize & "dpi"
        canvas.DrawString(string1, MFont10, Brushes.Black, top1, startY)

        startY += (sp1 / 2)

        string1 = "インストール先 : " & Application.StartupPath
        canvas.DrawString(string1, MFont10, Brushes.Black, top1, startY)
        top2 = startY + sp2

        canvas.DrawLine(Pens.Black, startX, top2, pageWidth - mar * 2 - 80, top2)

        startY += sp1
        top2 = startY + sp2

        string1 = "材料店情報"
        ' 文字の描画
        canvas.DrawString(string1, MFont14, Brushes.Black, startX, startY)

        string1 = IInfo.Zairyoten
        canvas.DrawString(string1, MFont14, Brushes.Black, top1, startY)
        canvas.DrawLine(Pens.Black, startX, top2, pageWidth - mar * 2 - 80, top2)

        startY += sp1
        top2 = startY + sp2

        string1 = ""
        ' 文字の描画
        canvas.DrawString(string1, MFont14, Brushes.Black, startX, startY)

        ' Dealer contact, shown as "name(phone)" on an unlabeled row below the dealer row.
        string1 = IInfo.ZairyotenTantosya & "(" & IInfo.ZairyotenTEL & ")"
        canvas.DrawString(string1, MFont14, Brushes.Black, top1, startY)
        canvas.DrawLine(Pens.Black, startX, top2, pageWidth - mar * 2 - 80, top2)

        string1 = "＊＊＊＊＊ご意見・ご要望がありましたらお聞かせ下さい＊＊＊＊＊"
        startX = (pageWidth / 2) - (StrWidth(canvas, string1, MFont14) / 2) - mar
        startY += 100
        canvas.DrawString(string1, MFont14, Brushes.Black, startX, startY)
        ' Two ruled comment lines, 70 and 130 units below the request text, drawn across the same
        ' width as the row underlines.
        sp1 = 60
        startY += (sp1 + 10)
        canvas.DrawLine(Pens.Black, 100 - mar, startY, pageWidth - mar * 2 - 80, startY)
        startY += sp1
        canvas.DrawLine(Pens.Black, 100 - mar, startY, pageWidth - mar * 2 - 80, startY)


        ' Everything fits on one page. The fonts are created per call, so they are disposed here.
        e.HasMorePages = False
        MFont10.Dispose()
        MFont16.Dispose()
        MFont14.Dispose()
    End Sub
    ''' <summary>
    ''' sf starts as an empty SizeF passed as the layout area. It is then replaced by the measured
    ''' size, of which only the width is used for right-aligning and centering.
    ''' </summary>
    Private Function StrWidth(ByVal g As Graphics, ByVal Str As String, ByVal Ft As Font) As Single
        Dim sf As SizeF
        sf = g.MeasureString(Str, Ft, sf)
        Return sf.Width
    End Function

    Private Sub CmdLicense_Click(sender As System.Object, e As System.EventArgs) Handles CmdLicense.Click
        If OFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            CheckLicense(OFD.FileName)
        End If
    End Sub
    ''' <summary>
    ''' Restores a license from a zip. i.xml, k.xml and Iin.xml are first backed up to *2.xml, and
    ''' LicenseRecovery copies the backups back on any failure after extraction starts. Every path
    ''' that does not finish registration falls through to the failure message at the end, except
    ''' the backup errors, which exit early.
    ''' </summary>
    Private Sub CheckLicense(File As String)
        Using z As New Ionic.Zip.ZipFile(File)
            ' The archive entries are encrypted, so the password must be set before any Extract
            ' call.
            z.Password = "t6resultfile"
            If NFil.FileCopy(NFil.GetFullPath(gr.GetBaseFolder(), "i.xml"), NFil.GetFullPath(gr.GetBaseFolder(), "i2.xml"), False) = False Then
                MessageBox.Show("予期せぬエラーが発生しました（iエラー）")
                Exit Sub
            End If

            If NFil.FileCopy(NFil.GetFullPath(gr.GetBaseFolder(), "k.xml"), NFil.GetFullPath(gr.GetBaseFolder(), "k2.xml"), False) = False Then
                MessageBox.Show("予期せぬエラーが発生しました（iエラー）")
                Exit Sub
            End If

            If NFil.FileCopy(NFil.GetFullPath(gr.GetBaseFolder(), "Iin.xml"), NFil.GetFullPath(gr.GetBaseFolder(), "Iin2.xml"), False) = False Then
                MessageBox.Show("予期せぬエラーが発生しました（iiエラー）")
                Exit Sub
            End If


            ' The current info is captured before Iin.xml is replaced, so it can be compared with
            ' the new file and its contact fields carried over.
            Dim cIInfo As IINInfo
            cIInfo = gr.GetIinInfo

            ' i.xml and k.xml are replaced in a first pass, and Iin.xml in a second. If the
            ' Iin.xml step fails, recovery restores all three files together.
            For Each e As Ionic.Zip.ZipEntry In z.Entries
                If e.FileName = "i.xml" Then
                    NFil.FileDelete(NFil.GetFullPath(gr.GetBaseFolder(), "i.xml"))
                    e.Extract(gr.GetBaseFolder(), Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                End If
                If e.FileName = "k.xml" Then
                    NFil.FileDelete(NFil.GetFullPath(gr.GetBaseFolder(), "k.xml"))
                    e.Extract(gr.GetBaseFolder(), Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                End If
            Next

            For Each e As Ionic.Zip.ZipEntry In z.Entries
                If e.FileName = "Iin.xml" Then
                    ' The old Iin.xml must be deleted before extraction. If the delete fails,
                    ' nothing is extracted and recovery runs.
                    If NFil.FileDelete(NFil.GetFullPath(gr.GetBaseFolder(), "Iin.xml")) Then
                        e.Extract(gr.GetBaseFolder(), Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                        If NFil.FileExt(NFil.GetFullPath(gr.GetBaseFolder(), "Iin.xml")) = True Then
                            Dim nIInfo As IINInfo
                            nIInfo = gr.GetIinInfo

                            ' The new file is accepted only if TEL, PID and Name all match the
                            ' current install. Otherwise the zip belongs to another registration
                            ' and is rejected.
                            If nIInfo IsNot Nothing AndAlso (cIInfo.TEL = nIInfo.TEL And cIInfo.PID = nIInfo.PID And cIInfo.Name = nIInfo.Name) Then
                                ' Contact and address fields are kept from the local copy, and
                                ' only the remaining fields come from the zip. Trial is forced
                                ' off, since a license file turns the install into a full one.
                                nIInfo.Other1 = cIInfo.Other1
                                nIInfo.Other2 = cIInfo.Other2
                                nIInfo.J1 = cIInfo.J1
                                nIInfo.J2 = cIInfo.J2
                                nIInfo.Mail = cIInfo.Mail
                                nIInfo.FAX = cIInfo.FAX
                                nIInfo.Trial = False
                                nIInfo.URL = cIInfo.URL
                                nIInfo.ZIP = cIInfo.ZIP
                                If gr.SetIinInfo(nIInfo) Then
                                    MessageBox.Show("ライセンスファイルの登録が完了しました。")
                                    If IO.File.Exists(IO.Path.Combine(gr.GetBaseFolder, "BS.xml")) = False Then
                                        MessageBox.Show("引き続き各種設定を行ってください")
                                        Shell(IO.Path.Combine(gr.GetApplicationFolder, "DSet.exe"), AppWinStyle.NormalFocus)
                                    End If
                                    EndFlg = True
                                    Me.Close()
                                    ' Exit Sub here skips the failure message at the end. This is
                                    ' the only path through the loop that does.
                                    Exit Sub
                                Else
                                    MessageBox.Show("予期せぬエラーが発生しました（医院情報保存エラー）")
                                    Call LicenseRecovery()
                                End If
                            Else
                                MessageBox.Show("ライセンスファイルが正しくありません")
                                Call LicenseRecovery()
                            End If
                        Else
                            MessageBox.Show("予期せぬエラーが発生しました（解凍エラー）")
                            Call LicenseRecovery()
                        End If
                    Else
                        MessageBox.Show("予期せぬエラーが発生しました（削除エラー）")
                        Call LicenseRecovery()
                    End If
                    ' Only the first Iin.xml entry is processed.
                    Exit For
                End If
            Next
            ' A zip without Iin.xml never reaches the loop's recovery calls. The i.xml and k.xml
            ' it may have replaced are restored here.
            If z("Iin.xml") Is Nothing Then Call LicenseRecovery()
        End Using
        MessageBox.Show("ライセンスファイルの登録に失敗しました")
    End Sub
    ''' <summary>
    ''' Copies the *2.xml backups made in CheckLicense back over the live files. It must only run
    ''' after those backups exist.
    ''' </summary>
    Private Sub LicenseRecovery()
        NFil.FileCopy(NFil.GetFullPath(gr.GetBaseFolder(), "i2.xml"), NFil.GetFullPath(gr.GetBaseFolder(), "i.xml"), False)
        NFil.FileCopy(NFil.GetFullPath(gr.GetBaseFolder(), "k2.xml"), NFil.GetFullPath(gr.GetBaseFolder(), "k.xml"), False)
        NFil.FileCopy(NFil.GetFullPath(gr.GetBaseFolder(), "Iin2.xml"), NFil.GetFullPath(gr.GetBaseFolder(), "Iin.xml"), False)
    End Sub

    ''' <summary>
    ''' Shown whenever the user closes the form without completing registration, to say where it can
    ''' be reopened.
    ''' </summary>
    Private Sub FrmMain_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If EndFlg = False Then
            MessageBox.Show("この画面は、[各種設定][ライセンス登録]より開くことが出来ます。")
        End If
    End Sub

    Private Sub FrmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' A non-trial install shows a QR code of MakeUrlString on a 600x600 bitmap. A trial
        ' install gets no QR, and its code entry, print and license file buttons are disabled,
        ' leaving online registration as the only route.
        If IInfo.Trial = False Then
            Dim bc As New DotNetBarcode
            Dim myBitmap As New Bitmap(600, 600) '新しいBitmapオブジェクトを作成
            QR.Image = myBitmap
            Dim g As Graphics = Graphics.FromImage(myBitmap) 'Graphicsオブジェクトを作成
            bc.Type = DotNetBarcode.Types.QRCode
            bc.PrintCheckDigitChar = True
            bc.WriteBar(MakeUrlString(), 0, 0, myBitmap.Width, myBitmap.Height, g)
            g.Dispose()
            QR.Visible = True
        Else
            QR.Visible = False
            CmdCode.Enabled = False
            CmdPrint.Enabled = False
            CmdLicense.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Builds the registration URL shown in the QR code. k and i are Base64 and then URL-encoded,
    ''' so +, / and = survive in the query string.
    ''' </summary>
    Private Function MakeUrlString() As String
        Dim Str As String = ""
        Dim pathi As String
        Dim i() As Byte
        Dim ssk As String
        Dim pathk As String
        Dim sI As String
        Dim k() As Byte

        pathk = IO.Path.Combine(gr.GetBaseFolder(), "k.xml")
        pathi = IO.Path.Combine(gr.GetBaseFolder(), "i.xml")


        k = CType(GlobalRegistry.NXmlClass.LoadXmlClass(pathk, GetType(Byte())), Byte())
        i = CType(GlobalRegistry.NXmlClass.LoadXmlClass(pathi, GetType(Byte())), Byte())

        ssk = System.Convert.ToBase64String(k)
        sI = System.Convert.ToBase64String(i)

        Str = Str & "https://plus.cyvinex.example/regist/?"
        Str = Str & "k=" & System.Web.HttpUtility.UrlEncode(ssk) & "&"
        Str = Str & "i=" & System.Web.HttpUtility.UrlEncode(sI) & "&"
        ' PID, TEL and Name are converted from UTF-16 to UTF-8 bytes, and UrlEncode then
        ' percent-encodes those bytes. Non-ASCII names thus arrive as UTF-8 escapes.
        Str = Str & "p=" & System.Web.HttpUtility.UrlEncode(System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.UTF8, System.Text.Encoding.Unicode.GetBytes(IInfo.PID))) & "&"
        Str = Str & "t=" & System.Web.HttpUtility.UrlEncode(System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.UTF8, System.Text.Encoding.Unicode.GetBytes(IInfo.TEL))) & "&"
        Str = Str & "n=" & System.Web.HttpUtility.UrlEncode(System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.UTF8, System.Text.Encoding.Unicode.GetBytes(IInfo.Name)))

        Return Str
    End Function
    ''' <summary>
    ''' Shared by the four code boxes. Hyphens are stripped, and a box holding four characters moves
    ''' focus to the next box, t4 moving to CmdCode, so a code can be typed straight through.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As System.Object, e As System.EventArgs) Handles t1.TextChanged, t2.TextChanged, t3.TextChanged, t4.TextChanged
        Dim t As TextBox
        t = CType(sender, TextBox)
        t.Text = t.Text.Replace("-", "")
        If t.TextLength = 4 Then
            Select Case t.Name
                Case "t1"
                    t2.Focus()
                Case "t2"
                    t3.Focus()
                Case "t3"
                    t4.Focus()
                Case "t4"
                    CmdCode.Focus()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Checks a 16-digit hex code against the phone number and PID, then stores the expiry date
    ''' encoded in it.
    ''' </summary>
    Private Sub CmdCode_Click(sender As System.Object, e As System.EventArgs) Handles CmdCode.Click
        Dim codea As String = Replace(Replace(t1.Text & t2.Text & t3.Text & t4.Text, "-", ""), " ", "")

        ' Anything other than exactly 16 hex digits is rejected, so every Substring and hex Parse
        ' below has valid input.
        If codea.Length <> 16 OrElse Not codea.All(AddressOf Uri.IsHexDigit) Then
            MessageBox.Show("コードが正しくありません", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Dim code As String = codea
        Dim sb As System.Text.StringBuilder
        Dim sDate, KeyNum As String
        Dim Key2 As Integer
        Dim i2, i3 As Long
        Dim tg As System.DateTime
        Dim tg0 As DateTime
        code = Replace(code, "-", "")
        code = Replace(code, " ", "")
        tg0 = CDate("2001/01/01")
        sb = New StringBuilder()

        ' Nine scattered digits form the key number. If digit 3 is "8", the first of them is
        ' dropped, leaving eight.
        sb.Append(code.Substring(2, 1))
        sb.Append(code.Substring(14, 1))
        sb.Append(code.Substring(1, 1))
        sb.Append(code.Substring(4, 1))
        sb.Append(code.Substring(6, 1))
        sb.Append(code.Substring(13, 1))
        sb.Append(code.Substring(7, 1))
        sb.Append(code.Substring(10, 1))
        sb.Append(code.Substring(12, 1))
        KeyNum = sb.ToString()

        If (code.Substring(3, 1) = "8") Then
            KeyNum = KeyNum.Substring(1, 8)
        End If

        sb = New StringBuilder()
        ' Five digits form the day count. If digit 11 is "4", the first of them is dropped,
        ' leaving four.
        sb.Append(code.Substring(9, 1))
        sb.Append(code.Substring(5, 1))
        sb.Append(code.Substring(8, 1))
        sb.Append(code.Substring(15, 1))
        sb.Append(code.Substring(0, 1))
        sDate = sb.ToString()
        If (code.Substring(11, 1) = "4") Then
            sDate = sDate.Substring(1, 4)
        End If

        ' The day count is read as hex and added to the base date. For example, sDate 01F40 parses
        ' to 8000, so tg is 8000 days after tg0.
        Key2 = Integer.Parse(sDate, System.Globalization.NumberStyles.HexNumber)
        tg = tg0.AddDays(Key2)
        i3 = Long.Parse(KeyNum, System.Globalization.NumberStyles.HexNumber)
        Dim sss As String
        ' Hyphens, parentheses and spaces are removed, so only the last six digits of the phone
        ' number enter the check.
        sss = Replace(IInfo.TEL, "-", "")
        sss = Replace(sss, "(", "")
        sss = Replace(sss, ")", "")
        sss = Replace(sss, " ", "")
        ' The code is valid when i3 - Key2*5348 + last six phone digits equals the 10 PID
        ' characters from index 2. For example, with Key2 8000 the subtracted term is 42,784,000.
        i2 = CLng(i3 - (Key2 * 5348) + CDbl(Microsoft.VisualBasic.Right(sss, 6)))

        If i2 <> CLng(IInfo.PID.Substring(2, 10)) Then
            MessageBox.Show("このコードはご利用になれません(E=11)")
            Exit Sub
        End If
        ' Codes whose date is already past are rejected (E=21). So are codes dated before
        ' gr.GetKijyunbi (E=31).
        If tg < Today Then
            MessageBox.Show("このコードはご利用になれません(E=21)")
            Exit Sub
        End If
        If tg < gr.GetKijyunbi Then
            MessageBox.Show("このコードはご利用になれません(E=31)")
            Exit Sub
        End If
        ' The new expiry is stored only after all three checks pass. IInfo is then saved through
        ' gr, so the change lasts only if SetIinInfo succeeds.
        IInfo.YukoKigen = tg
        If gr.SetIinInfo(IInfo) = True Then
            ' GetsujiFlg selects the wording only. Both branches start DSet.exe when BS.xml is
            ' missing and close the form with EndFlg set.
            If IInfo.GetsujiFlg = True Then
                MessageBox.Show("ライセンスの確認が終了しました。")
                If IO.File.Exists(IO.Path.Combine(gr.GetBaseFolder, "BS.xml")) = False Then
                    MessageBox.Show("引き続き各種設定を行ってください")
                    Shell(IO.Path.Combine(gr.GetApplicationFolder, "DSet.exe"), AppWinStyle.NormalFocus)
                End If
                EndFlg = True
                Me.Close()
            Else
                MessageBox.Show("有効期限の延長処理が正常に終了しました。" & vbCrLf & vbCrLf & _
                                "新しい有効期限は" & IInfo.YukoKigen.ToString("yyyy/MM/dd") & "です")
                If IO.File.Exists(IO.Path.Combine(gr.GetBaseFolder, "BS.xml")) = False Then
                    MessageBox.Show("引き続き各種設定を行ってください")
                    Shell(IO.Path.Combine(gr.GetApplicationFolder, "DSet.exe"), AppWinStyle.NormalFocus)
                End If
                EndFlg = True
                Me.Close()
            End If
        Else
            MessageBox.Show("コードは有効ですが、ディスク処理に失敗しました", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
End Class
