Imports System.IO

''' <summary>
''' WinData's work that needs no WPF: the lock Master\HanyoData.lock that marks the general-purpose
''' data as open on a PC, the search over its entries, saving Master\HanyoData.xml with a log line,
''' and the CSV export in Shift-JIS.
''' </summary>
Public Class HanyoFile
    Private ReadOnly gr As GlobalRegistry

    Public Const CsvHeader As String = "カルテ番号,名前,担当医,担当衛生士,分類,項目,日付,値,備考" & vbCrLf

    Public Sub New(gr As GlobalRegistry)
        Me.gr = gr
    End Sub

    Public ReadOnly Property LockFile As String
        Get
            Return NFil.GetFullPath(gr.GetBaseFolder, "Master\HanyoData.lock")
        End Get
    End Property

    ''' <summary>Writes the lock; False, writing nothing, while the lock file is there.</summary>
    Public Function Lock() As Boolean
        ' Only the lock file's existence is checked. The "LOCK" text written below is never read.
        If NFil.FileExt(LockFile) Then Return False
        Using sw As New StreamWriter(LockFile)
            sw.Write("LOCK")
            sw.Flush()
            sw.Close()
        End Using
        Return True
    End Function

    ''' <summary>
    ''' The entries of category kBun (of patient KaruteNo unless it is Nothing) with an item of
    ''' KomokuKana (any item when it is empty), newest first.
    ''' </summary>
    Public Function Search(hdLst As List(Of HanyoData), KaruteNo As String, kBun As HanyoBunrui, KomokuKana As List(Of String), Date1 As String, Date2 As String) As List(Of HanyoData)
        Dim tmpLst As New List(Of HanyoData)
        Dim tBun As String = kBun.Meisyo
        Dim Src As List(Of HanyoData)
        If KaruteNo IsNot Nothing Then
            Src = hdLst.Where(Function(a) gr.GetPatientNo(a.KaruteNo) = KaruteNo).ToList
        Else
            Src = hdLst
        End If

        Dim lst As List(Of HanyoData)

        ' Dates filter only categories whose DateFlg is set. For other categories the date boxes
        ' are ignored.
        If kBun.DateFlg Then
            Dim sDate As Date
            Dim eDate As Date

            If Date1 <> "" AndAlso IsDate(Date1) Then
                sDate = CDate(Date1)
            End If

            If Date2 <> "" AndAlso IsDate(Date2) Then
                eDate = CDate(Date2)
            End If

            ' An unset Date equals Nothing (Date.MinValue), so a boundary left blank or unparsable
            ' is simply not applied. Both bounds are inclusive.
            If sDate <> Nothing And eDate <> Nothing Then
                lst = Src.Where(Function(a) a.BunruiMeisyo = tBun And a.Seteibi >= sDate And a.Seteibi <= eDate).ToList
            ElseIf sDate <> Nothing Then
                lst = Src.Where(Function(a) a.BunruiMeisyo = tBun And a.Seteibi >= sDate).ToList
            ElseIf eDate <> Nothing Then
                lst = Src.Where(Function(a) a.BunruiMeisyo = tBun And a.Seteibi <= eDate).ToList
            Else
                lst = Src.Where(Function(a) a.BunruiMeisyo = tBun).ToList
            End If
        Else
            lst = Src.Where(Function(a) a.BunruiMeisyo = tBun).ToList
        End If

        For Each itm In lst
            If KomokuKana.Count > 0 Then
                If KomokuKana.Contains(itm.KomokuMeisyo) Then
                    tmpLst.Add(itm)
                End If
            Else
                tmpLst.Add(itm)
            End If
        Next

        Return tmpLst.OrderByDescending(Function(a) a.Seteibi).ToList
    End Function

    ''' <summary>Rewrites Master\HanyoData.xml with hdLst (keeping five backups) and logs Log.</summary>
    Public Function Save(hdLst As List(Of HanyoData), Log As String) As Boolean
        If GlobalRegistry.NXmlClass.SaveXmlClass(System.IO.Path.Combine(gr.GetBaseFolder, "Master\HanyoData.xml"),
                                                 hdLst, GetType(List(Of HanyoData)), True, Nothing) = True Then
            gr.SetLog("汎用データ", "", "", Log, 0, Date.MinValue, "")
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' One CSV line of entry hd of patient ki (Nothing leaves the patient's columns empty); the date
    ''' is written only for a category with dates.
    ''' </summary>
    Public Function CsvLine(hd As HanyoData, ki As KanjyaItem, DateFlg As Boolean) As String
        Dim sb As New System.Text.StringBuilder
        sb.Append("""" & gr.GetPatientNo(hd.KaruteNo) & """")
        sb.Append(",")
        If ki IsNot Nothing Then
            sb.Append("""" & ki.KanjyaMei & """")
            sb.Append(",")
            sb.Append("""" & ki.TantoIshi & """")
            sb.Append(",")
            sb.Append("""" & ki.TantoEiseishi & """")
            sb.Append(",")
        Else
            sb.Append(",,,")
        End If

        sb.Append("""" & hd.BunruiMeisyo & """")
        sb.Append(",")
        sb.Append("""" & hd.KomokuMeisyo & """")
        sb.Append(",")
        If DateFlg = True Then
            sb.Append("""" & hd.Seteibi & """")
        Else
            sb.Append("""""")
        End If
        sb.Append(",")
        sb.Append("""" & hd.Value & """")
        sb.Append(",")
        ' CR becomes a space and LF is dropped, so a CRLF break becomes one space. For
        ' example, "a" CRLF "b" becomes "a b".
        sb.Append("""" & Replace(Replace(hd.Biko, vbCr, " "), vbLf, "") & """")
        sb.Append(vbCrLf)
        Return sb.ToString
    End Function

    Public Shared Sub WriteCsv(FileName As String, Text As String)
        ' Code page 932 is the Windows Japanese (Shift_JIS) encoding.
        Using sw As New StreamWriter(FileName, False, System.Text.Encoding.GetEncoding(932))
            sw.WriteLine(Text)
            sw.Flush()
            sw.Close()
        End Using
    End Sub
End Class
