' Settings window for a video capture control shared with the main capture window. It lists the
' control's devices, input ports, capture subtypes and frame sizes in four combo boxes that
' cascade: changing one clears and refills the lists below it, then selects the control's current
' entry in the next list. The FFlg flag stays set while code fills the lists, so the selection
' handlers ignore those changes. On closing, the window writes the chosen indexes, sound,
' auto-stop and interval options to the registry and copies them to the main window. CC and
' MWindow must both be set before the window loads.
Imports System.Windows
Imports System.Windows.Controls
Imports Leadtools.Multimedia
Imports Microsoft.Win32

Public Class WinCameraSetting
    ''' <summary>
    ''' Assigned by the window's creator; every list-filling method and handler dereferences it.
    ''' </summary>
    Public CC As CaptureCtrl
    Dim _MWindow As WinVCapture
    ''' <summary>
    ''' While this is True, the SelectionChanged handlers return at once, so list refills and
    ''' initial selections are not pushed back to the capture control.
    ''' </summary>
    Dim FFlg As Boolean

    Public Property MWindow() As WinVCapture
        Get
            Return _MWindow
        End Get
        Set(ByVal value As WinVCapture)
            _MWindow = value
        End Set
    End Property

    ''' <summary>
    ''' Adds items in the control's own order, so a combo index equals the device index. The method
    ''' appends without clearing.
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
    ''' Each item is shown as width×height, for example 640×480, and its index matches the control's
    ''' size list.
    ''' </summary>
    Private Sub SetSize()
        If CC.VideoCaptureSizes.Count > 0 Then
            For i As Integer = 0 To CC.VideoCaptureSizes.Count - 1
                CmbSize.Items.Add(CC.VideoCaptureSizes(i).Width & "×" & CC.VideoCaptureSizes(i).Height)
            Next
        End If

    End Sub
    ''' <summary>
    ''' The sound and auto-stop options are stored as DWORD 1 or 0. The selections are stored as
    ''' indexes under String values.
    ''' </summary>
    Private Sub WinCameraSetting_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If RbSOn.IsChecked = True Then
            SetRegData("VIDEO_SOUND", 1, RegistryValueKind.DWord)
            _MWindow.SoundFlg = True
        Else
            SetRegData("VIDEO_SOUND", 0, RegistryValueKind.DWord)
            _MWindow.SoundFlg = False
        End If
        If RbCOn.IsChecked = True Then
            SetRegData("VIDEO_AUTO_STOP", 1, RegistryValueKind.DWord)
            _MWindow.AutoStop = True
        Else
            SetRegData("VIDEO_AUTO_STOP", 0, RegistryValueKind.DWord)
            _MWindow.AutoStop = False
        End If
        ' Nothing is written unless a camera is selected. The port, subtype or size index can
        ' still be -1 when that list is empty.
        If CmbCamera.SelectedIndex > -1 Then
            ' A Device of 1 writes the keys ending in 1; any other value writes the keys ending in
            ' 2.
            If _MWindow.Device = 1 Then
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
        ' The stored number and the timer interval match. For example, RbT15 stores 15 and sets
        ' the interval to 00:00:15. If no time button is checked, nothing is written and the
        ' interval stays unchanged.
        If RbT5.IsChecked = True Then
            SetRegData("VIDEO_TIME", 5, RegistryValueKind.DWord)
            MWindow.T5S.Interval = New TimeSpan(0, 0, 5)
        ElseIf RbT10.IsChecked = True Then
            SetRegData("VIDEO_TIME", 10, RegistryValueKind.DWord)
            MWindow.T5S.Interval = New TimeSpan(0, 0, 10)
        ElseIf RbT15.IsChecked = True Then
            SetRegData("VIDEO_TIME", 15, RegistryValueKind.DWord)
            MWindow.T5S.Interval = New TimeSpan(0, 0, 15)
        ElseIf RbT30.IsChecked = True Then
            SetRegData("VIDEO_TIME", 30, RegistryValueKind.DWord)
            MWindow.T5S.Interval = New TimeSpan(0, 0, 30)
        End If
    End Sub

    Private Sub WinCameraSetting_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        FFlg = True
        SetCamera()
        ' A Selection of -1 means the control has no device chosen, so the dependent lists stay
        ' empty.
        If CC.VideoDevices.Selection > -1 Then
            CmbCamera.SelectedIndex = CC.VideoDevices.Selection

            SetPort()
            SetSubType()
            SetSize()

            If CC.VideoInputs.Count > 0 Then CmbPort.SelectedIndex = CC.VideoInputs.Selection
            If CC.VideoCaptureSubTypes.Count > 0 Then CmbSubType.SelectedIndex = CC.VideoCaptureSubTypes.Selection
            If CC.VideoCaptureSizes.Count > 0 Then CmbSize.SelectedIndex = CC.VideoCaptureSizes.Selection
        Else
            CmbPort.Items.Clear()
            CmbSize.Items.Clear()
            CmbSubType.Items.Clear()
        End If
        ' Only 5, 10, 15 or 30 check a button. Any other stored value leaves all four unchecked,
        ' so Closing then keeps the old interval.
        Dim T5 = GetRegData("VIDEO_TIME", 5)
        If T5 = 5 Then
            RbT5.IsChecked = True
        ElseIf T5 = 10 Then
            RbT10.IsChecked = True
        ElseIf T5 = 15 Then
            RbT15.IsChecked = True
        ElseIf T5 = 30 Then
            RbT30.IsChecked = True
        End If
        ' The sound and auto-stop buttons reflect the main window's current state, not the
        ' registry.
        If _MWindow.SoundFlg = True Then
            RbSOn.IsChecked = True
        Else
            RbSOff.IsChecked = True
        End If
        If _MWindow.AutoStop = True Then
            RbCOn.IsChecked = True
        Else
            RbCOff.IsChecked = True
        End If
        FFlg = False
    End Sub
    ''' <summary>
    ''' Used after a failed device switch. It stops capture, deselects the device and empties the
    ''' dependent lists without triggering their handlers.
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
    ''' <summary>
    ''' Selects the chosen device and starts a preview. If this throws, the capture is reset through
    ''' AllClear, and the port list is then refilled from the control as it stands.
    ''' </summary>
    Private Sub CmbCamera_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbCamera.SelectionChanged
        If FFlg = True Then Return
        Try


            CC.VideoDevices(CmbCamera.SelectedIndex).Selected = True
            CC.Visible = True
            CC.Preview = True
            CC.StartCapture(CaptureMode.PreviewOnly)
        Catch ex As Exception
            AllClear()
        End Try
        FFlg = True
        CmbPort.Items.Clear()
        CmbSubType.Items.Clear()
        CmbSize.Items.Clear()
        SetPort()
        FFlg = False
        ' The cascade skips empty levels. With no ports it fills subtypes; with no subtypes
        ' either, it fills sizes and selects the current one.
        If CmbPort.Items.Count = 0 Then
            SetSubType()
            If CmbSubType.Items.Count = 0 Then
                SetSize()
                If CC.VideoCaptureSizes.Count > 0 Then
                    CmbSize.SelectedIndex = CC.VideoCaptureSizes.Selection
                End If
            Else
                CmbSubType.SelectedIndex = CC.VideoCaptureSubTypes.Selection
            End If
        Else
            ' FFlg is False again here, so this assignment fires CmbPort_SelectionChanged, which
            ' refills subtypes and sizes in turn.
            CmbPort.SelectedIndex = CC.VideoInputs.Selection
        End If
    End Sub

    Private Sub CmbPort_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbPort.SelectionChanged
        If FFlg = True Then Return
        ' The combo index matches the control's input index because SetPort listed the inputs in
        ' order.
        CC.VideoInputs(CmbPort.SelectedIndex).Selected = True
        FFlg = True
        CmbSubType.Items.Clear()
        CmbSize.Items.Clear()
        SetSubType()
        FFlg = False
        ' A port with no subtypes goes straight to the size list.
        If CmbSubType.Items.Count = 0 Then
            SetSize()
            If CC.VideoCaptureSizes.Count > 0 Then
                CmbSize.SelectedIndex = CC.VideoCaptureSizes.Selection
            End If
        Else
            CmbSubType.SelectedIndex = CC.VideoCaptureSubTypes.Selection
        End If
    End Sub

    ''' <summary>
    ''' Applies the subtype, then rebuilds only the size list, because sizes depend on the subtype.
    ''' </summary>
    Private Sub CmbSubType_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbSubType.SelectionChanged
        If FFlg = True Then Return
        CC.VideoCaptureSubTypes(CmbSubType.SelectedIndex).Selected = True
        FFlg = True
        CmbSize.Items.Clear()
        SetSize()
        FFlg = False
        If CC.VideoCaptureSizes.Count > 0 Then CmbSize.SelectedIndex = CC.VideoCaptureSizes.Selection
    End Sub

    ''' <summary>
    ''' Size is the last level, so this handler only updates the control and refills nothing.
    ''' </summary>
    Private Sub CmbSize_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbSize.SelectionChanged
        If FFlg = True Then Return
        CC.VideoCaptureSizes(CmbSize.SelectedIndex).Selected = True

    End Sub

End Class
