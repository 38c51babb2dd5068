Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' Central access point for the program's settings and patient data. It opens the registry keys,
''' resolves the base data folder, and offers patient-number formatting, patient folder and XML/CSV
''' record handling, licence checks and a dated text log, all rooted at that folder. Most patient
''' methods read BS.PatientRool, so an instance must be built with LoadBS = True and a resolvable
''' base folder before they are called.
''' </summary>
Public Class GlobalRegistry
    ''' <summary>
    ''' Machine-wide key under HKLM. In read mode OpenSubKey returns Nothing when the key is absent,
    ''' and GetApplicationFolder reads it without checking for Nothing.
    ''' </summary>
    Public Property regkey As RegistryKey
    ''' <summary>
    ''' Per-user key under HKCU, created on demand unless Noreg2 is passed. It is left Nothing in
    ''' that case, so users of it must check before use.
    ''' </summary>
    Public Property regkey2 As RegistryKey

    Public Const aKey As String = "CHANGEME"
    Public Property BS As BaseSettingInfo
    Public Property BaseFolder As String
    Public Property LastError As String

    Public Const BytescoutPDFName As String = "user@contoso.example"
    Public Const BytescoutPDFKey As String = "YOUR-BYTESCOUT-LICENSE-KEY"

    ''' <summary>
    ''' WriteMode uses CreateSubKey on HKLM, which needs permission to write there; without it the
    ''' machine key is only opened for reading.
    ''' </summary>
    Public Sub New(Optional WriteMode As Boolean = False, Optional LoadBS As Boolean = False, Optional Noreg2 As Boolean = False, Optional PamMode As Boolean = False)
        Dim SubName As String
        ' PamMode selects the "PerioStudio" subkey instead of "DE" for both keys.
        If PamMode = True Then
            SubName = "PerioStudio"
        Else
            SubName = "DE"
        End If
        If WriteMode = True Then
            regkey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\" & SubName)
        Else
            regkey = Registry.LocalMachine.OpenSubKey("Software\Cyvinex\" & SubName)
        End If

        If Noreg2 = False Then
            regkey2 = Registry.CurrentUser.CreateSubKey("Software\Cyvinex\" & SubName)
        End If

        ' The base folder comes from the registry value BaseFolder. It is "" when the key could
        ' not be opened or the value is absent, and PamMode overrides it below.
        _BaseFolder = GetBaseFolder2()

        If PamMode Then
            ' In PamMode the data root is always a "Pam" folder under the user's Personal
            ' (Documents) folder, created if missing, whatever the registry holds.
            _BaseFolder = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Pam")
            If IO.Directory.Exists(BaseFolder) = False Then
                IO.Directory.CreateDirectory(BaseFolder)
            End If
        End If

        ' BS is only loaded when a base folder is known. Otherwise it stays Nothing, and methods
        ' that read BS.PatientRool will throw.
        If LoadBS = True Then
            If _BaseFolder <> "" Then
                _BS = GetBaseSetting()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Appends one tab-separated line to &lt;base&gt;\LOG\&lt;yyyyMMdd&gt;\&lt;computer
    ''' name&gt;_&lt;yyyyMMdd&gt;.txt, so each machine gets its own file per day even when machines
    ''' share the base folder. Any failure, such as a locked file or a denied directory, is
    ''' swallowed, so logging never interrupts the caller.
    ''' </summary>
    Public Sub SetLog(App As String, Karute As String, Optional Name As String = "", Optional Log As String = "", Optional SaveFlg As Integer = 0, Optional Kensabi As Date = Nothing, Optional QNo As String = "")
        Try
            Dim cn As String = My.Computer.Name
            Dim LogFolder As String = Path.Combine(_BaseFolder, "LOG\" & Today.ToString("yyyyMMdd"))

            If IO.Directory.Exists(LogFolder) = False Then
                IO.Directory.CreateDirectory(LogFolder)
            End If

            Dim LogFile As String = Path.Combine(LogFolder, cn & "_" & Today.ToString("yyyyMMdd") & ".txt")
            Using sw As New System.IO.StreamWriter(LogFile, True)
                ' Kensabi defaults to Nothing, the zero Date. Only when a real date is given are
                ' the date and QNo appended, giving 8 columns instead of 6.
                If Kensabi <> Nothing Then
                    sw.WriteLine(Now.ToString("yyyy/MM/dd HH:mm:ss") & vbTab & App & vbTab & Karute & vbTab & Name & vbTab & Log & vbTab & SaveFlg.ToString & vbTab & Kensabi.ToString("yyyy/MM/dd") & vbTab & QNo)
                Else
                    sw.WriteLine(Now.ToString("yyyy/MM/dd HH:mm:ss") & vbTab & App & vbTab & Karute & vbTab & Name & vbTab & Log & vbTab & SaveFlg.ToString)
                End If
                sw.Flush()
                sw.Close()
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the folder resolved in the constructor, either the registry value or the Pam folder;
    ''' it may be "".
    ''' </summary>
    Public Function GetBaseFolder() As String
        Return _BaseFolder
    End Function
    Private Function GetBaseFolder2() As String
        If regkey Is Nothing Then Return ""
        Return regkey.GetValue("BaseFolder", "")
    End Function
    ''' <summary>
    ''' Fixed reference date used by CheckLicense: a licence is rejected while the current date is
    ''' earlier than this.
    ''' </summary>
    Public Function GetKijyunbi() As Date
        Return CDate("2017/05/01")
    End Function

    ''' <summary>
    ''' Returns the registry value InstallDir only when that directory exists, otherwise "". regkey
    ''' must be non-Nothing, or this throws a NullReferenceException.
    ''' </summary>
    Public Function GetApplicationFolder() As String
        Dim InstallDir As String = regkey.GetValue("InstallDir", "")
        If IO.Directory.Exists(InstallDir) = True Then
            Return InstallDir
        End If

        Return ""
    End Function
    ''' <summary>
    ''' Decides the light-model case of CheckLicense. It passes only when the running entry
    ''' executable's file name is one of the six listed.
    ''' </summary>
    Private Function CheckNorretraLicense(ByRef IInfo As IINInfo) As Boolean
        Dim al As New List(Of String)
        al.Add("de.exe")
        al.Add("plaque.exe")
        al.Add("pocket.exe")
        al.Add("quotation.exe")
        al.Add("kokujyoho.exe")
        al.Add("medicine.exe")



        ' Lower-casing makes the comparison case-insensitive, so "DE.EXE" matches "de.exe". Only
        ' the file name is compared, not the folder it runs from.
        Dim ExeName As String = StrConv(System.IO.Path.GetFileName(Reflection.Assembly.GetEntryAssembly.Location), vbLowerCase)

        If al.IndexOf(ExeName) > -1 Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Succeeds only when every check passes in order: Iin.xml exists in the base folder, the info
    ''' was supplied or can be loaded, YukoKigen is a date no earlier than today, today is not
    ''' before GetKijyunbi, and either LightFlg is off or CheckNorretraLicense accepts the
    ''' executable. When the caller passes Nothing, the decrypted info is loaded and handed back
    ''' through the ByRef parameter.
    ''' </summary>
    Public Function CheckLicense(Optional ByRef IInfo As IINInfo = Nothing) As Boolean
        Dim ret As Boolean = False
        If System.IO.File.Exists(Path.Combine(_BaseFolder, "Iin.xml")) = True Then
            If IInfo Is Nothing Then
                IInfo = GetIinInfo()
            End If

            If IInfo Is Nothing OrElse IInfo.YukoKigen = Nothing Then
                ret = False
            Else
                If IsDate(IInfo.YukoKigen) = False Then
                    ret = False
                Else
                    ' A YukoKigen equal to today still passes, since only a strictly earlier date
                    ' is rejected.
                    If IInfo.YukoKigen < Today Then
                        ret = False
                    ElseIf Today < GetKijyunbi() Then
                        ret = False
                    Else
                        If IInfo.LightFlg = False Then
                            '通常ライセンス
                            ret = True
                        Else
                            'ライトモデル
                            ret = CheckNorretraLicense(IInfo)
                        End If
                    End If
                End If
            End If

        Else
            ret = False
        End If

        Return ret
    End Function
    ''' <summary>
    ''' Serialises the record to KI&lt;patient no&gt;.xml in the patient's folder, overwriting any
    ''' earlier file. GetBaseKanjya reads the same path back, and the result of SaveXmlClass is
    ''' returned.
    ''' </summary>
    Public Function SetKanjya(ByVal KI As KanjyaItem) As Boolean
        Dim KanjyaInfoFile As String = IO.Path.Combine(GetPatientFolder(KI.KaruteNo), "KI" & GetPatientNo(KI.KaruteNo) & ".xml")
        Return NXmlClass.SaveXmlClass(KanjyaInfoFile, KI, GetType(KanjyaItem))
    End Function
    ''' <summary>
    ''' Loads KI&lt;no&gt;.xml. A missing or unreadable file yields a fresh record carrying only the
    ''' formatted number, so callers never receive Nothing.
    ''' </summary>
    Private Function GetBaseKanjya(ByVal KNo As String) As KanjyaItem
        Dim KanjyaInfoFile As String = IO.Path.Combine(GetPatientFolder(KNo), "KI" & GetPatientNo(KNo) & ".xml")
        Dim KI As KanjyaItem = NXmlClass.LoadXmlClass(KanjyaInfoFile, GetType(KanjyaItem))
        If KI Is Nothing Then
            KI = New KanjyaItem
            KI.KaruteNo = GetPatientNo(KNo)
        Else
            ' When only the reading (Furigana) is stored, it is copied into the empty name so the
            ' name is not blank while a reading exists.
            If String.IsNullOrEmpty(KI.Furigana) = False And String.IsNullOrEmpty(KI.KanjyaMei) = True Then
                KI.KanjyaMei = KI.Furigana
            End If
        End If

        Return KI

    End Function

    ''' <summary>
    ''' Fills KI from an external CSV found under the registry value CSVSearchPath and returns the
    ''' same object. Only fields that are present and non-empty overwrite KI, and any error leaves
    ''' KI as filled so far. Without a configured, existing search folder, KI is returned unchanged.
    ''' </summary>
    Public Function GetCSV(KI As KanjyaItem) As KanjyaItem
        Try
            Dim CSVFile As String
            Dim CSVNo As Integer = 1

            Dim CSVPath As String = regkey.GetValue("CSVSearchPath", "")
            If String.IsNullOrEmpty(CSVPath) = False AndAlso IO.Directory.Exists(CSVPath) = True Then

                ' A single file <path>\<no>.csv takes precedence over the per-patient folder form.
                If IO.File.Exists(Path.Combine(CSVPath, GetPatientNo(KI.KaruteNo) & ".csv")) Then
                    'CSVファイル
                    CSVFile = Path.Combine(CSVPath, GetPatientNo(KI.KaruteNo) & ".csv")
                Else
                    'フォルダ
                    Do
                        ' The loop settles on the last file of a consecutive run starting at _1.
                        ' With <no>_1.csv, <no>_2.csv and <no>_3.csv present it picks _3, but if
                        ' _2 is missing a later _4 is never reached.
                        CSVFile = Path.Combine(CSVPath, GetPatientNo(KI.KaruteNo), GetPatientNo(KI.KaruteNo) & "_" & CSVNo & ".csv")
                        If IO.File.Exists(Path.Combine(CSVPath, GetPatientNo(KI.KaruteNo), GetPatientNo(KI.KaruteNo) & "_" & CSVNo + 1 & ".csv")) Then
                            CSVNo += 1
                        Else
                            Exit Do
                        End If
                    Loop
                End If


                If IO.File.Exists(CSVFile) Then
                    Dim fields As String() = Nothing

                    Using fs As New System.IO.FileStream(CSVFile, IO.FileMode.Open, IO.FileAccess.Read)
                        ' Code page 932 is Shift-JIS. Quoted fields may contain commas, and
                        ' surrounding whitespace is trimmed.
                        Using parser As New TextFieldParser(fs, System.Text.Encoding.GetEncoding(932))
                            parser.TextFieldType = FieldType.Delimited
                            parser.Delimiters = {","}
                            parser.HasFieldsEnclosedInQuotes = True
                            parser.TrimWhiteSpace = True

                            ' Only the first record is read: the loop always exits after one pass,
                            ' so any further lines in the file are ignored.
                            While Not parser.EndOfData

                                Try
                                    fields = parser.ReadFields()
                                Catch ex As Exception
                                    '新しいエンコードの確認
                                    Using parser2 As New TextFieldParser(CSVFile, System.Text.Encoding.GetEncoding(932))
                                        ' If the parser rejects the first record, for example
                                        ' because of a malformed quote, the whole file is reread
                                        ' as raw text. Line breaks and all double quotes are
                                        ' removed and the result is split on commas, so commas
                                        ' inside values split fields and any later lines run on
                                        ' into the first.
                                        Dim sData As String = Trim(parser2.ReadToEnd)
                                        sData = sData.Replace(vbCr, "")
                                        sData = sData.Replace(vbLf, "")
                                        sData = sData.Replace(Chr(34), "")
                                        fields = sData.Split(","c)
                                        parser2.Close()
                                    End Using
                                End Try

                                Exit While
                            End While

                            parser.Close()
                        End Using
                        fs.Close()
                    End Using

                    ' Field positions follow the layout written by SetCSV: 3 is the reading, 4 the
                    ' name, 5 the birth date and 6 the sex. Columns 20 to 26 hold address and
                    ' contact data.
                    If Not fields Is Nothing Then
                        If fields.Length > 0 Then
                            If fields.Length > 3 Then
                                If fields(3) <> "" Then
                                    ' The reading is widened to full-width and then converted to
                                    ' katakana, so a half-width or hiragana reading ends up as
                                    ' full-width katakana.
                                    KI.Furigana = StrConv(fields(3), VbStrConv.Wide)
                                End If
                            End If
                            ' This conversion also applies to a reading KI already had before the
                            ' CSV was read.
                            If String.IsNullOrEmpty(KI.Furigana) = False Then
                                KI.Furigana = StrConv(KI.Furigana, VbStrConv.Katakana)
                            End If
                            If fields.Length > 4 Then
                                If fields(4) <> "" Then
                                    KI.KanjyaMei = fields(4)
                                End If
                            End If
                            If fields.Length > 5 Then
                                If fields(5) <> "" Then
                                    Try
                                        ' Two date forms are accepted: a value already containing
                                        ' "/" that IsDate accepts, or an 8-character yyyyMMdd
                                        ' string split 4/2/2 and joined with slashes. Any other
                                        ' form leaves the birth date unchanged, and age is
                                        ' recomputed from each new date.
                                        If fields(5).IndexOf("/") > -1 AndAlso IsDate(fields(5)) = True Then
                                            KI.Tanjyobi = CDate(fields(5))
                                            KI.Nenrei = GetAge(KI.Tanjyobi)
                                        ElseIf fields(5).Length = 8 Then
                                            KI.Tanjyobi = CDate(fields(5).Substring(0, 4) & "/" & fields(5).Substring(4, 2) & "/" & fields(5).Substring(6, 2))
                                            KI.Nenrei = GetAge(KI.Tanjyobi)
                                        End If
                                    Catch ex As Exception
                                        ' An 8-character value that is not a valid date makes
                                        ' CDate throw, which clears the birth date and age instead
                                        ' of keeping the old ones.
                                        KI.Tanjyobi = Nothing
                                        KI.Nenrei = 0
                                    End Try
                                End If
                            End If
                            If fields.Length > 6 Then
                                If fields(6) <> "" Then
                                    Try
                                        ' "1", 男 and 男性 map to 1, while "2", 女 and 女性 map to 2.
                                        ' Any other non-empty value defaults to 1, which GetKanjya
                                        ' shows as 男性.
                                        Select Case fields(6)
                                            Case "1"
                                                KI.Sex = 1
                                            Case "2"
                                                KI.Sex = 2
                                            Case "男"
                                                KI.Sex = 1
                                            Case "女"
                                                KI.Sex = 2
                                            Case "男性"
                                                KI.Sex = 1
                                            Case "女性"
                                                KI.Sex = 2
                                            Case Else
                                                KI.Sex = 1
                                        End Select
                                    Catch ex As Exception
                                        KI.Sex = 1
                                    End Try
                                End If
                            End If

                            ' Columns 20 to 26 are taken verbatim as ZIP, J1, J2, TEL, Mail, TEL2
                            ' and MyNo.
                            Try
                                If fields.Length > 20 Then
                                    If fields(20) <> "" Then
                                        KI.ZIP = fields(20)
                                    End If
                                End If
                                If fields.Length > 21 Then
                                    If fields(21) <> "" Then
                                        KI.J1 = fields(21)
                                    End If
                                End If
                                If fields.Length > 22 Then
                                    If fields(22) <> "" Then
                                        KI.J2 = fields(22)
                                    End If
                                End If
                                If fields.Length > 23 Then
                                    If fields(23) <> "" Then
                                        KI.TEL = fields(23)
                                    End If
                                End If
                                If fields.Length > 24 Then
                                    If fields(24) <> "" Then
                                        KI.Mail = fields(24)
                                    End If
                                End If

                                If fields.Length > 25 Then
                                    If fields(25) <> "" Then
                                        KI.TEL2 = fields(25)
                                    End If
                                End If
                                If fields.Length > 26 Then
                                    If fields(26) <> "" Then
                                        KI.MyNo = fields(26)
                                    End If
                                End If
                            Catch ex As Exception

                            End Try

                        End If
                    End If
                End If

            End If

        Catch ex As Exception

        End Try

        Return KI
    End Function
    ''' <summary>
    ''' Writes a one-line Shift-JIS CSV named &lt;no&gt;_1.csv into the patient's folder, replacing
    ''' any existing file. The columns are the quoted number, record number 1, the quoted number
    ''' again, the quoted reading, the quoted name, the birth date as yyyyMMdd or empty, the sex
    ''' code, then four empty fields. Returns False on any I/O error.
    ''' </summary>
    Public Function SetCSV(ByVal KI As KanjyaItem) As Boolean
        Try
            Dim CSVFile As String = IO.Path.Combine(GetPatientFolder(KI.KaruteNo), GetPatientNo(KI.KaruteNo) & "_1.csv")
            Dim CSVNo As Integer = 1

            Using swCSV As New StreamWriter(CSVFile, False, System.Text.Encoding.GetEncoding(932))
                Dim sb As New StringBuilder

                sb.Append(Chr(34) & GetPatientNo(KI.KaruteNo) & Chr(34))
                sb.Append("," & CSVNo)
                sb.Append("," & Chr(34) & GetPatientNo(KI.KaruteNo) & Chr(34))
                sb.Append("," & Chr(34) & KI.Furigana & Chr(34))
                sb.Append("," & Chr(34) & KI.KanjyaMei & Chr(34))
                ' The default Date is written as an empty field, so GetCSV leaves the birth date
                ' alone when reading it back.
                If KI.Tanjyobi <> Nothing Then
                    sb.Append("," & KI.Tanjyobi.ToString("yyyyMMdd"))
                Else
                    sb.Append(",")
                End If
                sb.Append("," & KI.Sex)
                ' The trailing commas pad the row to 11 fields, so columns 20 and above are absent
                ' in a file produced here.
                sb.Append(",,,,")

                swCSV.WriteLine(sb.ToString)
                swCSV.Flush()
                swCSV.Close()
            End Using

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Normalises the number before loading, then derives display values. SexName comes from Sex (1
    ''' gives 男性; any other value, including 0, gives 女性), and whenever a birth date exists Nenrei
    ''' is recomputed so a stored age is replaced by the current one.
    ''' </summary>
    Public Function GetKanjya(ByVal KNo As String, Optional NotCheckKaruteFlg As Boolean = False) As KanjyaItem

        KNo = GetPatientNo(KNo)
        Dim KI As KanjyaItem = GetBaseKanjya(KNo)

        If KI.Sex = 1 Then
            KI.SexName = "男性"
        Else
            KI.SexName = "女性"
        End If
        If KI.Tanjyobi <> Nothing Then
            KI.Nenrei = GetAge(KI.Tanjyobi)
        End If
        ' Re-normalising adapts a KaruteNo stored under another format to the current PatientRool;
        ' for example, "123" read under K6 becomes "000123".
        KI.KaruteNo = GetPatientNo(KI.KaruteNo)

        Return KI
    End Function
    ''' <summary>
    ''' Converts a Japanese era year to the Gregorian year by adding the era's offset: 平成 1 + 1988 =
    ''' 1989, and 令和 1 + 2018 = 2019. An unrecognised era name returns nen unchanged, so a Gregorian
    ''' year passes through untouched.
    ''' </summary>
    Public Function ChangeNengo(ByVal Nengo As String, ByVal nen As Integer) As Integer
        Select Case Nengo
            Case "明治"
                Return nen + 1867
            Case "大正"
                Return nen + 1911
            Case "昭和"
                Return nen + 1925
            Case "平成"
                Return nen + 1988
            Case "令和"
                Return nen + 2018
        End Select
        Return nen
    End Function
    ''' <summary>
    ''' Formats a patient number according to BS.PatientRool. K4 to K10 zero-pad to that width ("42"
    ''' under K6 gives "000042"), K10_FREE strips leading zeros ("00042" gives "42"), and NONE and
    ''' every other value return the input unchanged. For the numeric modes CLng throws on a
    ''' non-numeric ID, and a number longer than the width is not cut.
    ''' </summary>
    Public Function GetPatientNo(ByVal ID As String) As String
        Select Case BS.PatientRool
            Case GlobalBase.PatientRoolEnum.NONE
                Return ID
            Case GlobalBase.PatientRoolEnum.K4
                Return String.Format("{0:D4}", CLng(ID))
            Case GlobalBase.PatientRoolEnum.K5
                Return String.Format("{0:D5}", CLng(ID))
            Case GlobalBase.PatientRoolEnum.K6
                Return String.Format("{0:D6}", CLng(ID))
            Case GlobalBase.PatientRoolEnum.K7
                Return String.Format("{0:D7}", CLng(ID))
            Case GlobalBase.PatientRoolEnum.K8
                Return String.Format("{0:D8}", CLng(ID))
            Case GlobalBase.PatientRoolEnum.K9
                Return String.Format("{0:D9}", CLng(ID))
            Case GlobalBase.PatientRoolEnum.K10
                Return String.Format("{0:D10}", CLng(ID))
            Case GlobalBase.PatientRoolEnum.K10_FREE
                Return CStr(CLng(ID))
            ' These cases have no body, so they fall through to the final Return ID.
            Case GlobalBase.PatientRoolEnum.ITOEN_13
            Case GlobalBase.PatientRoolEnum.NARITA_10
            Case GlobalBase.PatientRoolEnum.DENTI7OUR
        End Select
        Return ID
    End Function

    ''' <summary>
    ''' Builds &lt;base&gt;\&lt;folder&gt; for a patient and creates it if needed. Every non-numeric
    ''' ID maps to folder "0", and only NONE, K9, K10 and K10_FREE reformat here; K9 with "42" gives
    ''' &lt;base&gt;\000000042. Under K4 to K8 the ID is used as passed, so under K6 "42" and
    ''' "000042" map to different folders.
    ''' </summary>
    Public Function GetPatientFolder(ByVal ID As String) As String
        Dim Karute As String = ""

        ' This check must come before the CLng calls below, which would throw on text.
        If IsNumeric(ID) = False Then
            ID = "0"
        End If


        Select Case BS.PatientRool
            Case GlobalBase.PatientRoolEnum.NONE
                Karute = Path.Combine(BaseFolder, ID)
            Case GlobalBase.PatientRoolEnum.K9
                Karute = Path.Combine(BaseFolder, String.Format("{0:D9}", CLng(ID)))
            Case GlobalBase.PatientRoolEnum.K10
                Karute = Path.Combine(BaseFolder, String.Format("{0:D10}", CLng(ID)))
            Case GlobalBase.PatientRoolEnum.K10_FREE
                Karute = Path.Combine(BaseFolder, CStr(CLng(ID)))
            Case Else
                Karute = Path.Combine(BaseFolder, ID)
        End Select

        ' Creation failures are ignored, and the path is returned even if the folder could not be
        ' made, so later writes fail there instead.
        If IO.Directory.Exists(Karute) = False Then
            Try
                IO.Directory.CreateDirectory(Karute)
            Catch ex As Exception

            End Try
        End If

        Return Karute
    End Function

    ''' <summary>
    ''' Reads the encrypted licence info. The key and IV byte arrays are deserialised from k.xml and
    ''' i.xml, Iin.xml is decrypted into a temporary file with them, and that plaintext XML is
    ''' deserialised. Returns Nothing when there is no base folder, either key file is missing,
    ''' DecryptFile returns False, or anything throws.
    ''' </summary>
    Public Function GetIinInfo() As IINInfo
        Dim IInfo As IINInfo = Nothing

        If _BaseFolder = "" Then Return Nothing

        ' GetTempFileName creates an empty file at a unique path. It is deleted at once so that
        ' the decryption target starts out absent.
        Dim IinXMLTemp As String = Path.GetTempFileName
        Try
            If IO.File.Exists(IinXMLTemp) = True Then
                IO.File.Delete(IinXMLTemp)
            End If
        Catch ex As Exception

        End Try

        Try
            Dim kFile As String = Path.Combine(_BaseFolder, "k.xml")
            Dim iFile As String = Path.Combine(_BaseFolder, "i.xml")

            Dim sKey() As Byte = NXmlClass.LoadXmlClass(kFile, GetType(Byte()))
            Dim sIV() As Byte = NXmlClass.LoadXmlClass(iFile, GetType(Byte()))

            If sKey IsNot Nothing And sIV IsNot Nothing Then
                If Ncrypt.DecryptFile(System.IO.Path.Combine(_BaseFolder, "Iin.xml"), IinXMLTemp, sKey, sIV) = True Then
                    IInfo = NXmlClass.LoadXmlClass(IinXMLTemp, GetType(IINInfo))
                End If
            End If
        Catch ex As Exception

        End Try
        ' The plaintext copy is removed afterwards on both the success and the failure path.
        Try
            If IO.File.Exists(IinXMLTemp) = True Then
                IO.File.Delete(IinXMLTemp)
            End If
        Catch ex As Exception

        End Try

        Return IInfo
    End Function
    ''' <summary>
    ''' Inverse of GetIinInfo: it serialises the info to a temporary file, obtains a key and IV from
    ''' Ncrypt, stores them in k.xml and i.xml, then encrypts the temp file to Iin.xml. GetIinInfo
    ''' can only read Iin.xml with the pair stored beside it, so all three files must be written
    ''' from the same key and IV.
    ''' </summary>
    Public Function SetIinInfo(ByVal IInfo As IINInfo) As Boolean

        If _BaseFolder = "" Then Return False

        Dim IinXMLTemp As String = Path.GetTempFileName
        Try
            If IO.File.Exists(IinXMLTemp) = True Then
                IO.File.Delete(IinXMLTemp)
            End If
        Catch ex As Exception

        End Try
        If NXmlClass.SaveXmlClass(IinXMLTemp, IInfo, GetType(IINInfo)) = True Then
            Dim sKey As Byte() = Ncrypt.GetKey
            Dim sIV As Byte() = Ncrypt.GetIV

            Dim kFile As String = Path.Combine(_BaseFolder, "k.xml")
            Dim iFile As String = Path.Combine(_BaseFolder, "i.xml")
            Call NXmlClass.SaveXmlClass(kFile, sKey, GetType(Byte()))
            Call NXmlClass.SaveXmlClass(iFile, sIV, GetType(Byte()))

            If Ncrypt.EncryptFile(IinXMLTemp, Path.Combine(_BaseFolder, "Iin.xml"), sKey, sIV, True) = False Then
                Return False
            End If
        Else
            Return False
        End If

        Try
            If IO.File.Exists(IinXMLTemp) = True Then
                IO.File.Delete(IinXMLTemp)
            End If
        Catch ex As Exception

        End Try
        Return True
    End Function
    ''' <summary>
    ''' Loads BS.xml from the base folder and also stores it in the BS property. A missing file or
    ''' failed load returns Nothing and leaves the earlier BS in place.
    ''' </summary>
    Public Function GetBaseSetting() As BaseSettingInfo
        Dim BS As BaseSettingInfo = Nothing

        If _BaseFolder = "" Then Return Nothing

        Try
            If IO.File.Exists(Path.Combine(_BaseFolder, "BS.xml")) = True Then
                BS = NXmlClass.LoadXmlClass(Path.Combine(_BaseFolder, "BS.xml"), GetType(BaseSettingInfo))
                _BS = BS
            End If
        Catch ex As Exception

        End Try

        Return BS
    End Function
    ''' <summary>
    ''' Splits an address into a prefecture (J1) and the remainder (J2) by testing whether it starts
    ''' with one of the 47 listed names; "東京都X" gives J1 = "東京都" and J2 = "X". With no match J1 is
    ''' "" and J2 is the whole address. An empty J returns at once and leaves both ByRef values as
    ''' the caller had them.
    ''' </summary>
    Public Sub JyusyoSplitter(ByVal J As String, ByRef J1 As String, ByRef J2 As String)
        Dim Jlist As New List(Of String)
        Jlist.Add("北海道")
        Jlist.Add("青森県")
        Jlist.Add("岩手県")
        Jlist.Add("宮城県")
        Jlist.Add("秋田県")
        Jlist.Add("山形県")
        Jlist.Add("福島県")
        Jlist.Add("茨城県")
        Jlist.Add("栃木県")
        Jlist.Add("群馬県")
        Jlist.Add("埼玉県")
        Jlist.Add("千葉県")
        Jlist.Add("東京都")
        Jlist.Add("神奈川県")
        Jlist.Add("新潟県")
        Jlist.Add("富山県")
        Jlist.Add("石川県")
        Jlist.Add("福井県")
        Jlist.Add("山梨県")
        Jlist.Add("長野県")
        Jlist.Add("岐阜県")
        Jlist.Add("静岡県")
        Jlist.Add("愛知県")
        Jlist.Add("三重県")
        Jlist.Add("滋賀県")
        Jlist.Add("京都府")
        Jlist.Add("大阪府")
        Jlist.Add("兵庫県")
        Jlist.Add("奈良県")
        Jlist.Add("和歌山県")
        Jlist.Add("鳥取県")
        Jlist.Add("島根県")
        Jlist.Add("岡山県")
        Jlist.Add("広島県")
        Jlist.Add("山口県")
        Jlist.Add("徳島県")
        Jlist.Add("香川県")
        Jlist.Add("愛媛県")
        Jlist.Add("高知県")
        Jlist.Add("福岡県")
        Jlist.Add("佐賀県")
        Jlist.Add("長崎県")
        Jlist.Add("熊本県")
        Jlist.Add("大分県")
        Jlist.Add("宮崎県")
        Jlist.Add("鹿児島県")
        Jlist.Add("沖縄県")

        If J = "" Then
            Return
        End If

        For Each j1a As String In Jlist
            If J.IndexOf(j1a) = 0 Then
                ' Replace removes every occurrence of the prefecture name, not just the leading
                ' one, so the name also disappears from J2 if it appears again later.
                J2 = Replace(J, j1a, "")
                J1 = j1a
                Return
            End If
        Next

        J1 = ""
        J2 = J

    End Sub
    ''' <summary>
    ''' Counts whole years: DateDiff gives the difference in calendar years, and one is subtracted
    ''' when this year's birthday has not come yet, judged by month and then day. Born in June and
    ''' asked in March of a year 30 later, DateDiff gives 30 and the result is 29. A default
    ''' (Nothing) date returns 0.
    ''' </summary>
    Public Function GetAge(ByVal Birth As Date) As Long
        If Birth <> Nothing Then
            If Birth.Month = Today.Month Then
                If Today.Day >= Birth.Day Then
                    Return DateDiff(DateInterval.Year, Birth, Today)
                Else
                    Return DateDiff(DateInterval.Year, Birth, Today) - 1
                End If
            Else
                If Today.Month > Birth.Month Then
                    Return DateDiff(DateInterval.Year, Birth, Today)
                Else
                    Return DateDiff(DateInterval.Year, Birth, Today) - 1
                End If
            End If
        End If
        Return 0
    End Function
    ''' <summary>
    ''' XML persistence helpers built on XmlSerializer, used for the settings, patient record, key
    ''' and licence XML files handled by this class.
    ''' </summary>
    Public Class NXmlClass
        ''' <summary>
        ''' Returns the deserialised object, or Nothing when the file is missing, is not valid XML,
        ''' or does not match ClassType. Callers cast the result and must check for Nothing.
        ''' </summary>
        Public Shared Function LoadXmlClass(ByVal FileName As String, ByVal ClassType As Type) As Object
            Try
                If System.IO.File.Exists(FileName) Then
                    Dim xser As New XmlSerializer(ClassType)
                    Dim doc As New System.Xml.XmlDocument
                    'PreserveWhitespaceプロパティにTrueを設定すると、
                    'データの存在しない要素の間も空白を保持
                    doc.PreserveWhitespace = True

                    'ファイルを読み込む
                    doc.Load(FileName)

                    'デシリアライズ結果
                    Dim Obj As Object

                    ' Deserialising through an XmlNodeReader over the root element reads the
                    ' document already loaded in memory instead of opening the file a second time.
                    Using xnr As New System.Xml.XmlNodeReader(doc.DocumentElement)
                        'XMLから読み込み、デシリアライズする
                        Obj = xser.Deserialize(xnr)
                        xnr.Close()
                    End Using

                    doc = Nothing
                    Return Obj
                End If
                Return Nothing
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Serialises Obj to FileName, creating its folder first and overwriting any existing file,
        ''' and returns False on any failure. With Backup, up to five earlier versions are kept as
        ''' name_1 to name_5, newest in _1. For ImageInfomation objects, a per-patient picture index
        ''' may be updated before the file itself is written.
        ''' </summary>
        Public Shared Function SaveXmlClass(ByVal FileName As String, ByVal Obj As Object, ByVal ClassType As Type, Optional Backup As Boolean = False, Optional gr As GlobalRegistry = Nothing) As Boolean
            Try
                Dim fn As String = System.IO.Path.GetFileName(FileName)
                Dim eName As String = System.IO.Path.GetExtension(FileName)
                Dim fName As String = System.IO.Path.GetFileNameWithoutExtension(FileName)
                Dim dName As String = System.IO.Path.GetDirectoryName(FileName)

                Dim xser As XmlSerializer

                If IO.Directory.Exists(dName) = False Then
                    Try
                        IO.Directory.CreateDirectory(dName)
                    Catch ex As Exception
                        Return False
                    End Try
                End If

                If Backup = True Then
                    'バックアップ
                    For i = 5 To 1 Step -1
                        ' The rotation runs from 5 down to 1 so each copy moves up before it is
                        ' overwritten: _5 is deleted, _4 goes to _5, and so on down to _1, which
                        ' goes to _2; then the current file becomes _1. Copy errors are ignored,
                        ' so a failed backup never blocks the save.
                        Dim bFile As String = System.IO.Path.Combine(dName, fName & "_" & i & eName)
                        Dim tFile As String = System.IO.Path.Combine(dName, fName & "_" & i + 1 & eName)
                        If System.IO.File.Exists(bFile) Then
                            Try
                                If i = 5 Then
                                    System.IO.File.Delete(bFile)
                                Else
                                    System.IO.File.Copy(bFile, tFile, True)
                                End If

                            Catch ex As Exception

                            End Try
                        End If
                    Next

                    If System.IO.File.Exists(FileName) = True Then
                        Dim tFile As String = System.IO.Path.Combine(dName, fName & "_" & 1 & eName)
                        Try
                            System.IO.File.Copy(FileName, tFile, True)
                        Catch ex As Exception

                        End Try
                    End If
                End If

                ' Picture indexing runs only when the registry value PICTURE_INDEX_FLG is 1 and
                ' the image's KNo is numeric. The entry is then inserted into or replaced in
                ' PL.xml in that patient's folder. Any error here is swallowed, and the main save
                ' below still runs.
                If ClassType Is GetType(ImageInfomation) Then
                    Dim ownGr As Boolean = False
                    Try
                        ownGr = (gr Is Nothing)
                        ' Without a caller-supplied instance, a read-mode one is built with BS
                        ' loaded, which GetPatientFolder needs. ownGr records this so the Finally
                        ' block closes only keys this call opened.
                        If gr Is Nothing Then gr = New GlobalRegistry(False, True)


                        If gr.regkey.GetValue("PICTURE_INDEX_FLG", 0) = 1 Then
                            Dim fi As New System.IO.FileInfo(FileName)
                            Dim Ddirectory As System.IO.DirectoryInfo = fi.Directory

                            Dim ImgInfo As ImageInfomation = Obj

                            If String.IsNullOrEmpty(ImgInfo.KNo) = False AndAlso IsNumeric(ImgInfo.KNo) Then
                                Dim IndexFile As String = System.IO.Path.Combine(gr.GetPatientFolder(ImgInfo.KNo), "PL.xml")
                                Dim iList As List(Of ImageInfomation) = LoadXmlClass(IndexFile, GetType(List(Of ImageInfomation)))
                                If iList Is Nothing Then iList = New List(Of ImageInfomation)


                                Dim sBaseFolder As String = gr.GetBaseFolder()
                                If Right(sBaseFolder, 1) <> Path.DirectorySeparatorChar Then sBaseFolder = sBaseFolder & Path.DirectorySeparatorChar

                                ' The stored path is made relative by removing the base folder
                                ' prefix case-insensitively, so <base>\00042\img.xml becomes
                                ' 00042\img.xml.
                                ImgInfo.RelativeXMLFileName = Replace(FileName, sBaseFolder, "", Compare:=CompareMethod.Text)

                                ' Entries are matched on the relative path with slashes normalised
                                ' and case ignored, so re-saving an image replaces its entry
                                ' instead of adding another.
                                Dim IndexInfo = iList.Where(Function(c) String.Equals(Replace(c.RelativeXMLFileName, "\", "/"), Replace(ImgInfo.RelativeXMLFileName, "\", "/"), StringComparison.OrdinalIgnoreCase)).FirstOrDefault
                                If Not IndexInfo Is Nothing Then
                                    'すでにインデックス登録されている場合
                                    'インデックス情報を差し替える
                                    iList(iList.IndexOf(IndexInfo)) = ImgInfo
                                Else
                                    iList.Add(ImgInfo)
                                End If

                                ' The list is saved with ClassType List(Of ImageInfomation), so
                                ' this nested call skips the indexing branch and does not recurse
                                ' further. Passing gr reuses the same registry keys instead of
                                ' opening new ones.
                                SaveXmlClass(IndexFile, iList, GetType(List(Of ImageInfomation)), False, gr)


                            End If
                        End If

                    Catch ex As Exception

                    Finally
                        If ownGr AndAlso gr IsNot Nothing Then
                            If gr.regkey IsNot Nothing Then gr.regkey.Close()
                            If gr.regkey2 IsNot Nothing Then gr.regkey2.Close()
                        End If
                    End Try

                End If

                '通常ルート
                xser = New XmlSerializer(ClassType)

                'シリアル化先のファイルを作成する
                Using fs As New System.IO.FileStream(FileName, System.IO.FileMode.Create)
                    'シリアル化して書き込む
                    xser.Serialize(fs, Obj)
                    'ファイルを閉じる
                    fs.Close()
                End Using

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Product-ID validation and code derivation on digit strings. LenMbcs and NumberCheck guard
    ''' the inputs, CheckPid validates an ID, and MakeTryCode and then MakeUketsukeCode derive a
    ''' 12-digit and then a 6-digit code from it digit by digit through the Math helpers.
    ''' </summary>
    Public Class NProductLicense
#Region "文字数のカウント"
        ''' <summary>
        ''' Counts bytes in Shift-JIS rather than characters, so an ASCII letter counts 1 and a
        ''' full-width character 2. This is how double-byte input is detected.
        ''' </summary>
        Public Shared Function LenMbcs(ByVal Str As String) As Long
            If Str = "" Then
                Return 0
            End If
            Return System.Text.Encoding.GetEncoding(932).GetByteCount(Str)
        End Function
#End Region

#Region "数字のみチェック"
        ''' <summary>
        ''' Accepts only non-empty strings of ASCII digits 0 to 9. Comparing Length with LenMbcs
        ''' first rejects any string with a double-byte character, such as full-width digits, before
        ''' the per-character check.
        ''' </summary>
        Public Shared Function NumberCheck(ByVal Data As String) As Boolean
            If Data = "" Then
                Return False
            End If

            Dim lenS As Integer = Data.Length
            If lenS <> LenMbcs(Data) Then
                Return False
            End If

            For i As Integer = 1 To lenS
                Dim s As String = Mid(Data, i, 1)
                Select Case s
                    Case "1"
                    Case "2"
                    Case "3"
                    Case "4"
                    Case "5"
                    Case "6"
                    Case "7"
                    Case "8"
                    Case "9"
                    Case "0"
                    Case Else
                        Return False
                End Select
            Next

            Return True
        End Function
#End Region
        ''' <summary>
        ''' Valid only if the ID is 12 single-byte digits and starts with ProductNo, and its last
        ''' ten digits, read as a number, reach the fixed lower bound, divide by both 3217 and 17,
        ''' and contain no digit three or more times.
        ''' </summary>
        Public Shared Function CheckPid(ByVal ProductNo As String, ByVal sPid As String) As Boolean
            If LenMbcs(sPid) <> 12 Then
                Return False
            End If
            '数字チェック
            If NumberCheck(sPid) = False Then
                Return False
            End If

            '先頭2桁のプロダクトナンバー一致チェック
            If Mid(sPid, 1, 2) <> ProductNo Then
                Return False
            End If

            '商品コードチェック
            Dim CheckCode As Long = Mid(sPid, 3, 10)

            If 1357924680 > CheckCode Then
                Return False
            End If
            '3217で割り切れない場合はNG
            If CheckCode Mod 3217 <> 0 Then
                Return False
            End If
            '17で割り切れない場合はNG
            If CheckCode Mod 17 <> 0 Then
                Return False
            End If
            ' The lower-bound check guarantees ten digits, so converting back to a string yields
            ' exactly the ten characters the counting loop indexes.
            Dim sOrgPid As String = CheckCode
            If sOrgPid <> "" Then
                Dim iA(9) As Integer
                For i As Integer = 0 To 9
                    iA(Integer.Parse(Mid(sOrgPid, i + 1, 1))) += 1
                Next
                If iA(0) < 3 And iA(1) < 3 And iA(2) < 3 And iA(3) < 3 And iA(4) < 3 And iA(5) < 3 And iA(6) < 3 And iA(7) < 3 And iA(8) < 3 And iA(9) < 3 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Multiplies key by s. For a two-digit product the first digit is added to itself and the
        ''' last digit of that sum is returned: 3 × 4 = 12 gives 1 + 1 = 2, so "2". A one-digit
        ''' product is returned as is.
        ''' </summary>
        Public Shared Function Math1(ByVal key As Integer, ByVal s As Integer) As String
            Dim i = key * s
            Dim s1 As String
            If i.ToString.Length > 1 Then
                s1 = Integer.Parse(Mid(i, 1, 1)) + Integer.Parse(Mid(i, 1, 1))
            Else
                s1 = i.ToString
            End If
            Return Right(s1, 1)
        End Function
        ''' <summary>
        ''' Uses the same product step as Math1, then returns the absolute difference between that
        ''' digit and key2. With key 3, s 4 and key2 5, the product 12 gives 2, and |2 − 5| = 3.
        ''' </summary>
        Public Shared Function Math4(ByVal key As Integer, ByVal key2 As Integer, ByVal s As Integer) As String

            Dim i = key * s
            Dim s1 As String
            If i.ToString.Length > 1 Then
                s1 = Integer.Parse(Mid(i, 1, 1)) + Integer.Parse(Mid(i, 1, 1))
            Else
                s1 = i.ToString
            End If

            Return Math.Abs((Integer.Parse(Right(s1, 1)) - key2))

        End Function
        ''' <summary>
        ''' Like Math1 but with a sum: 6 + 7 = 13 gives 1 + 1 = 2, so "2".
        ''' </summary>
        Public Shared Function Math2(ByVal key As Integer, ByVal s As Integer) As String
            Dim i = key + s
            Dim s1 As String
            If i.ToString.Length > 1 Then
                s1 = Integer.Parse(Mid(i, 1, 1)) + Integer.Parse(Mid(i, 1, 1))
            Else
                s1 = i.ToString
            End If
            Return Right(s1, 1)
        End Function
        ''' <summary>
        ''' Absolute difference of the two values, so key 3 and s 8 give 5.
        ''' </summary>
        Public Shared Function Math3(ByVal key As Integer, ByVal s As Integer) As String

            Return Math.Abs(s - key)

        End Function
        ''' <summary>
        ''' Builds a 12-character code from the 12 ID digits and the keys K1 and K2, applying Math1,
        ''' Math2, Math3 or Math4 to each position in the fixed pattern below. With K1 and K2
        ''' between 0 and 9, every position yields one digit. sPid must hold 12 digits, or
        ''' Integer.Parse throws on an empty Mid result.
        ''' </summary>
        Public Shared Function MakeTryCode(ByVal sPid As String, Optional ByVal K1 As Integer = 0, Optional ByVal K2 As Integer = 0) As String
            '先にPIDのチェックを行うこと
            Dim T As Integer = K1
            Dim T1 As Integer = K2

            Dim sData(11) As String
            '第一キー
            sData(0) = Math1(T, Integer.Parse(Mid(sPid, 1, 1)))
            sData(4) = Math1(T, Integer.Parse(Mid(sPid, 5, 1)))
            sData(7) = Math1(T, Integer.Parse(Mid(sPid, 8, 1)))
            '第二キー
            sData(1) = Math2(T1, Integer.Parse(Mid(sPid, 2, 1)))
            sData(9) = Math2(T1, Integer.Parse(Mid(sPid, 10, 1)))
            sData(11) = Math2(T1, Integer.Parse(Mid(sPid, 12, 1)))
            '第一キー
            sData(2) = Math3(T, Integer.Parse(Mid(sPid, 3, 1)))
            sData(5) = Math3(T, Integer.Parse(Mid(sPid, 6, 1)))
            sData(10) = Math3(T, Integer.Parse(Mid(sPid, 11, 1)))
            '第二キー
            sData(3) = Math4(T, T1, Integer.Parse(Mid(sPid, 4, 1)))
            sData(6) = Math4(T, T1, Integer.Parse(Mid(sPid, 7, 1)))
            sData(8) = Math4(T, T1, Integer.Parse(Mid(sPid, 9, 1)))

            Dim CardNo12 As String = ""
            For i = 0 To 11
                CardNo12 += sData(i)
            Next

            Return CardNo12
        End Function
        ''' <summary>
        ''' Reduces the 12-digit code to 6 digits, each computed by Math4 from three digits of the
        ''' input, so every output digit depends on three positions. TryCode must hold at least 12
        ''' digits, or Integer.Parse throws.
        ''' </summary>
        Public Shared Function MakeUketsukeCode(ByVal TryCode As String) As String
            Dim TryCode6(5) As String
            'KEY1
            '1
            TryCode6(0) = Math4(Integer.Parse(Mid(TryCode, 1, 1)), Integer.Parse(Mid(TryCode, 7, 1)), Integer.Parse(Mid(TryCode, 11, 1)))
            '5
            TryCode6(1) = Math4(Integer.Parse(Mid(TryCode, 2, 1)), Integer.Parse(Mid(TryCode, 8, 1)), Integer.Parse(Mid(TryCode, 9, 1)))
            '9
            TryCode6(2) = Math4(Integer.Parse(Mid(TryCode, 3, 1)), Integer.Parse(Mid(TryCode, 9, 1)), Integer.Parse(Mid(TryCode, 7, 1)))

            'KEY2
            '6
            TryCode6(3) = Math4(Integer.Parse(Mid(TryCode, 4, 1)), Integer.Parse(Mid(TryCode, 10, 1)), Integer.Parse(Mid(TryCode, 5, 1)))
            '2
            TryCode6(4) = Math4(Integer.Parse(Mid(TryCode, 5, 1)), Integer.Parse(Mid(TryCode, 11, 1)), Integer.Parse(Mid(TryCode, 3, 1)))
            '10
            TryCode6(5) = Math4(Integer.Parse(Mid(TryCode, 6, 1)), Integer.Parse(Mid(TryCode, 12, 1)), Integer.Parse(Mid(TryCode, 1, 1)))
            Dim CardNo6 As String = ""
            For i = 0 To 5
                CardNo6 += TryCode6(i)
            Next
            Return CardNo6

        End Function

    End Class

End Class
