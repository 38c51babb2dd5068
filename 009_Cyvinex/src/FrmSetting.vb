' Lets the user choose a capture camera, input port, video subtype and frame size, plus sound,
' auto-stop and recording-time options, and saves them under HKCU\Software\Cyvinex\DE\Temp when
' the form closes. The owner must set CC and MWindow before the form loads, because Load reads
' both. The four combo boxes form a cascade: a camera choice refills ports, a port refills
' subtypes, a subtype refills sizes, and each handler applies its choice to CC. FFlg is raised
' while lists are filled or cleared, so the SelectedIndexChanged handlers ignore those
' programmatic changes.
Imports Leadtools.Multimedia
Imports Microsoft.Win32

Public Class FrmSetting
    ''' <summary>
    ''' Capture control whose device, input, subtype and size collections feed the combo boxes;
    ''' choices made in this form are applied to it directly.
    ''' </summary>
    Public CC As CaptureCtrl
    Private _MWindow As FrmMain
    ''' <summary>
    ''' True while the form itself fills or clears the combo boxes; each SelectedIndexChanged
    ''' handler returns at once while it is set.
    ''' </summary>
    Private FFlg As Boolean

    ''' <summary>
    ''' Adds one entry per device in collection order, so combo index i matches CC.VideoDevices(i);
    ''' the handlers index CC by the combo index and rely on that match. Nothing is cleared first.
    ''' </summary>
    Private Sub SetCamera()
        If CC.VideoDevices.Count > 0 Then
            For i As Integer = 0 To CC.VideoDevices.Count - 1
                CmbCamera.Items.Add(CC.VideoDevices(i).FriendlyName)
            Next
        End If
    End Sub

    Private Sub SetPort()
        If CC.VideoInputs.Count > 0 Then
            For i As Integer = 0 To CC.VideoInputs.Count - 1
                CmbPort.Items.Add(CC.VideoInputs(i).FriendlyName)
            Next
        End If
    End Sub

    Private Sub SetSubType()
        If CC.VideoCaptureSubTypes.Count > 0 Then
            For i As Integer = 0 To CC.VideoCaptureSubTypes.Count - 1
                CmbSubType.Items.Add(CC.VideoCaptureSubTypes(i).FriendlyName)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each size is shown as width×height text, e.g. 640×480.
    ''' </summary>
    Private Sub SetSize()
        If CC.VideoCaptureSizes.Count > 0 Then
            For i As Integer = 0 To CC.VideoCaptureSizes.Count - 1
                CmbSize.Items.Add(CC.VideoCaptureSizes(i).Width & "×" & CC.VideoCaptureSizes(i).Height)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes every option to the registry and copies sound, auto-stop and timer settings into the
    ''' main window, so they take effect without the registry being read again.
    ''' </summary>
    Private Sub FrmSetting_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If RbSOn.Checked Then
            SetRegData("VIDEO_SOUND", 1, RegistryValueKind.DWord)
            MWindow.SoundFlg = True
        Else
            SetRegData("VIDEO_SOUND", 0, RegistryValueKind.DWord)
            MWindow.SoundFlg = False
        End If
        If RbCOn.Checked Then
            SetRegData("VIDEO_AUTO_STOP", 1, RegistryValueKind.DWord)
            MWindow.AutoStop = True
        Else
            SetRegData("VIDEO_AUTO_STOP", 0, RegistryValueKind.DWord)
            MWindow.AutoStop = False
        End If
        ' Device settings are stored as combo indices, not names, and only when a camera is
        ' chosen. MWindow.Device 1 writes the keys ending in 1; any other value writes those
        ' ending in 2. A list with no selection stores -1.
        If CmbCamera.SelectedIndex > -1 Then
            If MWindow.Device = 1 Then
                SetRegData("VIDEO_CAMERA1", CmbCamera.SelectedIndex, RegistryValueKind.String)
                SetRegData("VIDEO_PORT1", CmbPort.SelectedIndex, RegistryValueKind.String)
                SetRegData("VIDEO_SUBTYPE1", CmbSubType.SelectedIndex, RegistryValueKind.String)
                SetRegData("VIDEO_SIZE1", CmbSize.SelectedIndex, RegistryValueKind.String)
            Else
                SetRegData("VIDEO_CAMERA2", CmbCamera.SelectedIndex, RegistryValueKind.String)
                SetRegData("VIDEO_PORT2", CmbPort.SelectedIndex, RegistryValueKind.String)
                SetRegData("VIDEO_SUBTYPE2", CmbSubType.SelectedIndex, RegistryValueKind.String)
                SetRegData("VIDEO_SIZE2", CmbSize.SelectedIndex, RegistryValueKind.String)
            End If
        End If
        ' The timer interval is the chosen seconds times 1000, e.g. 15 gives 15000 ms. If no time
        ' button is checked, neither the registry nor the timer changes.
        If RbT5.Checked Then
            SetRegData("VIDEO_TIME", 5, RegistryValueKind.DWord)
            MWindow.T5S.Interval = 5000
        ElseIf RbT10.Checked Then
            SetRegData("VIDEO_TIME", 10, RegistryValueKind.DWord)
            MWindow.T5S.Interval = 10000
        ElseIf RbT15.Checked Then
            SetRegData("VIDEO_TIME", 15, RegistryValueKind.DWord)
            MWindow.T5S.Interval = 15000
        ElseIf RbT30.Checked Then
            SetRegData("VIDEO_TIME", 30, RegistryValueKind.DWord)
            MWindow.T5S.Interval = 30000
        End If
    End Sub

    Private Sub FrmSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The flag is held for the whole load, so setting SelectedIndex below neither reapplies
        ' the same selections to CC nor restarts capture.
        FFlg = True
        SetCamera()
        ' With no current device, the dependent lists are emptied instead of filled.
        If CC.VideoDevices.Selection > -1 Then
            CmbCamera.SelectedIndex = CC.VideoDevices.Selection
            SetPort()
            SetSubType()
            SetSize()
            If CC.VideoInputs.Count > 0 Then
                CmbPort.SelectedIndex = CC.VideoInputs.Selection
            End If
            If CC.VideoCaptureSubTypes.Count > 0 Then
                CmbSubType.SelectedIndex = CC.VideoCaptureSubTypes.Selection
            End If
            If CC.VideoCaptureSizes.Count > 0 Then
                CmbSize.SelectedIndex = CC.VideoCaptureSizes.Selection
            End If
        Else
            CmbPort.Items.Clear()
            CmbSize.Items.Clear()
            CmbSubType.Items.Clear()
        End If
        ' This falls back to 5 when the key or value is missing. A stored value other than 5, 10,
        ' 15 or 30 leaves every time button unchecked.
        Dim t As Object = GetRegData("VIDEO_TIME", 5)
        If t = 5 Then
            RbT5.Checked = True
        ElseIf t = 10 Then
            RbT10.Checked = True
        ElseIf t = 15 Then
            RbT15.Checked = True
        ElseIf t = 30 Then
            RbT30.Checked = True
        End If
        ' Sound and auto-stop come from the main window's current state, not from the registry.
        If MWindow.SoundFlg Then
            RbSOn.Checked = True
        Else
            RbSOff.Checked = True
        End If
        If MWindow.AutoStop Then
            RbCOn.Checked = True
        Else
            RbCOff.Checked = True
        End If
        FFlg = False
    End Sub

    ''' <summary>
    ''' Stops capture, deselects the device and empties the dependent lists. It runs when the chosen
    ''' camera fails to start.
    ''' </summary>
    Private Sub AllClear()
        FFlg = True
        CC.StopCapture()
        CC.VideoDevices.Selection = -1
        CmbPort.Items.Clear()
        CmbSize.Items.Clear()
        CmbSubType.Items.Clear()
        FFlg = False
    End Sub

    Private Sub CmbCamera_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbCamera.SelectedIndexChanged
        If FFlg Then Exit Sub
        Try
            ' Selects the device, shows the preview and starts capture. An exception in any of
            ' these steps resets the device and lists through AllClear.
            CC.VideoDevices(CmbCamera.SelectedIndex).Selected = True
            CC.Visible = True
            CC.Preview = True
            CC.StartCapture(CType(6, CaptureMode))
        Catch ex As Exception
            AllClear()
        End Try
        ' The dependent lists are rebuilt for the new device, but only the port list is filled
        ' here.
        FFlg = True
        CmbPort.Items.Clear()
        CmbSubType.Items.Clear()
        CmbSize.Items.Clear()
        SetPort()
        FFlg = False
        ' Once FFlg is lowered, setting a SelectedIndex fires the next handler, which fills the
        ' following list. A device with no ports starts the cascade at subtypes. With no subtypes
        ' either, sizes are listed but none is selected.
        If CmbPort.Items.Count = 0 Then
            SetSubType()
            If CmbSubType.Items.Count = 0 Then
                SetSize()
            Else
                CmbSubType.SelectedIndex = CC.VideoCaptureSubTypes.Selection
            End If
        Else
            CmbPort.SelectedIndex = CC.VideoInputs.Selection
        End If
    End Sub

    Private Sub CmbPort_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbPort.SelectedIndexChanged
        If FFlg Then Exit Sub
        ' Applies the port to CC, then refills subtypes. Setting the subtype index below fires
        ' CmbSubType_SelectedIndexChanged, which fills sizes. Without subtypes, sizes are listed
        ' and selected here directly.
        CC.VideoInputs(CmbPort.SelectedIndex).Selected = True
        FFlg = True
        CmbSubType.Items.Clear()
        CmbSize.Items.Clear()
        SetSubType()
        FFlg = False
        If CmbSubType.Items.Count = 0 Then
            SetSize()
            If CC.VideoCaptureSizes.Count > 0 Then
                CmbSize.SelectedIndex = CC.VideoCaptureSizes.Selection
            End If
        Else
            CmbSubType.SelectedIndex = CC.VideoCaptureSubTypes.Selection
        End If
    End Sub

    Private Sub CmbSubType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbSubType.SelectedIndexChanged
        If FFlg Then Exit Sub
        ' Applies the subtype to CC and rebuilds the size list, then selects CC's current size,
        ' which in turn reaches CmbSize_SelectedIndexChanged.
        CC.VideoCaptureSubTypes(CmbSubType.SelectedIndex).Selected = True
        FFlg = True
        CmbSize.Items.Clear()
        SetSize()
        FFlg = False
        If CC.VideoCaptureSizes.Count > 0 Then
            CmbSize.SelectedIndex = CC.VideoCaptureSizes.Selection
        End If
    End Sub

    Private Sub CmbSize_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbSize.SelectedIndexChanged
        If FFlg Then Exit Sub
        ' Size is the last level of the cascade, so this handler only applies the choice to CC.
        CC.VideoCaptureSizes(CmbSize.SelectedIndex).Selected = True
    End Sub

    ''' <summary>
    ''' Any exception returns DefaultValue. If the subkey does not exist, DefaultValue is
    ''' returned as well.
    ''' </summary>
    Private Function GetRegData(ByVal key As String, ByVal DefaultValue As Object) As Object
        Dim ret As Object = DefaultValue
        Try
            ' Reads the same subkey that SetRegData writes, so values saved on close are found by
            ' the next Load.
            Using hKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Cyvinex\DE\Temp")
                If hKey IsNot Nothing Then
                    ret = hKey.GetValue(key, DefaultValue)
                    hKey.Close()
                End If
            End Using
        Catch ex As Exception
            ret = DefaultValue
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Exceptions propagate to the caller. False is returned only when the subkey cannot be
    ''' created. A String value is written as the value's text, as .NET does (Mono refuses a number).
    ''' </summary>
    Private Function SetRegData(ByVal key As String, ByVal value As Object, ByVal kind As RegistryValueKind) As Boolean
        ' CreateSubKey opens the key if it exists and creates it otherwise, so the first save also
        ' works on a profile with no stored settings.
        Using hKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Cyvinex\DE\Temp")
            If hKey IsNot Nothing Then
                hKey.SetValue(key, If(kind = RegistryValueKind.String, CStr(value), value), kind)
                hKey.Close()
            Else
                Return False
            End If
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Main window that receives the saved settings. Load and FormClosing both read it, so it must
    ''' be set before the form is shown.
    ''' </summary>
    Public Property MWindow() As FrmMain
        Get
            Return _MWindow
        End Get
        Set(ByVal value As FrmMain)
            _MWindow = value
        End Set
    End Property

End Class
