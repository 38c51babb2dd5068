' Holds the main window's shared state: references to settings and helper objects, audio recording
' objects kept in memory, two dispatcher timers, a log writer, and Win32 imports used to restore a
' window and bring it to the front.
Imports System.IO
Imports System.Runtime.InteropServices
Imports BaseSetting
Imports Bytescout.PDFRenderer
Imports UIHelper

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Win32 show command for ShowWindowAsync that restores a minimized window to its previous size
    ''' and position.
    ''' </summary>
    Private Const SW_RESTORE As Integer = 9

    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public Property UI As UIHelper
    Public Property KI As KanjyaItem
    Public Property NowKni As KNItem
    Public Property IInfo As IINInfo

    Dim AppPath As String
    Dim BrushColor As System.Windows.Media.Color

    Dim LoadILFlg As Boolean

    Dim _IsRecording As Boolean
    Dim mc As Windows.Media.Capture.MediaCapture
    Dim mb As Windows.Storage.Streams.InMemoryRandomAccessStream
    Dim SoundTagItem As KNImageTagItem
    Dim OpenPath As String
    Dim TempFolder As String
    Dim RecTextLicense As String
    Dim ShishikiFontSize As String

    ''' <summary>
    ''' WithEvents lets handler methods attach to each timer's Tick event through a Handles clause.
    ''' </summary>
    Public WithEvents Tim As System.Windows.Threading.DispatcherTimer
    Public WithEvents TimAutoSave As System.Windows.Threading.DispatcherTimer
    Dim NewInstance() As String
    Dim SpCheckPoint As System.Windows.Point
    Dim LogFile As String
    Public LogFileW As StreamWriter
    Public DebugFlg As Boolean
    Dim NotAction As Boolean
    Dim KL As List(Of KNItem)


    <DllImport("USER32.DLL", EntryPoint:="SetForegroundWindow", CharSet:=CharSet.Auto)>
    Private Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", EntryPoint:="ShowWindowAsync")>
    Private Shared Function ShowWindowAsync(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Returns true when the given window is minimized, the state that SW_RESTORE undoes.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="IsIconic")>
    Private Shared Function IsIconic(ByVal hWnd As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' A plain wrapper over _IsRecording: setting it raises no change notification and starts or
    ''' stops nothing.
    ''' </summary>
    Public Property IsRecording As Boolean
        Get
            Return _IsRecording
        End Get
        Set(value As Boolean)
            _IsRecording = value
        End Set
    End Property

End Class
