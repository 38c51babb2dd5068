Imports System.IO
Imports System.Runtime.InteropServices
Imports BaseSetting
Imports Bytescout.PDFRenderer
Imports UIHelper

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' ShowWindow command that restores a minimized or maximized window to its normal size and
    ''' position; it is passed as nCmdShow to ShowWindowAsync.
    ''' </summary>
    Private Const SW_RESTORE As Integer = 9

    ''' <summary>
    ''' These auto-implemented properties start as Nothing, so code that reads them before they are
    ''' assigned gets a null reference.
    ''' </summary>
    Public Property gr As GlobalRegistry
    Public Property BS As BaseSettingInfo
    Public Property UI As UIHelper.UIHelper
    Public Property KI As KanjyaItem
    Public Property NowKni As KNItem
    Public Property IInfo As IINInfo

    Dim AppPath As String
    ''' <summary>
    ''' Until assigned this is the all-zero Color, whose alpha of 0 makes it fully transparent, so
    ''' strokes drawn with it would not show.
    ''' </summary>
    Dim BrushColor As System.Windows.Media.Color

    Dim LoadILFlg As Boolean

    Dim _IsRecording As Boolean
    ''' <summary>
    ''' Windows Runtime capture objects; the recording is held in the in-memory stream and reaches
    ''' disk only when code copies it out.
    ''' </summary>
    Dim mc As Windows.Media.Capture.MediaCapture
    Dim mb As Windows.Storage.Streams.InMemoryRandomAccessStream
    Dim SoundTagItem As KNImageTagItem
    Dim OpenPath As String
    Dim TempFolder As String
    Dim RecTextLicense As String
    Dim ShishikiFontSize As String

    ''' <summary>
    ''' DispatcherTimer ticks run on the UI thread, so handlers can touch controls directly, but
    ''' long work in a tick freezes the window.
    ''' </summary>
    Public WithEvents Tim As System.Windows.Threading.DispatcherTimer
    Public WithEvents TimAutoSave As System.Windows.Threading.DispatcherTimer
    Dim NewInstance() As String
    Dim SpCheckPoint As System.Windows.Point
    Dim LogFile As String
    ''' <summary>
    ''' StreamWriter buffers its output, so logged lines may not reach the file until it is flushed
    ''' or disposed.
    ''' </summary>
    Public LogFileW As StreamWriter
    Public DebugFlg As Boolean
    Dim NotAction As Boolean
    Dim KL As List(Of KNItem)

    ''' <summary>
    ''' WithEvents lets handlers attach through Handles clauses; assigning a new object to one of
    ''' these fields moves those handlers to it.
    ''' </summary>
    Friend WithEvents WindowGrid As System.Windows.Controls.Grid
    Friend WithEvents GRID0 As System.Windows.Controls.Grid
    Friend WithEvents tKanjya As System.Windows.Controls.TextBlock
    Friend WithEvents tTanto As System.Windows.Controls.TextBlock
    Friend WithEvents CmbTanto As System.Windows.Controls.ComboBox
    Friend WithEvents CmdClose As System.Windows.Controls.Button
    Friend WithEvents CmdTatsujin As System.Windows.Controls.Button
    Friend WithEvents CmdFileOpen As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdPicHyoji As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdSchemaHyoji As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdRotate45 As System.Windows.Controls.Button
    ''' <summary>
    ''' These are ToggleButtons, not RadioButtons, so checking one tool leaves the others checked
    ''' unless code clears them.
    ''' </summary>
    Friend WithEvents CmdLine As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdEllipse As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdText As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdPenWidth As System.Windows.Controls.Button
    Friend WithEvents CmdEraseWidth As System.Windows.Controls.Button
    Friend WithEvents CmdFontSize As System.Windows.Controls.Button
    Friend WithEvents CmdPenColor As System.Windows.Controls.Button
    Friend WithEvents CmdShishiki As System.Windows.Controls.Button
    Friend WithEvents CmdSearch As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdInfo As System.Windows.Controls.Button
    Friend WithEvents CmdPicRefresh As System.Windows.Controls.Button
    Friend WithEvents CmdNew As System.Windows.Controls.Button
    Friend WithEvents CmdPrint As System.Windows.Controls.Button
    Friend WithEvents CmdSave As System.Windows.Controls.Button
    Friend WithEvents CmdZoomIn As System.Windows.Controls.Button
    Friend WithEvents CmdZoomOut As System.Windows.Controls.Button
    Friend WithEvents CmdTimeStamp As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdTextKanjya As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdTextTanto As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdMove As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdSelect As System.Windows.Controls.Primitives.ToggleButton
    ''' <summary>
    ''' The pen-colour toggles follow the same rule: only code keeps exactly one of them checked.
    ''' </summary>
    Friend WithEvents CmdCBBlack As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdCBRed As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdCBBlue As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdCBNone As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdAudio As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdRecText As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdRecStop As System.Windows.Controls.Button
    Friend WithEvents CmdFree As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdEraser As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdRecognize As System.Windows.Controls.Button
    Friend WithEvents CmdStretch As System.Windows.Controls.Button
    Friend WithEvents CmdUndo As System.Windows.Controls.Button
    Friend WithEvents CmdTrash As System.Windows.Controls.Button
    Friend WithEvents MainGrid As System.Windows.Controls.Grid
    Friend WithEvents SpPage As System.Windows.Controls.StackPanel
    Friend WithEvents MainGrid2 As System.Windows.Controls.Grid
    Friend WithEvents IC As KarteControl
    Friend WithEvents SpSubToolWindow As System.Windows.Controls.Border
    Friend WithEvents ToolGrid As System.Windows.Controls.Grid
    Friend WithEvents ToolSP1 As System.Windows.Controls.StackPanel
    Friend WithEvents ToolSP2 As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' This second toolbar repeats the main button names with a 1 suffix; each is a separate
    ''' control, so IsChecked or IsEnabled set on one is not reflected on its twin unless code
    ''' copies it.
    ''' </summary>
    Friend WithEvents CmdMove1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdSelect1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdSave1 As System.Windows.Controls.Button
    Friend WithEvents CmdPicHyoji1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdSchemaHyoji1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdTatsujin1 As System.Windows.Controls.Button
    Friend WithEvents CmdFileOpen1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdRotate451 As System.Windows.Controls.Button
    Friend WithEvents CmdLine1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdEllipse1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdText1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdPenWidth1 As System.Windows.Controls.Button
    Friend WithEvents CmdEraseWidth1 As System.Windows.Controls.Button
    Friend WithEvents CmdFontSize1 As System.Windows.Controls.Button
    Friend WithEvents CmdPenColor1 As System.Windows.Controls.Button
    Friend WithEvents CmdShishiki1 As System.Windows.Controls.Button
    Friend WithEvents CmdNew1 As System.Windows.Controls.Button
    Friend WithEvents CmdPrint1 As System.Windows.Controls.Button
    Friend WithEvents CmdZoomIn1 As System.Windows.Controls.Button
    Friend WithEvents CmdZoomOut1 As System.Windows.Controls.Button
    Friend WithEvents CmdTimeStamp1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdTextKanjya1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdTextTanto1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdCBBlack1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdCBRed1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdCBBlue1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdCBNone1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdAudio1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdRecText1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdFree1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdEraser1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdRecognize1 As System.Windows.Controls.Button
    Friend WithEvents CmdStretch1 As System.Windows.Controls.Button
    Friend WithEvents CmdUndo1 As System.Windows.Controls.Button
    Friend WithEvents CmdTrash1 As System.Windows.Controls.Button
    Friend WithEvents CmdOptPano As System.Windows.Controls.Button
    Friend WithEvents CmdOptCT As System.Windows.Controls.Button
    Friend WithEvents CmdOptDental As System.Windows.Controls.Button
    Friend WithEvents CmdOptOral As System.Windows.Controls.Button
    Friend WithEvents CmdOptSetPicture As System.Windows.Controls.Button
    Friend WithEvents CmdOptVideo As System.Windows.Controls.Button
    Friend WithEvents CmdOptClinical As System.Windows.Controls.Button
    Friend WithEvents CmdOptEtc As System.Windows.Controls.Button
    Friend WithEvents IL As NImageList
    Friend WithEvents CmdS1 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdS2 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdS3 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdS4 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdS5 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdS6 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CmdS7 As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents SIL As NImageList
    Friend WithEvents tSearch As System.Windows.Controls.TextBox
    Friend WithEvents CmdSearchRun As System.Windows.Controls.Button
    Friend WithEvents tSS1 As System.Windows.Controls.TextBox
    Friend WithEvents tSS2 As System.Windows.Controls.TextBox
    Friend WithEvents tSS4 As System.Windows.Controls.TextBox
    Friend WithEvents tSS3 As System.Windows.Controls.TextBox
    Friend WithEvents ListResult As System.Windows.Controls.ListBox
    Friend WithEvents MsgSound As System.Windows.Controls.Border

    ''' <summary>
    ''' Windows can refuse to change the foreground window, in which case this returns False and the
    ''' window stays behind.
    ''' </summary>
    <DllImport("USER32.DLL", EntryPoint:="SetForegroundWindow", CharSet:=CharSet.Auto)>
    Private Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Posts the show command to the window's thread and returns without waiting for it to be
    ''' carried out.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="ShowWindowAsync")>
    Private Shared Function ShowWindowAsync(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Returns True while the window is minimized.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="IsIconic")>
    Private Shared Function IsIconic(ByVal hWnd As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Setting this only stores the flag; it does not start or stop capture on its own.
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
