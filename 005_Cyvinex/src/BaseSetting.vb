' Holds the application's configuration, split between registry values and a shared XML file. The
' constructor opens a machine-wide key under HKLM (read-only, or created for writing) and a
' per-user key under HKCU. It then reads BaseFolder from the machine key and loads Common.xml from
' that folder into CommonSetting. Registry getters and setters act on the registry immediately,
' while CommonSetting setters change only memory until Save rewrites Common.xml. The numbering
' rules in CommonSetting drive how patient IDs are formatted and where per-patient folders go
' under BaseFolder.
Imports Microsoft.Win32

'設定ファイル。レジストリだが単に設定ファイルとする

Public Class BaseSetting
    Implements IDisposable

    ''' <summary>
    ''' Copies of CommonSetting.Patientrool and Xrool, taken once in the constructor. The Set
    ''' methods, GetPatientNo and GetXPatientNo all use CommonSetting, so these properties do not
    ''' follow later changes.
    ''' </summary>
    Public Property Patientrool As Integer
    Public Property Xrool As Integer

    Public Property BaseFolder As String
    ''' <summary>
    ''' False when BaseFolder is unset in the registry or Common.xml could not be read. The instance
    ''' still works, using default common settings.
    ''' </summary>
    Public Property Status As Boolean

    ''' <summary>
    ''' regkey is the machine-wide key that holds most values; regkey2 is the current user's key and
    ''' is used only for the picture import folder.
    ''' </summary>
    Private regkey As RegistryKey
    Private regkey2 As RegistryKey

    ''' <summary>
    ''' Contents of Common.xml under BaseFolder. It is set after construction because every skipped
    ''' or failed load assigns a fresh default instance.
    ''' </summary>
    Public Property CommonSetting As CommonSettingItem

    Public Enum KarteMaker
        StandAlone
        YDS
        Delta
        MIC
        Nhosa
        Demo
        None = 99
    End Enum

    ''' <summary>
    ''' XmlSerializer reads and writes this class as Common.xml, with each public field as an
    ''' element; elements missing from the file keep the defaults shown. TryCode, UID, LDAY and
    ''' LastDay hold Ncrypt-encrypted text and are read through the Get methods that decrypt them.
    ''' </summary>
    Public Class CommonSettingItem
        <Xml.Serialization.XmlElement>
        Public Patientrool As Integer
        <Xml.Serialization.XmlElement>
        Public ProfitFlg As Boolean = False
        <Xml.Serialization.XmlElement>
        Public ProfitQuattroFlg As Boolean = False
        <Xml.Serialization.XmlElement>
        Public TP6Flg As Boolean = False
        <Xml.Serialization.XmlElement>
        Public Patient As KarteMaker
        <Xml.Serialization.XmlElement>
        Public Karte As KarteMaker
        <Xml.Serialization.XmlElement>
        Public Xrool As Integer
        <Xml.Serialization.XmlElement>
        Public WaitList As KarteMaker
        <Xml.Serialization.XmlElement>
        Public NoWaitList4 As Boolean = False
        <Xml.Serialization.XmlElement>
        Public TWDataRool As KarteMaker
        <Xml.Serialization.XmlElement>
        Public SortOrder As Integer
        <Xml.Serialization.XmlElement>
        Public TryCode As String
        <Xml.Serialization.XmlElement>
        Public UID As String
        <Xml.Serialization.XmlElement>
        Public MAC As String
        <Xml.Serialization.XmlElement>
        Public LDAY As String
        <Xml.Serialization.XmlElement>
        Public LastDay As String
        <Xml.Serialization.XmlElement>
        Public IINName As String
        <Xml.Serialization.XmlElement>
        Public IINTel As String
        <Xml.Serialization.XmlElement>
        Public IINBiko1 As String
        <Xml.Serialization.XmlElement>
        Public IINBiko2 As String
    End Class

    ''' <summary>
    ''' With ReadOnly, the machine key is opened without write access, so the Set methods that write
    ''' regkey need an instance created with ReadOnly False. The user key is always created or
    ''' opened writable.
    ''' </summary>
    Sub New(Optional [ReadOnly] As Boolean = False)

        Status = True

        If [ReadOnly] Then
            regkey = Registry.LocalMachine.OpenSubKey("Software\Cyvinex\YView")
        Else
            regkey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\YView")
        End If
        regkey2 = Registry.CurrentUser.CreateSubKey("Software\Cyvinex\YView")

        ' BaseFolder is read from the registry only here; SetBaseFolder later writes the registry
        ' but does not change this property, so a new folder takes effect on the next
        ' construction.
        Me.BaseFolder = CType(regkey.GetValue("BaseFolder", ""), String)
        If Me.BaseFolder = "" Then
            CommonSetting = New CommonSettingItem
            Status = False
        Else
            If Not Me.LoadCommonSetting() Then Status = False
        End If
        Me.Patientrool = CommonSetting.Patientrool
        Me.Xrool = CommonSetting.Xrool

    End Sub

    ''' <summary>
    ''' Overwrites Common.xml with the current CommonSetting, since FileMode.Create truncates an
    ''' existing file. An empty BaseFolder or any I/O or serialization exception is reported as
    ''' False.
    ''' </summary>
    Private Function SaveCommonSetting() As Boolean
        If Me.BaseFolder = "" Then Return False
        Try
            Dim serializer As New Xml.Serialization.XmlSerializer(GetType(CommonSettingItem))
            Using fs As New System.IO.FileStream(System.IO.Path.Combine(Me.BaseFolder, "Common.xml"), System.IO.FileMode.Create)
                serializer.Serialize(fs, CommonSetting)
                fs.Close()
                fs.Dispose()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the file was read, or when it did not exist and defaults were used.
    ''' Returns False when BaseFolder is empty or reading failed. In every case CommonSetting ends
    ''' up non-null.
    ''' </summary>
    Public Function LoadCommonSetting() As Boolean
        If Me.BaseFolder = "" Then
            CommonSetting = New CommonSettingItem
            Return False
        End If
        If System.IO.File.Exists(System.IO.Path.Combine(Me.BaseFolder, "Common.xml")) Then
            Try
                Dim serializer As New Xml.Serialization.XmlSerializer(GetType(CommonSettingItem))
                Dim xmlDoc As New Xml.XmlDocument With {
                .PreserveWhitespace = True
                }
                ' With no resolver, external DTDs and entities named in the file are not fetched
                ' during Load.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(System.IO.Path.Combine(Me.BaseFolder, "Common.xml"))
                ' The serializer reads from the loaded document's root element rather than
                ' directly from the file.
                Dim xmlReader As New Xml.XmlNodeReader(xmlDoc.DocumentElement)
                Dim objectdata As Object
                objectdata = serializer.Deserialize(xmlReader)
                Me.CommonSetting = CType(objectdata, CommonSettingItem)
                xmlReader.Close()
                xmlDoc = Nothing
            Catch ex As Exception
                CommonSetting = New CommonSettingItem
                Return False
            End Try
        Else
            CommonSetting = New CommonSettingItem
        End If
        Return True
    End Function

    Public Function Save() As Boolean
        Return SaveCommonSetting()
    End Function

    ''' <summary>
    ''' On the first call, builds a 12-digit numeric code from a new GUID, stores it encrypted in
    ''' CommonSetting and returns it in plain form; later calls decrypt the stored value. The new
    ''' values exist only in memory until Save is called.
    ''' </summary>
    Public Function GetTryCode() As String
        Dim r = CommonSetting.TryCode
        If r = "" Then
            Dim tmp As Guid = Guid.NewGuid()
            ' The GUID's 32 hex digits lose their hyphens and the last 16 are parsed as a base-16
            ' Int64. The last 12 characters of its decimal text are kept and D12 pads them to
            ' exactly 12 digits. For example, a value whose decimal text ends in 000123456789
            ' yields 000123456789.
            Dim id As String = Right(Replace(tmp.ToString, "-", ""), 16)
            Dim id1 As Int64 = Convert.ToInt64(id, 16)
            Dim id5 As String = Right(id1.ToString, 12)

            CommonSetting.TryCode = Ncrypt.EncryptStream(String.Format("{0:D12}", CLng(id5)), "ENCRYPTION_KEY_PLACEHOLDER")
            ' LDAY is seeded with 11 only if it is still empty.
            If CommonSetting.LDAY = "" Then
                CommonSetting.LDAY = Ncrypt.EncryptStream(CStr(11), "ENCRYPTION_KEY_PLACEHOLDER")
            End If
            If CommonSetting.LastDay = "" Then
                CommonSetting.LastDay = Ncrypt.EncryptStream(Today.ToString("yyyy/MM/dd"), "ENCRYPTION_KEY_PLACEHOLDER")
            End If
            Dim s = String.Format("{0:D12}", CLng(id5))
            CommonSetting.LastDay = ""
            Return s
        Else
            Return Ncrypt.DecryptStream(CommonSetting.TryCode, "ENCRYPTION_KEY_PLACEHOLDER")
        End If

    End Function

    ''' <summary>
    ''' An empty UID is returned as an empty string without decryption.
    ''' </summary>
    Public Function GetUID() As String
        If CommonSetting.UID = "" Then
            Return ""
        Else
            Return Ncrypt.DecryptStream(CommonSetting.UID, "ENCRYPTION_KEY_PLACEHOLDER")
        End If

    End Function

    ''' <summary>
    ''' Returns 0 when unset; otherwise the decrypted text must be an integer or CInt throws.
    ''' </summary>
    Public Function GetLDay() As Integer
        If CommonSetting.LDAY = "" Then Return 0
        Return CInt(Ncrypt.DecryptStream(CommonSetting.LDAY, "ENCRYPTION_KEY_PLACEHOLDER"))
    End Function

    Public Function GetLastDay() As DateTime
        ' When unset, Nothing becomes DateTime's default value, DateTime.MinValue.
        If CommonSetting.LastDay = "" Then Return Nothing
        Return CDate(Ncrypt.DecryptStream(CommonSetting.LastDay, "ENCRYPTION_KEY_PLACEHOLDER"))
    End Function

    Public Function GetEapoMode() As Integer
        ' A missing EAPO_MODE gives Nothing, which CInt turns into 0.
        Return CInt(regkey.GetValue("EAPO_MODE"))
    End Function

    Public Function GetTWExe() As String
        Return CType(regkey.GetValue("TW_EXE"), String)
    End Function

    Public Function GetTW3DExe() As String
        Return CType(regkey.GetValue("TW3D_EXE"), String)
    End Function

    Public Function GetTW3DMode() As Integer
        Return CType(regkey.GetValue("TW3DFORMAT", 0), Integer)
    End Function

    Public Function GetDeltaFolder() As String
        Return CType(regkey.GetValue("DELTA_DATA"), String)
    End Function

    ''' <summary>
    ''' TWデータのフォルダを返す
    ''' </summary>
    ''' <param name="BaseNo">TW配下が、指定番号によって分かれている場合（Nhosa)
    ''' 指定番号から、配下フォルダを求めて返す。0番目はないので、1-99はフォルダ00に
    ''' </param>
    ''' <returns></returns>
    Public Function GetTWData(Optional BaseNo As Int64 = 0) As String
        ' Only the Nhosa rule splits TW_DATA into numbered subfolders; other rules return TW_DATA
        ' as stored. For example, BaseNo 250 gives W = 249 \ 100 = 2, so the folder is
        ' WS000002.rvg, while BaseNo 1 to 100 map to WS000000.rvg. The folder is created when
        ' NFol.FolderExt reports it absent.
        If Me.CommonSetting.TWDataRool = KarteMaker.Nhosa Then
            Dim f As String = CType(regkey.GetValue("TW_DATA"), String)
            If BaseNo = 0 Then
                Return f
            End If
            Dim W As Integer
            If BaseNo < 100 Then
                W = 0
            Else
                W = CInt((BaseNo - 1) \ 100)
            End If
            Dim Fol = NFil.GetFullPath(f, "WS" & String.Format("{0:D6}", W) & ".rvg")
            If NFol.FolderExt(Fol) = False Then IO.Directory.CreateDirectory(Fol)
            Return Fol
        Else
            Return CType(regkey.GetValue("TW_DATA"), String)
        End If
    End Function

    Public Function GetDBSFolder() As String
        Return CType(regkey.GetValue("DBSFolder"), String)
    End Function

    Public Function GetCVVersion() As Integer
        Return CType(regkey.GetValue("CVVersion"), Integer)
    End Function

    Public Function GetKarteFontSize() As Integer
        ' A missing or zero KarteFontSize falls back to 12.
        Dim s As Integer = CType(regkey.GetValue("KarteFontSize", 0), Integer)
        If s = 0 Then s = 12
        Return s
    End Function

    Public Function GetYTWPath() As String
        Return CType(regkey.GetValue("YTW_PATH", ""), String)
    End Function

    Public Function Debug() As Boolean
        ' A missing DEBUG value uses the default 0; any other value counts as on.
        If regkey.GetValue("DEBUG", 0) = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function GetIsProfit() As Boolean
        Return Me.CommonSetting.ProfitFlg
    End Function

    Public Function GetCliFolder() As String
        Return CType(regkey.GetValue("CliFolder"), String)
    End Function

    Public Function GetCliTempFolder() As String
        Return CType(regkey.GetValue("CliTempFolder"), String)
    End Function

    Public Function GetXWait() As Integer
        ' Defaults to 10 when XWAIT is missing.
        Return CType(regkey.GetValue("XWAIT", 10), Integer)
    End Function

    Public Function GetXera3D() As Integer
        Return CType(regkey.GetValue("XERA_3D", 0), Integer)
    End Function

    Public Function GetXeraServer() As Boolean
        ' Only a value equal to 1 counts as on; a missing value gives False.
        If regkey.GetValue("XERA_SERVER") = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function GetPatient() As KarteMaker
        Return CommonSetting.Patient
    End Function

    Public Function GetKarte() As KarteMaker
        Return CommonSetting.Karte
    End Function

    Public Function GetTWDataRool() As KarteMaker
        Return CommonSetting.TWDataRool
    End Function

    ''' <summary>
    ''' Formats an ID by CommonSetting.Patientrool: 9 and 10 zero-pad to that width, 20 strips
    ''' leading zeros, and 0 or any other value returns the ID unchanged. For example, '4521'
    ''' becomes '000004521' under 9, and '0004521' becomes '4521' under 20. A non-numeric ID makes
    ''' CLng throw for 9, 10 and 20.
    ''' </summary>
    Public Function GetPatientNo(ID As String) As String
        Select Case CommonSetting.Patientrool
            Case 0
                Return ID
            Case 9
                Return String.Format("{0:D9}", CLng(ID))
            Case 10
                Return String.Format("{0:D10}", CLng(ID))
            Case 20
                Return CStr(CLng(ID))
            Case Else
                Return ID
        End Select
    End Function

    ''' <summary>
    ''' Uses the same scheme driven by Xrool, with an added 8-digit width, so '4521' under 8 gives
    ''' '00004521'.
    ''' </summary>
    Public Function GetXPatientNo(ID As String) As String
        Select Case CommonSetting.Xrool
            Case 0
                Return ID
            Case 8
                Return String.Format("{0:D8}", CLng(ID))
            Case 9
                Return String.Format("{0:D9}", CLng(ID))
            Case 10
                Return String.Format("{0:D10}", CLng(ID))
            Case 20
                Return CStr(CLng(ID))
            Case Else
                Return ID
        End Select
    End Function

    ''' <summary>
    ''' 各患者のフォルダを返し、作ってなければ作る
    ''' </summary>
    ''' <param name="ID"></param>
    ''' <returns></returns>
    Public Function GetPatientFolder(ID As String) As String
        ' Folder names follow the same Patientrool formatting as GetPatientNo, joined to
        ' BaseFolder. Creation errors are ignored, so the returned path may not exist.
        Dim r = ""

        Select Case CommonSetting.Patientrool
            Case 0
                r = IO.Path.Combine(Me.BaseFolder, ID)
            Case 9
                r = IO.Path.Combine(Me.BaseFolder, String.Format("{0:D9}", CLng(ID)))
            Case 10
                r = IO.Path.Combine(Me.BaseFolder, String.Format("{0:D10}", CLng(ID)))
            Case 20
                r = IO.Path.Combine(Me.BaseFolder, CStr(CLng(ID)))
            Case Else
                r = IO.Path.Combine(Me.BaseFolder, ID)
        End Select
        If Not IO.Directory.Exists(r) Then
            Try
                IO.Directory.CreateDirectory(r)
            Catch ex As Exception
            End Try
        End If

        Return r
    End Function

    Public Sub SetCVVersion(V As Integer)
        ' Registry setters write immediately and need an instance constructed with ReadOnly False.
        regkey.SetValue("CVVersion", V, RegistryValueKind.DWord)
    End Sub

    Public Sub SetBaseFolder(Fol As String)
        regkey.SetValue("BaseFolder", Fol, RegistryValueKind.String)
    End Sub

    Public Sub SetCliFolder(Fol As String)
        regkey.SetValue("CliFolder", Fol, RegistryValueKind.String)
    End Sub

    Public Sub SetDBSFolder(Fol As String)
        regkey.SetValue("DBSFolder", Fol, RegistryValueKind.String)
    End Sub

    Public Sub SetCliTempFolder(Fol As String)
        regkey.SetValue("CliTempFolder", Fol, RegistryValueKind.String)
    End Sub

    Public Sub SetKarteFontSize(FontSize As Integer)
        regkey.SetValue("KarteFontSize", FontSize, RegistryValueKind.DWord)
    End Sub

    Public Sub SetPatientrool(Rool As Integer)
        ' Rule and source setters change only CommonSetting in memory; Save writes them to
        ' Common.xml, and the Patientrool and Xrool properties are not updated.
        Me.CommonSetting.Patientrool = Rool
    End Sub

    Public Sub SetTwDataRool(Rool As KarteMaker)
        Me.CommonSetting.TWDataRool = Rool
    End Sub

    Public Sub SetXPatientrool(Rool As Integer)
        Me.CommonSetting.Xrool = Rool
    End Sub

    Public Sub SetPatient(ID As KarteMaker)
        Me.CommonSetting.Patient = ID
    End Sub

    Public Sub SetKarte(ID As KarteMaker)
        Me.CommonSetting.Karte = ID
    End Sub

    Public Function GetPictureImportFolder() As String
        ' An empty or missing per-user value falls back to the user's Pictures folder.
        If regkey2.GetValue("PICTURE_IMPORT_FOLDER", "") = "" Then
            Return Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
        End If
        Return CType(regkey2.GetValue("PICTURE_IMPORT_FOLDER", ""), String)
    End Function

    Public Sub SetPictureImportFolder(Value As String)
        regkey2.SetValue("PICTURE_IMPORT_FOLDER", Value, RegistryValueKind.String)
    End Sub

    ''' <summary>
    ''' Closes both registry keys. CommonSetting is not saved here, so unsaved changes are lost.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        regkey.Close()
        regkey2.Close()
    End Sub

End Class
