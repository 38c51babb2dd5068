' Shows a patient search dialog driven by an on-screen half-width katakana pad. On load it reads a
' kana index cached in Master\KIndex.xml under gr.BaseFolder. It then adds an entry for each
' numeric folder not yet indexed, fetching patient data in parallel, and saves the file when the
' index grew. Each key press, Enter, sort change or All rebuilds the result buttons through
' MakeList. A single click records SelectedNo, and a double click or OK loads Kanjya through
' gr.GetKanjya and closes with DialogResult True. gr must be assigned before the window loads,
' because Kana_Loaded reads gr.BaseFolder at once.
#Region "Imports"

Imports System.Data
Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks
Imports BaseSetting
Imports Microsoft.Win32
Imports System.Xml
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Media
Imports System.Windows.Input
Imports ThoughtWorks.QRCode.Codec
Imports O2S.Components.PDF4NET
Imports MakeImage
#End Region


Public Class Kana
#Region "Class"
#End Region

#Region "Param"
    Property Kanjya As KanjyaItem
    Property BS As BaseSettingInfo
    Property gr As GlobalRegistry
    Dim Li As List(Of KanaItem)
    Private SelectedNo As String = ""
    Dim OldB As Button
#End Region

#Region "Window"
#Region "Initialize"
    ''' <summary>
    ''' Reads the GAIJI registry value and, when it names an existing file called EUDC.TTE, sets
    ''' GlobalFont and GlobalFont2 to Meiryo followed by that font, so characters Meiryo lacks fall
    ''' back to the end-user defined font. Any exception, such as denied registry access, is
    ''' swallowed and the XAML default fonts stay in place.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()   ' この呼び出しは必要です。
        Try
            Dim path As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
            Dim pl, pl2 As New List(Of String)
            Using sk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Cyvinex\DE")
                If (Not sk Is Nothing) Then
                    'レジストリー読込
                    Dim gaiji = CStr(sk.GetValue("GAIJI", ""))
                    If gaiji <> "" Then
                        If System.IO.File.Exists(gaiji) Then
                            If System.IO.Path.GetFileName(gaiji) = "EUDC.TTE" Then
                                ' FontFamily accepts the "folder/#FamilyName" form, so
                                ' C:\Windows\Fonts\EUDC.TTE becomes C:/Windows/Fonts/#EUDC.
                                Dim f = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(gaiji), "#EUDC")
                                f = f.Replace("\", "/")
                                pl.Add("Meiryo")
                                pl2.Add("Meiryo")
                                pl.Add(f)
                                pl2.Add(f)
                                Resources("GlobalFont") = New FontFamily(String.Join(",", pl.ToArray))
                                Resources("GlobalFont2") = New FontFamily(String.Join(",", pl.ToArray))
                            End If
                        End If
                    End If
                End If
            End Using
        Catch ex As Exception
        End Try

    End Sub
#End Region
#Region "Load"

    ''' <summary>
    ''' Builds Li before the first MakeList: a cached index plus patients found in folders that the
    ''' cache does not list yet.
    ''' </summary>
    Private Sub Kana_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim di As New System.IO.DirectoryInfo(gr.BaseFolder)
        Dim flgNo As New List(Of String)
        'FILE存在確認
        Dim fi2 As New System.IO.FileInfo(System.IO.Path.Combine(gr.BaseFolder, "Master\KIndex.xml"))
        If fi2.Exists Then
            ' The cache counts only if it was written after midnight today; a file written
            ' yesterday at 23:00 is ignored, Li starts empty and every numeric folder is looked up
            ' again.
            If fi2.LastWriteTime > Today Then
                Li = GlobalRegistry.NXmlClass.LoadXmlClass(fi2.FullName, GetType(List(Of KanaItem)))
            Else
                Li = New List(Of KanaItem)()
            End If
        Else
            Li = New List(Of KanaItem)()
        End If
        ' Keeps the starting count so the file is rewritten only when new entries were found.
        Dim soCount = Li.Count
        'ファイル分析
        Dim stX As New List(Of String)
        For Each s In Li
            stX.Add(s.No)
        Next
        Dim di2() As DirectoryInfo = di.GetDirectories
        For Each s In di2
            ' Only folders whose names are numbers count as patient folders, and numbers already
            ' in the cache are skipped.
            If IsNumeric(s.Name) Then
                If stX.IndexOf(s.Name) = -1 Then
                    flgNo.Add(s.Name)
                End If
            End If
        Next
        ' The gr lookups run concurrently, so Li is shared across threads and every Add is taken
        ' under SyncLock. The resulting order of Li is not fixed, which is harmless because
        ' MakeList always sorts.
        Parallel.ForEach(flgNo, Sub(ss)
                                                    ' A folder is indexed only when gr.GetPatientNo
                                                    ' returns its name unchanged and the record has both
                                                    ' a chart number and a name.
                                                    If ss = gr.GetPatientNo(ss) Then
                                                        Dim Ki = gr.GetKanjya(ss, True)
                                                        If Ki.KaruteNo <> "" And Ki.KanjyaMei <> "" Then
                                                            ' Furigana is converted to half-width katakana with
                                                            ' spaces removed, matching what the pad types. For
                                                            ' example, ヤマダ タロウ becomes ﾔﾏﾀﾞﾀﾛｳ, where the voiced
                                                            ' mark is a separate character as the ﾞ key appends
                                                            ' it.
                                                            Dim kk As New KanaItem(Ki.KaruteNo, Replace(StrConv(Ki.Furigana, VbStrConv.Narrow Or VbStrConv.Katakana, 0), " ", ""), Ki.KanjyaMei)
                                                            SyncLock Li
                                                                Li.Add(kk)
                                                            End SyncLock
                                                        End If
                                                    End If
                                                End Sub)
        ' Saves only after growth, so an unchanged cache keeps its old write time and is rebuilt
        ' from scratch on the next day.
        If Li.Count > soCount Then
            GlobalRegistry.NXmlClass.SaveXmlClass(fi2.FullName, Li, GetType(List(Of KanaItem)), False, Nothing)
        End If
        MakeList()
        tKarute.Focus()
    End Sub

#End Region
#End Region

#Region "Click"

#End Region
    ''' <summary>
    ''' Button names encode the pad layout: the leading digits give the kana row (1 for ｱ up to 10
    ''' for ﾜ) and the last digit gives the position in the row. B111, B113, B114 and B115 are edit
    ''' keys. Every press ends in MakeList, so the list narrows as the reading grows.
    ''' </summary>
    Private Sub B103_Click(sender As Object, e As RoutedEventArgs) Handles B101.Click, B102.Click, B103.Click, B104.Click, B105.Click, B91.Click, B92.Click, B93.Click, B94.Click, B95.Click, B81.Click, B83.Click, B85.Click, B71.Click, B72.Click, B73.Click, B74.Click, B75.Click, B61.Click, B62.Click, B63.Click, B64.Click, B65.Click, B51.Click, B52.Click, B53.Click, B54.Click, B55.Click, B41.Click, B42.Click, B43.Click, B44.Click, B45.Click, B31.Click, B32.Click, B33.Click, B34.Click, B35.Click, B21.Click, B22.Click, B23.Click, B24.Click, B25.Click, B11.Click, B12.Click, B13.Click, B14.Click, B15.Click, B111.Click, B113.Click, B114.Click, B115.Click
        Select Case CType(sender, Button).Name
            Case "B11"
                tKarute.Text = tKarute.Text & "ｱ"
            Case "B12"
                tKarute.Text = tKarute.Text & "ｲ"
            Case "B13"
                tKarute.Text = tKarute.Text & "ｳ"
            Case "B14"
                tKarute.Text = tKarute.Text & "ｴ"
            Case "B15"
                tKarute.Text = tKarute.Text & "ｵ"
            Case "B21"
                tKarute.Text = tKarute.Text & "ｶ"
            Case "B22"
                tKarute.Text = tKarute.Text & "ｷ"
            Case "B23"
                tKarute.Text = tKarute.Text & "ｸ"
            Case "B24"
                tKarute.Text = tKarute.Text & "ｹ"
            Case "B25"
                tKarute.Text = tKarute.Text & "ｺ"
            Case "B31"
                tKarute.Text = tKarute.Text & "ｻ"
            Case "B32"
                tKarute.Text = tKarute.Text & "ｼ"
            Case "B33"
                tKarute.Text = tKarute.Text & "ｽ"
            Case "B34"
                tKarute.Text = tKarute.Text & "ｾ"
            Case "B35"
                tKarute.Text = tKarute.Text & "ｿ"
            Case "B41"
                tKarute.Text = tKarute.Text & "ﾀ"
            Case "B42"
                tKarute.Text = tKarute.Text & "ﾁ"
            Case "B43"
                tKarute.Text = tKarute.Text & "ﾂ"
            Case "B44"
                tKarute.Text = tKarute.Text & "ﾃ"
            Case "B45"
                tKarute.Text = tKarute.Text & "ﾄ"
            Case "B51"
                tKarute.Text = tKarute.Text & "ﾅ"
            Case "B52"
                tKarute.Text = tKarute.Text & "ﾆ"
            Case "B53"
                tKarute.Text = tKarute.Text & "ﾇ"
            Case "B54"
                tKarute.Text = tKarute.Text & "ﾈ"
            Case "B55"
                tKarute.Text = tKarute.Text & "ﾉ"
            Case "B61"
                tKarute.Text = tKarute.Text & "ﾊ"
            Case "B62"
                tKarute.Text = tKarute.Text & "ﾋ"
            Case "B63"
                tKarute.Text = tKarute.Text & "ﾌ"
            Case "B64"
                tKarute.Text = tKarute.Text & "ﾍ"
            Case "B65"
                tKarute.Text = tKarute.Text & "ﾎ"
            Case "B71"
                tKarute.Text = tKarute.Text & "ﾏ"
            Case "B72"
                tKarute.Text = tKarute.Text & "ﾐ"
            Case "B73"
                tKarute.Text = tKarute.Text & "ﾑ"
            Case "B74"
                tKarute.Text = tKarute.Text & "ﾒ"
            Case "B75"
                tKarute.Text = tKarute.Text & "ﾓ"
            Case "B81"
                tKarute.Text = tKarute.Text & "ﾔ"
            Case "B82"
                tKarute.Text = tKarute.Text & ""
            Case "B83"
                tKarute.Text = tKarute.Text & "ﾕ"
            Case "B84"
                tKarute.Text = tKarute.Text & ""
            Case "B85"
                tKarute.Text = tKarute.Text & "ﾖ"
            Case "B91"
                tKarute.Text = tKarute.Text & "ﾗ"
            Case "B92"
                tKarute.Text = tKarute.Text & "ﾘ"
            Case "B93"
                tKarute.Text = tKarute.Text & "ﾙ"
            Case "B94"
                tKarute.Text = tKarute.Text & "ﾚ"
            Case "B95"
                tKarute.Text = tKarute.Text & "ﾛ"
            Case "B101"
                tKarute.Text = tKarute.Text & "ﾜ"
            Case "B102"
                tKarute.Text = tKarute.Text & ""
            Case "B103"
                tKarute.Text = tKarute.Text & "ｦ"
            Case "B104"
                tKarute.Text = tKarute.Text & ""
            Case "B105"
                tKarute.Text = tKarute.Text & "ﾝ"
            Case "B111"
                '<
                If tKarute.Text.Length > 0 Then
                    tKarute.Text = tKarute.Text.Substring(0, tKarute.Text.Length - 1)
                End If
            Case "B112"
                tKarute.Text = tKarute.Text & "_"
            Case "B113"
                '"
                Select Case Right(tKarute.Text, 1)
                    Case "ｱ"
                        tKarute.Text = tKarute.Text.Substring(0, tKarute.Text.Length - 1) & "ｧ"
                    Case "ｲ"
                        tKarute.Text = tKarute.Text.Substring(0, tKarute.Text.Length - 1) & "ｨ"
                    Case "ｳ"
                        tKarute.Text = tKarute.Text.Substring(0, tKarute.Text.Length - 1) & "ｩ"
                    Case "ｴ"
                        tKarute.Text = tKarute.Text.Substring(0, tKarute.Text.Length - 1) & "ｪ"
                    Case "ｵ"
                        tKarute.Text = tKarute.Text.Substring(0, tKarute.Text.Length - 1) & "ｫ"
                    Case "ﾔ"
                        tKarute.Text = tKarute.Text.Substring(0, tKarute.Text.Length - 1) & "ｬ"
                    Case "ﾕ"
                        tKarute.Text = tKarute.Text.Substring(0, tKarute.Text.Length - 1) & "ｭ"
                    Case "ﾖ"
                        tKarute.Text = tKarute.Text.Substring(0, tKarute.Text.Length - 1) & "ｮ"
                    Case "ﾂ"
                        tKarute.Text = tKarute.Text.Substring(0, tKarute.Text.Length - 1) & "ｯ"
                End Select
            Case "B114"
                ' Voiced and semi-voiced marks are appended as separate characters, so typing ｶ
                ' and then ﾞ gives ｶﾞ, the same two characters that StrConv produces in the stored
                ' Kana.
                tKarute.Text = tKarute.Text & "ﾞ"
            Case "B115"
                tKarute.Text = tKarute.Text & "ﾟ"
        End Select
        MakeList()
    End Sub


    ''' <summary>The sort order buttons list the same search again in the new order.</summary>
    Private Sub RbKana_Checked(sender As Object, e As RoutedEventArgs) Handles RbKana.Checked, RbNo.Checked
        ' The IsLoaded check keeps this from running while the XAML sets the initial check, before
        ' Kana_Loaded has built Li.
        If IsLoaded Then MakeList()
    End Sub

    ''' <summary>
    ''' Rebuilds sp from Li and clears any selection. With empty text and AllFlg False, the list is
    ''' left empty. AllFlg lists every entry regardless of the typed text.
    ''' </summary>
    Private Sub MakeList(Optional ByVal AllFlg As Boolean = False)
        sp.Children.Clear()
        SelectedNo = ""
        tS.Text = ""

        Dim kX As List(Of KanaItem)
        If tKarute.Text <> "" Or AllFlg Then
            If AllFlg Then
                If RbKana.IsChecked = True Then
                    kX = (From c As KanaItem In Li Order By c.Kana Select c).ToList
                Else
                    kX = (From c As KanaItem In Li Order By c.NoInt Select c).ToList
                End If
            Else
                Try
                If RbKana.IsChecked = True Then
                    ' The VB Like operator plus a trailing "*" makes this a prefix match, so ｶﾞ
                    ' finds ｶﾞｸ…. Characters such as ?, # or [ in the text act as wildcards, and
                    ' an unclosed [ raises the ArgumentException caught below.
                    kX = (From c As KanaItem In Li Where c.Kana Like Replace(tKarute.Text, "_", " ") & "*" Order By c.Kana Select c).ToList
                Else
                    kX = (From c As KanaItem In Li Where c.Kana Like Replace(tKarute.Text, "_", " ") & "*" Order By c.NoInt Select c).ToList
                End If
                Catch ex As ArgumentException
                    ' An incomplete pattern matches nothing.
                    kX = New List(Of KanaItem)()
                End Try
            End If

            For Each c In kX
                ' Tag carries No for BTN_Click to read back. PadLeft(10) right-aligns chart
                ' numbers of up to ten characters so the names line up.
                Dim ntf = New TextBlock With {.Text = "　" & c.No.PadLeft(10) & "    " & c.Name, .VerticalAlignment = VerticalAlignment.Center, .Tag = c.No}
                ntf.FontFamily = CType(FindResource("ResultFont"), FontFamily)
                ntf.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333"))
                ntf.FontSize = 14
                ntf.Margin = New Thickness(12, 0, 0, 0)
                Dim b As New Button With {.Height = 40, .Template = CType(FindResource("LstTemplate"), ControlTemplate), .Content = ntf}
                ' Handlers are attached to fresh buttons on each rebuild; the previous buttons
                ' leave sp through Children.Clear.
                AddHandler b.Click, AddressOf BTN_Click
                AddHandler b.MouseDoubleClick, AddressOf BTN_DClick
                sp.Children.Add(b)
            Next

        End If
        If sp.Children.Count > 0 Then
            tS.Text = "検索結果：" & CType(sp.Children.Count, String) & "件"
        Else
            tS.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The clicks of a double click raise BTN_Click first, so SelectedNo is already set to this row
    ''' when this runs.
    ''' </summary>
    Private Sub BTN_DClick(sender As Object, e As RoutedEventArgs)
        If SelectedNo <> "" Then
            Kanjya = gr.GetKanjya(SelectedNo, False)
            Me.DialogResult = True
        End If
    End Sub

    ''' <summary>
    ''' Restores the previous row's colours and highlights this one. The row background is the
    ''' Border named B inside LstTemplate, so the template must keep that name or the CType will
    ''' fail on Nothing.
    ''' </summary>
    Private Sub BTN_Click(sender As Object, e As RoutedEventArgs)
        Dim b As Button = CType(sender, Button)
        If OldB IsNot Nothing Then
            CType(OldB.Template.FindName("B", OldB), Border).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#F9F9ED"))
            CType(OldB.Content, TextBlock).Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#333"))
        End If
        CType(b.Template.FindName("B", b), Border).Background = New SolidColorBrush(ColorConverter.ConvertFromString("#5593D7"))
        CType(b.Content, TextBlock).Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#FFF"))
        SelectedNo = CType(CType(b.Content, TextBlock).Tag, String)
        OldB = b
    End Sub
    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles CmdOK.Click
        ' With nothing selected, OK does nothing and the dialog stays open.
        If SelectedNo <> "" Then
            Kanjya = gr.GetKanjya(SelectedNo, False)
            Me.DialogResult = True
        End If

    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles CmdCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub CmdClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdClear.Click
        tKarute.Text = ""
        sp.Children.Clear()
        SelectedNo = ""
        tS.Text = ""
    End Sub

    ''' <summary>
    ''' Lists every cached patient in the chosen order, ignoring the typed reading.
    ''' </summary>
    Private Sub CmdAll_Click(sender As Object, e As RoutedEventArgs) Handles CmdAll.Click
        MakeList(True)
    End Sub

    Private Sub tKarute_KeyDown(sender As Object, e As KeyEventArgs) Handles tKarute.KeyDown
        If e.Key = Key.Enter Then
            MakeList()
        End If
    End Sub

    Private Class DName
#Region "Param"
        Property Full As String
        Property Name As String
#End Region
#Region "Init"
        Sub New(ByVal Full As String, ByVal Name As String)
            Me.Full = Full
            Me.Name = Name
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' One index entry, serialized to KIndex.xml with every property as an XML attribute.
    ''' </summary>
    Class KanaItem
        <Xml.Serialization.XmlAttribute()>
        Public Property No As String
        <Xml.Serialization.XmlAttribute()>
        Public Property NoInt As Long
        <Xml.Serialization.XmlAttribute()>
        Public Property Kana As String
        <Xml.Serialization.XmlAttribute()>
        Public Property Name As String
        ''' <summary>
        ''' Long.TryParse writes straight into the backing field, and a non-numeric ID leaves NoInt
        ''' at 0, so such entries sort first by number. For example, "00123" gives 123, so number
        ''' order puts 9 before 10, which string order would not.
        ''' </summary>
        Public Sub New(ByVal ID As String, ByVal Furigana As String, ByVal Kanji As String)
            No = ID
            Kana = Furigana
            Name = Kanji
            Long.TryParse(ID, _NoInt)
        End Sub
        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor to rebuild the list in
        ''' LoadXmlClass.
        ''' </summary>
        Public Sub New()
        End Sub
    End Class

End Class
