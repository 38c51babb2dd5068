' Lets the user choose a capture device, crossbar input and frame size, plus sound, auto-stop and
' timer options, for one of two device slots on the owning WinVCapture. Loaded restores saved
' combo indexes from the registry and fills the combos in the order camera, port, size, because
' each later list comes from the VideoCaptureDevice built for the chosen camera. The selection
' handlers rebuild the lists below them, and FFlg mutes those handlers while the lists are filled
' by code. Closing writes every setting back to the registry and to MWindow, then stops the
' device.
Imports System
Imports System.Windows.Controls
Imports AForge.Video.DirectShow

Partial Public Class WinCameraSetting
    ''' <summary>
    ''' True while Loaded or AllClear changes combo contents, so the SelectionChanged handlers
    ''' ignore the events this causes.
    ''' </summary>
    Private FFlg As Boolean
    ''' <summary>
    ''' Replaced whenever a camera is chosen; SetPort and SetSize read its crossbar inputs and
    ''' capabilities.
    ''' </summary>
    Private LocalWebCam As New VideoCaptureDevice
    ''' <summary>
    ''' Must be set by the opener before the window loads, because Loaded and Closing dereference
    ''' it.
    ''' </summary>
    Public MWindow As WinVCapture

    ''' <summary>
    ''' Its indexes match the CmbCamera items, since SetCamera adds one item per entry in order;
    ''' Loaded relies on this when it uses the saved camera index.
    ''' </summary>
    Private LocalWebCamsCollection As FilterInfoCollection

    Private Sub SetCamera()
        '使用可能なカメラをコンボボックスに設定
        CmbCamera.Items.Clear()
        '-- 使用可能なカメラの検索 --
        LocalWebCamsCollection = New FilterInfoCollection(FilterCategory.VideoInputDevice)
        Dim v As FilterInfo
        Dim t As TextBlock
        For Each v In LocalWebCamsCollection
            t = New TextBlock
            t.Text = v.Name
            ' Tag keeps the FilterInfo so CmbCamera_SelectionChanged can get its MonikerString.
            t.Tag = v
            CmbCamera.Items.Add(t)
        Next
    End Sub

    Private Sub SetPort()
        CmbPort.Items.Clear()
        ' Only SVideo, ParallelDigital, Composite and Tuner inputs are listed; other types leave
        ' Text empty and are skipped. If none qualify, or there are no crossbar inputs, sizes are
        ' listed at once, because no port selection will ever call SetSize.
        If LocalWebCam.AvailableCrossbarVideoInputs.Count > 0 Then
            For Each v As VideoInput In LocalWebCam.AvailableCrossbarVideoInputs
                Dim t = New TextBlock
                Select Case v.Type
                    Case PhysicalConnectorType.VideoSVideo
                        'VHSにはSVideoを使用
                        '20200204 VideoBox to SVideoに変更
                        t.Text = "SVideo"
                    Case PhysicalConnectorType.VideoParallelDigital
                        t.Text = "ParallelDigital"
                    Case PhysicalConnectorType.VideoComposite
                        t.Text = "Composite"
                    Case PhysicalConnectorType.VideoTuner
                        t.Text = "Tuner"
                    Case PhysicalConnectorType.Default
                        'ほとんどの機種はCapture
                        t.Text = ""
                End Select
                If t.Text <> "" Then
                    t.Tag = v
                    CmbPort.Items.Add(t)
                End If
            Next
            '追加ポートがない場合
            If CmbPort.Items.Count = 0 Then SetSize()
        Else
            SetSize()
        End If
    End Sub

    Private Sub SetSize()
        Dim t As TextBlock

        CmbSize.Items.Clear()
        Dim frameSize As VideoCapabilities
        For Each frameSize In LocalWebCam.VideoCapabilities
            t = New TextBlock
            ' For example, a 640 by 480 capability is shown as "640×480".
            t.Text = frameSize.FrameSize.Width & "×" & frameSize.FrameSize.Height
            t.Tag = frameSize
            CmbSize.Items.Add(t)
        Next
    End Sub

    Private Sub WinCameraSetting_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If RbSOn.IsChecked Then
            SetRegData("VIDEO_SOUND", 1, Microsoft.Win32.RegistryValueKind.DWord)
            MWindow.SoundFlg = True
        Else
            SetRegData("VIDEO_SOUND", 0, Microsoft.Win32.RegistryValueKind.DWord)
            MWindow.SoundFlg = False
        End If

        If RbCOn.IsChecked Then
            SetRegData("VIDEO_AUTO_STOP", 1, Microsoft.Win32.RegistryValueKind.DWord)
            MWindow.AutoStop = True
        Else
            SetRegData("VIDEO_AUTO_STOP", 0, Microsoft.Win32.RegistryValueKind.DWord)
            MWindow.AutoStop = False
        End If
        '-- 20210321 情報保存 --
        If CmbCamera.SelectedIndex > -1 Then
            ' Indexes are saved only when a camera is selected; Device 1 uses the keys ending in
            ' 1, and any other value uses those ending in 2. An unselected port or size is stored
            ' as -1.
            If MWindow.Device = 1 Then
                SetRegData("VIDEO_CAMERA1", CmbCamera.SelectedIndex, Microsoft.Win32.RegistryValueKind.String)
                SetRegData("VIDEO_PORT1", CmbPort.SelectedIndex, Microsoft.Win32.RegistryValueKind.String)
                SetRegData("VIDEO_SIZE1", CmbSize.SelectedIndex, Microsoft.Win32.RegistryValueKind.String)
            Else
                SetRegData("VIDEO_CAMERA2", CmbCamera.SelectedIndex, Microsoft.Win32.RegistryValueKind.String)
                SetRegData("VIDEO_PORT2", CmbPort.SelectedIndex, Microsoft.Win32.RegistryValueKind.String)
                SetRegData("VIDEO_SIZE2", CmbSize.SelectedIndex, Microsoft.Win32.RegistryValueKind.String)
            End If
        End If
        ' If no time button is checked, VIDEO_TIME and the timer interval keep their values.
        If RbT5.IsChecked Then
            SetRegData("VIDEO_TIME", 5, Microsoft.Win32.RegistryValueKind.DWord)
            MWindow.T5S.Interval = New System.TimeSpan(0, 0, 5)
        ElseIf RbT10.IsChecked Then
            SetRegData("VIDEO_TIME", 10, Microsoft.Win32.RegistryValueKind.DWord)
            MWindow.T5S.Interval = New System.TimeSpan(0, 0, 10)
        ElseIf RbT15.IsChecked Then
            SetRegData("VIDEO_TIME", 15, Microsoft.Win32.RegistryValueKind.DWord)
            MWindow.T5S.Interval = New System.TimeSpan(0, 0, 15)
        ElseIf RbT30.IsChecked Then
            SetRegData("VIDEO_TIME", 30, Microsoft.Win32.RegistryValueKind.DWord)
            MWindow.T5S.Interval = New System.TimeSpan(0, 0, 30)
        End If

        ' Stops a running device and drops the reference, so closing the window leaves no capture
        ' running.
        If Not LocalWebCam Is Nothing Then
            If LocalWebCam.IsRunning Then
                LocalWebCam.SignalToStop()
            End If
            LocalWebCam = Nothing
        End If
    End Sub

    Private Sub WinCameraSetting_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        FFlg = True
        Dim wkCamera As Integer
        Dim wkPort As Integer
        Dim wkSize As Integer
        If MWindow.Device = 1 Then
            ' A missing key gives "-1", meaning no saved choice; CInt throws if the stored text is
            ' not numeric.
            wkCamera = CInt(GetRegData("VIDEO_CAMERA1", "-1"))
            wkSize = CInt(GetRegData("VIDEO_SIZE1", "-1"))
            wkPort = CInt(GetRegData("VIDEO_PORT1", "-1"))
        Else
            wkCamera = CInt(GetRegData("VIDEO_CAMERA2", "-1"))
            wkSize = CInt(GetRegData("VIDEO_SIZE2", "-1"))
            wkPort = CInt(GetRegData("VIDEO_PORT2", "-1"))
        End If

        SetCamera()
        If wkCamera > -1 AndAlso wkCamera < CmbCamera.Items.Count Then
            CmbCamera.SelectedIndex = wkCamera
            LocalWebCam = New VideoCaptureDevice(LocalWebCamsCollection(wkCamera).MonikerString)
            SetPort()
            ' A saved port of -1 still passes this check, and SelectedIndex -1 leaves nothing
            ' selected.
            If CmbPort.Items.Count > 0 AndAlso wkPort < CmbPort.Items.Count Then
                CmbPort.SelectedIndex = wkPort
            End If
            ' Called directly because FFlg blocks CmbPort_SelectionChanged, which would otherwise
            ' call it.
            SetSize()
            If CmbSize.Items.Count > 0 AndAlso wkSize < CmbSize.Items.Count Then
                CmbSize.SelectedIndex = wkSize
            End If
        Else
            ' With no saved camera, or an index past the current device count, port and size stay
            ' empty.
            CmbPort.Items.Clear()
            CmbSize.Items.Clear()
        End If

        ' Defaults to 5. A stored value other than 5, 10, 15 or 30 leaves every time button
        ' unchecked.
        Dim Ret = GetRegData("VIDEO_TIME", 5)
        Select Case Ret
            Case 5
                RbT5.IsChecked = True
            Case 10
                RbT10.IsChecked = True
            Case 15
                RbT15.IsChecked = True
            Case 30
                RbT30.IsChecked = True
        End Select
        If MWindow.SoundFlg Then
            RbSOn.IsChecked = True
        Else
            RbSOff.IsChecked = True
        End If
        If MWindow.AutoStop Then
            RbCOn.IsChecked = True
        Else
            RbCOff.IsChecked = True
        End If
        FFlg = False
    End Sub

    ''' <summary>
    ''' Clears the lists below the camera combo under FFlg, so that clearing them does not run
    ''' CmbPort_SelectionChanged.
    ''' </summary>
    Private Sub AllClear()
        FFlg = True
        '-- コントロールのクリア --
        CmbPort.Items.Clear()
        CmbSize.Items.Clear()
        FFlg = False
    End Sub


    Private Sub CmbCamera_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbCamera.SelectionChanged
        If FFlg Then Exit Sub
        If CmbCamera.SelectedIndex = -1 Then Exit Sub
        Dim camera = CType(CType(CmbCamera.SelectedItem, TextBlock).Tag, FilterInfo)
        ' A new device is built for the chosen camera, and the port list and then the size list
        ' are rebuilt from it.
        LocalWebCam = New VideoCaptureDevice(camera.MonikerString)
        AllClear()
        SetPort()
    End Sub

    Private Sub CmbPort_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbPort.SelectionChanged
        If FFlg Then Exit Sub
        If CmbPort.SelectedIndex = -1 Then Exit Sub
        Dim port As VideoInput
        port = CType(CType(CmbPort.SelectedItem, TextBlock).Tag, VideoInput)
        ' Applies the chosen crossbar input to the device, then lists the sizes again.
        LocalWebCam.CrossbarVideoInput = port
        SetSize()
    End Sub
End Class
