' Draws a patient's periodontal exam history as a chart. Plaque and pocket exam records are loaded
' from the patient's Clinical folder when the window loads, unless the caller has already supplied
' them. SetData merges their exam dates into one axis and fills gaps with the last known value.
' The period radio buttons and the max and language combos all redraw through SetData, and their
' choices are written to the registry on close and read back in the constructor. The chart can be
' printed through a PDF preview dialog or stored as a JPEG with an XML description in the
' patient's DE folder.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports C1.WPF
Imports C1.WPF.C1Chart
Imports System.ComponentModel
Imports O2S.Components.PDF4NET.Graphics.Fonts

Imports O2S.Components.PDF4NET
Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Shapes
Imports System.IO

Public Class WinChart


    ''' <summary>
    ''' True while the constructor sets the initial control values, so their change handlers skip
    ''' SetData; at that point PlaqueList and PocketList are still Nothing and SetData would fail on
    ''' them.
    ''' </summary>
    Private _NotAction As Boolean   'アクションを起こしていません

    ''' <summary>
    ''' gr and KI must be set before the window loads, because Loaded, CmdPic and CmdPrint use them
    ''' to find the patient's folders.
    ''' </summary>
    Public Property gr As GlobalRegistry

    Public Property BS As BaseSettingInfo

    Public Property UI As UIHelper


    ''' <summary>
    ''' When left as Nothing by the caller, this list and PocketList are filled from XML files in
    ''' Loaded.
    ''' </summary>
    Public Property PlaqueList As List(Of PlaqueItem)

    Public Property PocketList As List(Of PocketItem)

    Public Property KI As KanjyaItem

    ''' <summary>
    ''' Rebuilt on every SetData call; it holds the dates that become the chart's x-axis labels.
    ''' </summary>
    Public Property DateList As New List(Of DateTime)

    Public Property PamMode As Boolean = False  'パムモード

    ''' <summary>
    ''' This flag and PDFXMLName tell the caller whether an image or PDF was stored, and under which
    ''' description file.
    ''' </summary>
    Public Property PDFSaveFlg As Boolean = False

    Public Property PDFXMLName As String = ""

    ''' <summary>
    ''' Builds five parallel value lists, one entry per date in DateList, so every series has
    ''' exactly as many points as there are axis labels.
    ''' </summary>
    Public Sub SetData()

        Dim SC As New List(Of Integer)
        Dim nSC As New List(Of Integer)
        Dim Plaque As New List(Of Integer)
        Dim Bop As New List(Of Integer)
        Dim Pisa As New List(Of Integer)

        ' Index 4 is listed as "100％" but sets the maximum to 110; an out-of-range index leaves
        ' the axis maximum unchanged.
        Select Case CmbMax.SelectedIndex
            Case 0
                ScoreY.Max = 20
            Case 1
                ScoreY.Max = 40
            Case 2
                ScoreY.Max = 60
            Case 3
                ScoreY.Max = 80
            Case 4
                ScoreY.Max = 110
        End Select
        Select Case CmbPISA.SelectedIndex
            Case 0
                PisaY.Max = 100
            Case 1
                PisaY.Max = 500
            Case 2
                PisaY.Max = 1000
            Case 3
                PisaY.Max = 5000
        End Select

        ' Plaque exams flagged NotGraphFlg contribute no date; every pocket exam does.
        DateList.Clear()


        For Each p In PlaqueList.Where(Function(c) Not c.NotGraphFlg)

            DateList.Add(p.Kensabi)

        Next

        For Each p In PocketList

            DateList.Add(p.Kensabi)

        Next
        ' Distinct removes only exact DateTime duplicates, so one date may carry both a plaque and
        ' a pocket exam.
        DateList = DateList.Distinct.ToList

        ' kikan is a negative number of years to look back, or 0 for the whole history.
        Dim kikan As Integer
        If RbAll.IsChecked Then
            kikan = 0

        ElseIf Rb10.IsChecked Then
            kikan = -10

        ElseIf Rb5.IsChecked Then
            kikan = -5

        ElseIf Rb3.IsChecked Then
            kikan = -3

        Else
            kikan = -1

        End If
        Dim DL2 As New List(Of DateTime)
        If kikan < 0 Then
            Dim sd As DateTime = DateAdd(DateInterval.Year, kikan, Today)

            ' For example, with the 5-year button checked, only exams on or after the same
            ' calendar day five years ago remain, sorted by date.
            DateList = (From c In DateList Where c.Date >= sd Order By c.Date Select c).ToList

        Else

            DateList.Sort()

        End If


        ' Flg1 and Flg2 record the first index that has a real pocket or plaque exam; -1 means
        ' none was found.
        Dim Flg1 As Integer = -1
        Dim Flg2 As Integer = -1
        For i = 0 To DateList.Count - 1

            ' Matching is by exact DateTime equality; if two pocket exams share a date, only the
            ' first in PocketList is used.
            Dim di As PocketItem = PocketList.Where(Function(c) c.Kensabi = DateList(i)).FirstOrDefault

            If di IsNot Nothing Then

                ' An OnlyB exam supplies only the bleeding value; the other three repeat the
                ' previous point, or 0 at index 0. It still counts as the first pocket exam for
                ' Flg1.
                If di.OnlyB Then
                    Bop.Add(di.BOP)
                    If i = 0 Then
                        nSC.Add(0)
                        SC.Add(0)
                        Pisa.Add(0)
                    Else
                        nSC.Add(nSC(i - 1))
                        SC.Add(SC(i - 1))
                        Pisa.Add(Pisa(i - 1))
                    End If
                Else
                    nSC.Add(di.PI4)
                    SC.Add(di.PI6)
                    Bop.Add(di.BOP)
                    Pisa.Add(di.PISA)
                End If


                If Flg1 = -1 Then
                    Flg1 = i
                End If
            Else
                ' Dates without a pocket exam repeat the previous values so the lines stay flat
                ' between exams instead of dropping to zero.
                If i = 0 Then
                    nSC.Add(0)
                    SC.Add(0)
                    Bop.Add(0)
                    Pisa.Add(0)
                Else
                    nSC.Add(nSC(i - 1))
                    SC.Add(SC(i - 1))
                    Bop.Add(Bop(i - 1))
                    Pisa.Add(Pisa(i - 1))
                End If
            End If

            ' Same carry-forward for plaque: with dates d0, d1, d2 and plaque exams only on d0 and
            ' d2, Plaque becomes p0, p0, p2.
            Dim pi As PlaqueItem = PlaqueList.Where(Function(c) c.Kensabi = DateList(i) And Not c.NotGraphFlg).FirstOrDefault
            If pi IsNot Nothing Then
                Plaque.Add(pi.Pcr)
                If Flg2 = -1 Then
                    Flg2 = i
                End If

            Else
                If i = 0 Then
                    Plaque.Add(0)

                Else
                    Plaque.Add(Plaque(i - 1))

                End If
            End If
        Next

        ' Leading points before the first plaque exam start as 0; this copies the first real value
        ' back over them. Example: if the first plaque exam is at index 2, Plaque(0) and Plaque(1)
        ' become Plaque(2).
        If Flg2 > 0 Then
            For j = 0 To Flg2 - 1
                Plaque(j) = Plaque(Flg2)
            Next

        End If
        ' The same leading fill for pocket, bleeding and PISA values; a first exam at index 0
        ' needs none, and -1 means no pocket exam at all.
        If Flg1 > 0 Then
            For j = 0 To Flg1 - 1
                nSC(j) = nSC(Flg1)
                SC(j) = SC(Flg1)
                Bop(j) = Bop(Flg1)
                Pisa(j) = Pisa(Flg1)
            Next
        End If

        ' Old series are removed before new ones are added, so repeated calls never stack
        ' duplicate lines.
        C1C.Data.Children.Clear()


        Dim La As New List(Of String)
        For Each obj As DateTime In DateList

            ' Each date becomes its label string through the implicit DateTime-to-String
            ' conversion.
            La.Add(obj)
        Next

        Dim ds1 As New DataSeries
        Dim ds2 As New DataSeries
        Dim ds3 As New DataSeries
        Dim ds4 As New DataSeries
        Dim ds5 As New DataSeries
        ' Index 1 selects Japanese labels and axis titles; any other index uses English.
        If CmbLang.SelectedIndex = 1 Then

            ds1.Label = "ﾌﾟﾗｰｸｽｺｱ"
            ds2.Label = "ﾎﾟｹｯﾄ 4-5mmの比率"
            ds3.Label = "ﾎﾟｹｯﾄ 6mm以上の比率"
            ds4.Label = "出血率"
            ds5.Label = "歯周組織の炎症面積"
            DirectCast(ScoreY.Title, TextBlock).Text = "スコア(%)"
            DirectCast(PisaY.Title, TextBlock).Text = "炎症面積(㎟)"
        Else
            ds1.Label = "Plaque Score"
            ds2.Label = "Probing Index 4-5mm"
            ds3.Label = "Probing Index 6mm"
            ds4.Label = "Bleeding On Probing"
            ds5.Label = "PISA"
            DirectCast(ScoreY.Title, TextBlock).Text = "Score(%)"
            DirectCast(PisaY.Title, TextBlock).Text = "PISA(㎟)"
        End If
        ' The three percentage series share ScoreY, while PISA in square millimetres gets its own
        ' axis.
        ds2.AxisY = "ScoreY"
        ds3.AxisY = "ScoreY"
        ds4.AxisY = "ScoreY"


        ds2.ValuesSource = nSC.ToArray
        ds3.ValuesSource = SC.ToArray
        ds4.ValuesSource = Bop.ToArray

        C1C.Data.ItemNames = La
        C1C.Data.Children.Add(ds2)
        C1C.Data.Children.Add(ds3)
        C1C.Data.Children.Add(ds4)


        ' In PamMode only the pocket and bleeding series are drawn; PISA and plaque are left out.
        If PamMode = False Then
            ds5.AxisY = "PisaY"
            ds5.ValuesSource = Pisa.ToArray
            C1C.Data.Children.Add(ds5)
            ds1.AxisY = "ScoreY"
            ds1.ValuesSource = Plaque.ToArray
            C1C.Data.Children.Add(ds1)

        End If

    End Sub


    ''' <summary>
    ''' Saves the period as 0 to 4 in the same order the constructor reads it back: All, 10, 5, 3, 1
    ''' years.
    ''' </summary>
    Private Sub WinChart_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        If RbAll.IsChecked Then
            Functions.SetRegData("CHART_KIKAN", 0, Microsoft.Win32.RegistryValueKind.DWord)

        ElseIf Rb10.IsChecked Then
            Functions.SetRegData("CHART_KIKAN", 1, Microsoft.Win32.RegistryValueKind.DWord)

        ElseIf Rb3.IsChecked Then
            Functions.SetRegData("CHART_KIKAN", 3, Microsoft.Win32.RegistryValueKind.DWord)

        ElseIf Rb5.IsChecked Then
            Functions.SetRegData("CHART_KIKAN", 2, Microsoft.Win32.RegistryValueKind.DWord)

        ElseIf Rb1.IsChecked Then
            Functions.SetRegData("CHART_KIKAN", 4, Microsoft.Win32.RegistryValueKind.DWord)

        End If
        ' The combo choices are stored as their selected index, not as the axis value.
        Functions.SetRegData("CHART_MAX", CmbMax.SelectedIndex, Microsoft.Win32.RegistryValueKind.DWord)
        Functions.SetRegData("CHART_LANG", CmbLang.SelectedIndex, Microsoft.Win32.RegistryValueKind.DWord)
        Functions.SetRegData("CHART_PISA_MAX", CmbPISA.SelectedIndex, Microsoft.Win32.RegistryValueKind.DWord)
    End Sub

    ''' <summary>
    ''' Restores the saved settings with _NotAction raised, so the SelectedIndex and IsChecked
    ''' changes below do not trigger SetData before any data exists. Defaults are the whole period,
    ''' max index 4, language index 0 and PISA index 1.
    ''' </summary>
    Public Sub New()

        ' この呼び出しはデザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        _NotAction = True
        Select Case Functions.GetRegData("CHART_KIKAN", 0)
            Case 0
                RbAll.IsChecked = True
            Case 1
                Rb10.IsChecked = True
            Case 2
                Rb5.IsChecked = True
            Case 3
                Rb3.IsChecked = True
            Case 4
                Rb1.IsChecked = True

        End Select
        CmbMax.Items.Add("20％")
        CmbMax.Items.Add("40％")
        CmbMax.Items.Add("60％")
        CmbMax.Items.Add("80％")
        CmbMax.Items.Add("100％")
        ' Items must be added before SelectedIndex is set, or the saved index would have nothing
        ' to select.
        CmbMax.SelectedIndex = CInt(Functions.GetRegData("CHART_MAX", 4))
        CmbLang.SelectedIndex = CInt(Functions.GetRegData("CHART_LANG", 0))

        CmbPISA.Items.Add("100㎟")
        CmbPISA.Items.Add("500㎟")
        CmbPISA.Items.Add("1000㎟")
        CmbPISA.Items.Add("5000㎟")

        CmbPISA.SelectedIndex = CInt(Functions.GetRegData("CHART_PISA_MAX", 1))

        ' Grid lines come only from the score axis; the PISA axis draws none of its own.
        Me.PisaY.MajorGridStroke = Nothing
        Me.PisaY.MinorGridStroke = Nothing
        Me.PisaY.MajorGridStrokeThickness = 0
        Me.PisaY.MinorGridStrokeThickness = 0

        Dim list As SolidColorBrush() = New SolidColorBrush() {
            New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFC926"), Color)),
            New SolidColorBrush(CType(ColorConverter.ConvertFromString("#73B9FF"), Color)),
            New SolidColorBrush(CType(ColorConverter.ConvertFromString("#6DD900"), Color)),
            New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FF7373"), Color)),
            New SolidColorBrush(CType(ColorConverter.ConvertFromString("#246579"), Color))
        }
        Me.C1C.CustomPalette = list



        ' From here on, control changes redraw the chart.
        _NotAction = False

    End Sub

    Private Sub Rb_Checked(sender As Object, e As RoutedEventArgs) Handles RbAll.Checked, Rb10.Checked, Rb5.Checked, Rb3.Checked, Rb1.Checked
        If _NotAction Then Exit Sub
        ' Redraws only for the button that became checked.
        If DirectCast(sender, RadioButton).IsChecked Then
            SetData()

        End If
    End Sub

    Private Sub CmdClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdClose.Click

        Me.Close()
    End Sub

    ''' <summary>
    ''' One handler serves both the score and PISA maximum combos.
    ''' </summary>
    Private Sub CmbMax_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CmbMax.SelectionChanged, CmbPISA.SelectionChanged
        If _NotAction Then Exit Sub
        SetData()

    End Sub

    ''' <summary>
    ''' PamMode hides the PISA axis, its combo and label, and the picture-save button, matching the
    ''' series SetData leaves out.
    ''' </summary>
    Private Sub WinChart_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Me.PamMode Then
            Me.PisaY.Visible = False
            Me.CmbPISA.Visibility = Visibility.Collapsed
            Me.TBPisa.Visibility = Visibility.Collapsed
            Me.CmdPic.Visibility = Visibility.Collapsed
        End If

        If PlaqueList Is Nothing Then
            Me.PlaqueList = New List(Of PlaqueItem)

            ' Exam files live in the Clinical subfolder of the patient folder; if it does not
            ' exist the list simply stays empty.
            Dim ClinicalPath As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical"))
            If ClinicalPath.Exists Then
                For Each SelFile As FileInfo In ClinicalPath.GetFiles("PLAQUE*.xml")

                    ' Files that LoadXmlClass returns as Nothing are skipped rather than stopping
                    ' the load.
                    Dim Exam As PlaqueItem = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(SelFile.FullName, GetType(PlaqueItem)), PlaqueItem)
                    If Exam IsNot Nothing Then
                        Me.PlaqueList.Add(Exam)
                    End If

                Next
            End If
        End If
        If PocketList Is Nothing Then
            Me.PocketList = New List(Of PocketItem)
            Dim ClinicalPath As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "Clinical"))
            If ClinicalPath.Exists Then
                For Each SelFile As FileInfo In ClinicalPath.GetFiles("POCKET*.xml")

                    Dim Exam As PocketItem = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(SelFile.FullName, GetType(PocketItem)), PocketItem)
                    If Exam IsNot Nothing Then
                        ' CalcPocket is applied to each pocket exam, with the patient and base
                        ' settings, before it is added to the list SetData reads.
                        PPFunction.CalcPocket(Exam, KI, BS)
                        Me.PocketList.Add(Exam)
                    End If

                Next
            End If

        End If


        ' SetData runs once here, after both lists are guaranteed to be non-Nothing.
        SetData()
    End Sub

    Private Sub CmdPrint_Click(sender As Object, e As RoutedEventArgs) Handles CmdPrint.Click
        Try


            ' The PNG and PDF share one timestamp-based name, differing only by extension.
            Dim imgfn As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Tatsujin6\Image", Now.ToString("yyyyMMddHHmmss") & ".png")
            Dim pdffn As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Tatsujin6\Image", Now.ToString("yyyyMMddHHmmss") & ".pdf")   '保存パスを設定

            Dim pp As String = Path.GetDirectoryName(pdffn)             '保存パスのフォルダパスを取得
            ' A failed folder creation is only reported; the later File.Create then throws and the
            ' outer handler shows the PDF failure message.
            If Not NFol.FolderExt(pp) Then
                Try
                    Directory.CreateDirectory(pp)
                Catch ex As Exception
                    MessageBox.Show(ex.Message.ToString)
                End Try
            End If


            ' Builds a single landscape A4 page and places the exported chart image on it.
            Using objPDFDocument As New PDFDocument
                objPDFDocument.SerialNumber = "YOUR-PDF4NET-SERIAL-NUMBER"
                ' Add a page to the document.
                Dim objPDFPage As New PDFPage
                objPDFPage.Size = PDFPageSize.A4
                objPDFPage.Orientation = PDFPageOrientation.Landscape
                objPDFDocument.Pages.Add(objPDFPage)
                Dim FormatOption As PDFTextFormatOptions = New PDFTextFormatOptions()
                FormatOption.BreakLongWords = True
                Dim canv As PDFCanvas = objPDFPage.Canvas

                Using stream = IO.File.Create(imgfn)
                    C1.WPF.C1Chart.Extended.Export.SaveImage(C1C, stream, C1.WPF.C1Chart.Extended.ImageFormat.Png)

                End Using
                Dim objImage As New PDFImage(imgfn)
                ' The image is drawn at offset 10,10 with size 820 by 570, which fits inside a
                ' landscape A4 page of 842 by 595 points.
                canv.DrawImage(objImage, 10, 10, 820, 570, 0, 3)

                objPDFDocument.Save(pdffn)
                ' The preview dialog gets the patient, settings and clinic info, and loads the PDF
                ' that was just saved.
                Dim WD As New WinChartPrint
                WD.KI = KI
                WD.gr = gr
                WD.BS = BS
                WD.UI = UI
                WD.IInfo = gr.GetIinInfo()

                WD.PdfV.LoadFile(pdffn)
                WD.ShowDialog()
                ' After the modal dialog closes, its save result becomes this window's result for
                ' the caller.
                PDFSaveFlg = WD.ImageSaveFlg
                PDFXMLName = WD.XMLFileName


            End Using


        Catch ex As Exception
            MessageBox.Show("PDFの作成に失敗しました")
        End Try


    End Sub

    ''' <summary>
    ''' Stores the chart as a JPEG in the patient's DE folder, with an XML description whose ID is
    ''' the file name.
    ''' </summary>
    Private Sub CmdPic_Click(sender As Object, e As RoutedEventArgs) Handles CmdPic.Click
        Dim ImagePathBase As String = System.IO.Path.Combine(gr.GetPatientFolder(KI.KaruteNo), "DE")
        Try
            ' A failure to create the folder is ignored here; the XML save below then decides
            ' whether anything is written.
            If Not IO.Directory.Exists(ImagePathBase) Then
                IO.Directory.CreateDirectory(ImagePathBase)

            End If
        Catch ex As Exception
        End Try
        Dim Outfn As String = ""
        Outfn = Now.ToString("yyyyMMddHHmmss")
        '重複を避けるため000から順番にあがっていくファイル名を作成
        Dim i As Integer = 0
        ' Tries the suffixes 000, 001 and so on until the name with a .jpg extension is not
        ' already taken in the folder.
        Do While NFil.FileExt(ImagePathBase, Outfn & String.Format("{0:D3}", i) & ".jpg")
            i += 1
        Loop
        Outfn = Now.ToString("yyyyMMddHHmmss") & String.Format("{0:D3}", i)

        Dim DESavefn As String = NFil.GetFullPath(ImagePathBase, Outfn & ".jpg")
        Dim DEDefn As String = NFil.GetFullPath(ImagePathBase, Outfn & ".xml")

        Dim II As New ImageInfomation
        II.KNo = KI.KaruteNo
        II.ImageType = ImageTypeEnum.Clinical
        II.ImageDate = Today
        II.ID = Outfn
        II.Biko = "チャート図"
        II.ExeID = ExeIDEnum.Other

        ' The description is written first; the JPEG and the result flags follow only if it saved.
        If GlobalRegistry.NXmlClass.SaveXmlClass(DEDefn, II, GetType(ImageInfomation), False, Nothing) Then
            PDFSaveFlg = True
            PDFXMLName = DEDefn
            Using stream = IO.File.Create(DESavefn)
                C1.WPF.C1Chart.Extended.Export.SaveImage(C1C, stream, C1.WPF.C1Chart.Extended.ImageFormat.Jpeg)

            End Using
            ' The save notice is shown only when the description was saved.
            UI.ShowSave(Me.FindResource("BG"), Me.FindResource("BD"), Me, 500)
        End If
    End Sub

    ''' <summary>
    ''' Changing the language swaps series labels and axis titles through a full SetData redraw.
    ''' </summary>
    Private Sub CmbLang_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CmbLang.SelectionChanged
        If _NotAction Then Exit Sub
        SetData()

    End Sub
End Class
