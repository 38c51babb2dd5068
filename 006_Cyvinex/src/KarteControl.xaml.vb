' Hosts an ink canvas inside a viewbox and scroll viewer, where freehand strokes, rectangles,
' ellipses, text boxes, date stamps, pictures and sound icons are placed, and where the view is
' panned and zoomed by mouse, stylus or touch. A set of tool flags decides what each pointer-up
' handler commits. The flag setters keep at most one main tool active. Down and move handlers draw
' a rubber-band range or pan the scroll viewer. Strokes, shapes, text boxes and pictures are
' pushed onto one shared undo stack, and edits set DataChange. Dictation links the recognizer
' built by SetSC to a text box that receives recognized text until StopRecongizer detaches it.
Imports Microsoft.CognitiveServices.Speech.Audio
Imports System.IO
Imports System.Windows.Ink
Imports Microsoft.VisualBasic.FileIO
Imports BaseSetting

''' <summary>
''' KarteControl.xaml の相互作用ロジック
''' </summary>
Public Class KarteControl
    ''' <summary>
    ''' Backing field for gr. SetSound, SetImage and ImageDoubleClick build folder paths from calls
    ''' on it, so it must be assigned before any of those run.
    ''' </summary>
    Private _gr As GlobalRegistry
    Public Property gr As GlobalRegistry
        Get
            Return _gr
        End Get
        Set(value As GlobalRegistry)
            _gr = value
        End Set
    End Property
    ''' <summary>
    ''' SetImage reads its sizing and date-label settings from BS (KarteNoteImagePercent,
    ''' KarteNoteMaxImageHeight, KarteNoteImageTextFlg), so BS must be set before pictures are
    ''' placed without Shishiki.
    ''' </summary>
    Private _BS As BaseSettingInfo
    Public Property BS As BaseSettingInfo
        Get
            Return _BS
        End Get
        Set(value As BaseSettingInfo)
            _BS = value
        End Set
    End Property
    ''' <summary>
    ''' KaruteNo from KI keys the patient folder and the metadata that SetSound and SetImage write,
    ''' and the patient number passed to launched programs.
    ''' </summary>
    Private _KI As KanjyaItem
    Public Property KI As KanjyaItem
        Get
            Return _KI
        End Get
        Set(value As KanjyaItem)
            _KI = value
        End Set
    End Property
    Private _UI As UIHelper
    Public Property UI As UIHelper
        Get
            Return _UI
        End Get
        Set(value As UIHelper)
            _UI = value
        End Set
    End Property
    ''' <summary>
    ''' Many handlers call Owner.WriteLog without a null check, and dictation and the two-finger
    ''' switch also use Owner. It has to be assigned before the control receives input.
    ''' </summary>
    Private _Owner As MainWindow
    Public Property Owner As MainWindow
        Get
            Return _Owner
        End Get
        Set(value As MainWindow)
            _Owner = value
        End Set
    End Property
    Public Property TextList As New List(Of String)
    Public Property sc As Microsoft.CognitiveServices.Speech.SpeechConfig
    ''' <summary>
    ''' DeleteElements appends the paths of deleted sound clips here. Nothing in this class deletes
    ''' those files or empties the list.
    ''' </summary>
    Public Property RemoveFileList As New List(Of String)
    ''' <summary>
    ''' When _TextFontSize is still 0, the assignment also fixes _TimeStampSize, so the first size
    ''' set becomes the date-stamp size. Setting 14 and then 20 leaves stamps at 14 and new text
    ''' boxes at 20.
    ''' </summary>
    Private _TextFontSize As Integer = 0
    Public Property TextFontSize As Integer
        Get
            Return _TextFontSize
        End Get
        Set(ByVal value As Integer)
            If _TextFontSize = 0 Then
                _TimeStampSize = value
            End If
            _TextFontSize = value
        End Set
    End Property
    ''' <summary>
    ''' Font size SetTimeStamp gives date labels. Only the TextFontSize setter writes it.
    ''' </summary>
    Private _TimeStampSize As Integer = 0

    Public Property AutoTextFontSize As Integer = 1
    Public Property AppPath As String
    ''' <summary>
    ''' When True, each freehand stroke is cut on pointer-up to a straight segment between its first
    ''' and last points.
    ''' </summary>
    Public Property LineMode As Boolean = False
    Public Property LastError As String
    ''' <summary>
    ''' Set to True by the edits in this class and never reset here.
    ''' </summary>
    Public Property DataChange As Boolean = False
    ''' <summary>
    ''' Width that InkDA is restored to after each pointer-up, while the preview-down handlers apply
    ''' DrawPenWidth for the stroke itself. With the mouse, DrawPenWidth keeps it at 5 or more.
    ''' </summary>
    Public Property WindowPenWidth As Integer = 5
    ''' <summary>
    ''' Line1 to Line3 serve as x positions of column limits for text wrapping in SetMaxWidth, with
    ''' 0 meaning unused. A non-zero value also shields strokes at the start of InkC.Strokes from
    ''' selection and erasing.
    ''' </summary>
    Public Property Line1 As Integer = 0
    Public Property Line2 As Integer = 0
    Public Property Line3 As Integer = 0
    ''' <summary>
    ''' When True, stylus and touch drags don't scroll and pinch gestures don't zoom. Mouse panning
    ''' ignores it.
    ''' </summary>
    Public Property PanningMode As Boolean = False
    ''' <summary>
    ''' Recorded as registering and updating user in the KNDateItem tag of each new item, and as
    ''' updating user on every text change.
    ''' </summary>
    Public Property Tantosya As String = ""
    ''' <summary>
    ''' テキスト枠色
    ''' </summary>
    ''' <returns></returns>
    Public Property TextBorderColor As Media.Color
    ''' <summary>
    ''' One-shot flag. SetText draws the next box without a border and then resets the flag to
    ''' False.
    ''' </summary>
    Public Property TextNoBorderFlg As Boolean = False
    Public Property SourceFile As String = ""
    Public Property ImgFile As String = ""
    ''' <summary>
    ''' Element that InkC_SelectionChanging refuses to let into a selection.
    ''' </summary>
    Public Property BKCC As ContentControl = Nothing
    ''' <summary>
    ''' SoundModeChanged passes the new KNImageTagItem as sender. ChangeToSelect,
    ''' ChangeToRecStopActive and ChangeToRecTextStop are raised with Nothing as sender, as signals
    ''' for the host to switch its tool state.
    ''' </summary>
    Public Event SoundModeChanged As EventHandler
    Public Event ChangeToSelect As EventHandler
    Public Event ChangeToRecStopActive As EventHandler
    Public Event ChangeToRecTextStop As EventHandler
    ''' <summary>
    ''' Initial text of new text boxes. When empty, a fixed placeholder is used.
    ''' </summary>
    Public Property SetTextString As String = ""
    ''' <summary>
    ''' A non-empty value makes SetImage show the file at its own pixel size, with no thumbnail and
    ''' no date label. SetImage clears it after every placement.
    ''' </summary>
    Public Property Shishiki As String = ""
    ''' <summary>
    ''' _TextMode through _FileMode are the main tool flags. Each public setter sets its own flag
    ''' and clears every other main flag, so at most one is True. _RecMode and _EllMode only matter
    ''' while _RangeMode is on.
    ''' </summary>
    Private _TextMode As Boolean = False
    Private _RecTextMode As Boolean = False
    Private _RangeMode As Boolean = False
    Private _MoveMode As Boolean = False
    Private _RecMode As Boolean = False
    Private _EllMode As Boolean = False
    Private _SoundMode As Boolean = False
    Private _TimeStampMode As Boolean
    Private _FileMode As Boolean = False
    ''' <summary>
    ''' Shared anchor. In range mode it is the fixed corner of the rubber band; in move mode it is
    ''' the press position. VOffset and HOffset hold the scroll offsets captured at that same press.
    ''' </summary>
    Dim StartPoint As Point
    Dim IsRangeDrag As Boolean
    ''' <summary>
    ''' Rubber-band Path shown on InkC while a range is dragged. Mode setters and each new press in
    ''' range mode remove it from the canvas.
    ''' </summary>
    Dim Range As Shapes.Path
    Dim VOffset As Double
    Dim HOffset As Double
    ''' <summary>
    ''' Direction lock for the current pinch: 0 is undecided, 1 is zooming in, 2 is zooming out.
    ''' InkC_ManipulationStarting resets it.
    ''' </summary>
    Dim DeltaKbn As Integer
    ''' <summary>
    ''' Same instance as InkC.DefaultDrawingAttributes (see New), so colour and width changes here
    ''' reach the next freehand stroke. Committed rectangles and ellipses get their own clone.
    ''' </summary>
    Public InkDA As New DrawingAttributes
    ''' <summary>
    ''' Holds Stroke objects and canvas UIElements in the order they were added. Each Undo call pops
    ''' one entry and removes it from the matching collection.
    ''' </summary>
    Public Property UndoBufferList As New Stack(Of Object)
    Public Property MouseMode As Boolean = True 'マウスモード
    Private _StylusMode As Boolean 'スタイラスモード
    ''' <summary>
    ''' Turning stylus mode on copies DrawPenWidth straight into WindowPenWidth, without the mouse
    ''' minimum of 5. InkDA itself changes only at the next press or release.
    ''' </summary>
    Public Property StylusMode As Boolean
        Get
            Return _StylusMode
        End Get
        Set(ByVal value As Boolean)
            _StylusMode = value
            If value Then
                WindowPenWidth = DrawPenWidth
            End If
        End Set
    End Property
    Private _TouchMode As Boolean 'タッチモード
    ''' <summary>
    ''' Same width rule as StylusMode: touch uses the exact DrawPenWidth.
    ''' </summary>
    Public Property TouchMode As Boolean
        Get
            Return _TouchMode
        End Get
        Set(ByVal value As Boolean)
            _TouchMode = value
            If value Then
                WindowPenWidth = DrawPenWidth
            End If
        End Set
    End Property
    Private _EraseWidth As Integer
    Public Property EraseWidth As Integer
        Get
            Return _EraseWidth
        End Get
        Set(ByVal value As Integer)
            _EraseWidth = value
            Select Case value
                Case 1
                    Me.InkC.EraserShape = New RectangleStylusShape(8, 8)
                Case 2
                    Me.InkC.EraserShape = New RectangleStylusShape(16, 16)
                Case 3
                    Me.InkC.EraserShape = New RectangleStylusShape(24, 24)
                Case 4
                    Me.InkC.EraserShape = New EllipseStylusShape(8, 8)
                Case 5
                    Me.InkC.EraserShape = New EllipseStylusShape(16, 16)
                Case 6
                    Me.InkC.EraserShape = New EllipseStylusShape(24, 24)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' NowTouch and NowStylus are set by the grid preview-down handlers and cleared by the matching
    ''' canvas up handlers. While either is set, the mouse handlers ignore the promoted mouse
    ''' events. NowDelta is True during a pinch zoom and blocks panning.
    ''' </summary>
    Public Property NowTouch As Boolean = False
    Public Property NowStylus As Boolean = False
    Public Property NowDelta As Boolean = False
    Public Property DefautText As String = ""
    Dim OldScale As Double
    Private LastStrokeType As LAST_STROKE_TYPE = LAST_STROKE_TYPE.STROKE
    Private Enum LAST_STROKE_TYPE
        STROKE
        ERASER
    End Enum

    ''' <summary>
    ''' Ids of touch devices currently down on the grid. A second id switches the host to move mode.
    ''' </summary>
    Dim dec As New List(Of Integer)
    Dim CenterPoint As Point
    ''' <summary>
    ''' Builds a recognizer for Japanese speech on the default microphone, using Key against the
    ''' japaneast region. Any exception returns False and leaves recognizer as it was, and SetText
    ''' in dictation mode needs a recognizer.
    ''' </summary>
    Public Function SetSC(ByVal Key As String)
        Try
            sc = Microsoft.CognitiveServices.Speech.SpeechConfig.FromSubscription(Key, "japaneast")
            ac = AudioConfig.FromDefaultMicrophoneInput()
            sc.SpeechRecognitionLanguage = "ja-JP"
            recognizer = New Microsoft.CognitiveServices.Speech.SpeechRecognizer(sc, ac)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Dim ac As AudioConfig
    ''' <summary>
    ''' WithEvents attaches recognizer_Recognized and recognizer_Recognizing to whichever instance
    ''' SetSC assigns.
    ''' </summary>
    Friend WithEvents recognizer As Microsoft.CognitiveServices.Speech.SpeechRecognizer
    ''' <summary>
    ''' RecText is the text box receiving dictation, or Nothing when none is running. RecString
    ''' collects the finalized phrases shown in it.
    ''' </summary>
    Dim RecText As TextBox
    Dim RecString As String
    Private _Scale As Double = 1

    ''' <summary>
    ''' True once there are two or more child elements or any stroke on the canvas. A single child
    ''' element alone doesn't count.
    ''' </summary>
    Public ReadOnly Property LockMode As Boolean
        Get
            If Me.InkC.Children.Count > 1 Or Me.InkC.Strokes.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Turning a tool on stops a running dictation first. StopRecongizer is started without waiting
    ''' for it to finish. Editing mode None keeps the InkCanvas from inking or selecting, so the up
    ''' handler can place the file.
    ''' </summary>
    Public Property FileMode As Boolean
        Get
            Return _FileMode
        End Get
        Set(ByVal value As Boolean)
            _FileMode = value
            _SoundMode = False
            _RecMode = False
            _EllMode = False
            _RangeMode = False
            _MoveMode = False
            _TextMode = False
            _RecTextMode = False
            _TimeStampMode = False
            If value AndAlso RecText IsNot Nothing Then
                StopRecongizer()
            End If
            Me.InkC.EditingMode = InkCanvasEditingMode.None
        End Set
    End Property
    Public Property TextMode As Boolean
        Get
            Return _TextMode
        End Get
        Set(ByVal value As Boolean)
            _TextMode = value
            _RecTextMode = False
            _RangeMode = False
            _MoveMode = False
            _SoundMode = False
            _FileMode = False
            _TimeStampMode = False
            ' Removing a leftover rubber band stops a stale range from staying on the canvas after
            ' range mode ends.
            If Range IsNot Nothing Then
                Me.InkC.Children.Remove(Range)
                Range = Nothing
            End If
            If value AndAlso RecText IsNot Nothing Then
                StopRecongizer()
            End If
            Me.InkC.EditingMode = InkCanvasEditingMode.None
        End Set
    End Property
    Public Property RecTextMode As Boolean
        Get
            Return _RecTextMode
        End Get
        Set(ByVal value As Boolean)
            ' Unlike the other tool setters, this one leaves a running dictation alone. Dictation
            ' in this mode is started later by SetText.
            _RecTextMode = value
            _TextMode = False
            _RangeMode = False
            _MoveMode = False
            _SoundMode = False
            _FileMode = False
            _TimeStampMode = False
            If Range IsNot Nothing Then
                Me.InkC.Children.Remove(Range)
                Range = Nothing
            End If
            Me.InkC.EditingMode = InkCanvasEditingMode.None
        End Set
    End Property
    Public Property SoundMode As Boolean
        Get
            Return _SoundMode
        End Get
        Set(ByVal value As Boolean)
            _SoundMode = value
            _FileMode = False
            _RecMode = False
            _EllMode = False
            _RangeMode = False
            _MoveMode = False
            _TextMode = False
            _RecTextMode = False
            _TimeStampMode = False
            If value AndAlso RecText IsNot Nothing Then
                StopRecongizer()
            End If
            Me.InkC.EditingMode = InkCanvasEditingMode.None
        End Set
    End Property
    Public Property TimeStampMode As Boolean
        Get
            Return _TimeStampMode
        End Get
        Set(ByVal value As Boolean)
            _TimeStampMode = value
            _RecMode = False
            _EllMode = False
            _RangeMode = False
            _MoveMode = False
            _TextMode = False
            _RecTextMode = False
            _FileMode = False
            _SoundMode = False
            If value AndAlso RecText IsNot Nothing Then
                StopRecongizer()
            End If
            Me.InkC.EditingMode = InkCanvasEditingMode.None
        End Set
    End Property
    Public Property RangeMode As Boolean
        Get
            Return _RangeMode
        End Get
        Set(ByVal value As Boolean)
            ' Keeps any existing rubber band on screen. The next press in range mode replaces it.
            _RangeMode = value
            _SoundMode = False
            _FileMode = False
            _RecMode = False
            _EllMode = False
            _MoveMode = False
            _TextMode = False
            _RecTextMode = False
            _TimeStampMode = False
            Me.InkC.EditingMode = InkCanvasEditingMode.None
        End Set
    End Property
    Public Property RecMode As Boolean
        Get
            Return _RecMode
        End Get
        Set(ByVal value As Boolean)
            ' RangeMode = True runs first because its setter clears both _RecMode and _EllMode.
            ' The rectangle flag is set afterwards, so any assignment, whatever its value, selects
            ' rectangle drawing.
            RangeMode = True
            _RecMode = True
        End Set
    End Property
    Public Property EllMode As Boolean
        Get
            Return _EllMode
        End Get
        Set(ByVal value As Boolean)
            ' Same order as RecMode: RangeMode clears both shape flags, then the ellipse flag is
            ' set.
            RangeMode = True
            _EllMode = True
        End Set
    End Property
    Public Property MoveMode As Boolean
        Get
            Return _MoveMode
        End Get
        Set(ByVal value As Boolean)
            ' Press and drag in this mode scroll the view; see Grd_MouseMove and the stylus and
            ' touch move handlers.
            _MoveMode = value
            _SoundMode = False
            _FileMode = False
            _TextMode = False
            _RecTextMode = False
            _RangeMode = False
            _TimeStampMode = False
            If Range IsNot Nothing Then
                Me.InkC.Children.Remove(Range)
                Range = Nothing
            End If
            Me.InkC.EditingMode = InkCanvasEditingMode.None
        End Set
    End Property
    Public ReadOnly Property ICanvas As InkCanvas
        Get
            Return Me.InkC
        End Get
    End Property
    Public Property Mode As InkCanvasEditingMode
        Get
            Return Me.InkC.EditingMode
        End Get
        Set(ByVal value As InkCanvasEditingMode)
            ' Setting a native InkCanvas editing mode ends every custom tool. Select, Ink and
            ' EraseByPoint turn manipulation off on the grid, viewbox and canvas, so touch goes to
            ' editing and not to InkC_ManipulationDelta. Other modes, including None used by the
            ' custom tools, turn it on so two fingers can zoom.
            _MoveMode = False
            _RangeMode = False
            If Range IsNot Nothing Then
                Me.InkC.Children.Remove(Range)
                Range = Nothing
            End If
            _TextMode = False
            _RecTextMode = False
            _SoundMode = False
            _FileMode = False
            _TimeStampMode = False
            Me.InkC.EditingMode = value
            If Me.InkC.EditingMode = InkCanvasEditingMode.Select Or Me.InkC.EditingMode = InkCanvasEditingMode.Ink Or Me.InkC.EditingMode = InkCanvasEditingMode.EraseByPoint Then
                Me.Grd.IsManipulationEnabled = False
                Me.Vbox.IsManipulationEnabled = False
                Me.InkC.IsManipulationEnabled = False
            Else
                Me.Grd.IsManipulationEnabled = True
                Me.Vbox.IsManipulationEnabled = True
                Me.InkC.IsManipulationEnabled = True
            End If
        End Set
    End Property
    Public Property PenColor As Media.Color
        Get
            Return InkDA.Color
        End Get
        Set(ByVal value As Media.Color)
            InkDA.Color = value
        End Set
    End Property
    ''' <summary>
    ''' Assigning applies the new zoom at once through SetScale.
    ''' </summary>
    Public Property Scale As Double
        Get
            Return _Scale
        End Get
        Set(ByVal value As Double)
            _Scale = value
            SetScale()
        End Set
    End Property
    Private _DrawPenWidth As Integer = 1
    ''' <summary>
    ''' Stylus or touch use the value as given. The mouse is held at a minimum of 5. For example,
    ''' with the mouse, 3 gives 5 and 8 gives 8.
    ''' </summary>
    Public Property DrawPenWidth As Integer
        Get
            Return _DrawPenWidth
        End Get
        Set(ByVal value As Integer)
            _DrawPenWidth = value
            If _StylusMode Or _TouchMode Then
                WindowPenWidth = value
            ElseIf _DrawPenWidth > 5 Then
                WindowPenWidth = _DrawPenWidth
            Else
                WindowPenWidth = 5
            End If
            InkDA.Width = WindowPenWidth
            InkDA.Height = WindowPenWidth
        End Set
    End Property
    ''' <summary>
    ''' Curve fitting smooths mouse strokes only. With touch or stylus mode on, the raw points are
    ''' kept. Call it again after those flags change.
    ''' </summary>
    Public Sub SetPenMode()
        If Not _TouchMode And Not _StylusMode Then
            InkDA.FitToCurve = True
        Else
            InkDA.FitToCurve = False
        End If
    End Sub
    ''' <summary>
    ''' InkDA becomes the canvas default before its tip and size are set. Because the instance is
    ''' shared, those settings still reach freehand strokes.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.InkC.DefaultDrawingAttributes = InkDA
        InkDA.StylusTip = StylusTip.Ellipse
        InkDA.Width = WindowPenWidth
        InkDA.Height = WindowPenWidth
    End Sub

    ''' <summary>
    ''' Doubles the vertical bar's width and the horizontal bar's height for finger use. Each call
    ''' doubles again, so it is meant to run once. FindName returns Nothing until the template is
    ''' applied, and a bar it doesn't find is skipped.
    ''' </summary>
    Public Sub TouchModeChange()
        Dim scrollbar As Primitives.ScrollBar =
            DirectCast(Scl.Template.FindName("PART_VerticalScrollBar", Scl), Primitives.ScrollBar)
        If (scrollbar IsNot Nothing) Then
            With scrollbar
                .Width *= 2
            End With
        End If
        Dim HorizontalScrollBar As Primitives.ScrollBar =
DirectCast(Scl.Template.FindName("PART_HorizontalScrollBar", Scl), Primitives.ScrollBar)
        If (HorizontalScrollBar IsNot Nothing) Then
            With HorizontalScrollBar
                .Height *= 2
            End With
        End If
    End Sub

    ''' <summary>
    ''' Renders InkC at 96 DPI at its ActualWidth by ActualHeight, encodes a JPEG and creates or
    ''' overwrites Fn. Any failure returns False, including a canvas not yet laid out and so of size
    ''' zero.
    ''' </summary>
    Public Function Save(ByVal Fn As String) As Boolean
        Try
            'RenderTargetBitmapオブジェクトの生成
            Dim bmp As RenderTargetBitmap = New RenderTargetBitmap(
             InkC.ActualWidth,
            InkC.ActualHeight,
            96d, 96d, System.Windows.Media.PixelFormats.Default)
            'レンダリング
            bmp.Render(InkC)

            'ビットマップのエンコーダを作成
            Dim encorder As New System.Windows.Media.Imaging.JpegBitmapEncoder
            encorder.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(bmp))
            Using stream As New System.IO.FileStream(Fn, System.IO.FileMode.Create)
                encorder.Save(stream)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' At scale 1 the viewbox takes the canvas's own size, without stretching. Otherwise it is set
    ''' to canvas size times Scale and stretches uniformly. VerticalMode uses the declared Width and
    ''' Height instead of the measured ones and, off scale 1, adopts sc as the new scale.
    ''' </summary>
    Public Sub SetScale(Optional ByVal VerticalMode As Boolean = False, Optional ByVal sc As Double = 0)
        If Scale = 1 Then
            Me.Vbox.Stretch = Stretch.None
            If VerticalMode Then
                Me.Vbox.Width = Me.InkC.Width
                Me.Vbox.Height = Me.InkC.Height
            Else
                If Me.InkC.ActualWidth > 0 Then
                    Me.Vbox.Width = Me.InkC.ActualWidth
                    Me.Vbox.Height = Me.InkC.ActualHeight
                Else
                    Me.Vbox.Width = Me.InkC.Width
                    Me.Vbox.Height = Me.InkC.Height
                End If
            End If
            Me.Scl.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
            Me.Scl.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
        Else
            ' The old viewbox size is kept to hold the view centred. Width is NaN before the first
            ' sizing, which leaves oldw at 0 and selects the first-sizing branch.
            Dim oldw As Integer, oldh As Integer
            If Not Double.IsNaN(Me.Vbox.Width) Then
                oldw = Me.Vbox.Width
                oldh = Me.Vbox.Height
            End If
            If VerticalMode = False Then
                Me.Vbox.Width = Me.InkC.ActualWidth * Scale
                Me.Vbox.Height = Me.InkC.ActualHeight * Scale
            Else
                _Scale = sc
                Me.Vbox.Width = Me.InkC.Width * Scale
                Me.Vbox.Height = Me.InkC.Height * Scale
            End If
            Me.Vbox.Stretch = Stretch.Uniform
            ' Each offset moves by half the growth, so the centre of the view stays put. Growing
            ' from 800 to 1000 wide gives w = 100, so an offset of 300 becomes 400. A side that
            ' was already scrolled to its end stays pinned there.
            If oldw > 0 Then
                Dim h As Double = (Me.Vbox.Height - oldh) / 2
                Dim w As Double = (Me.Vbox.Width - oldw) / 2
                If Scl.ScrollableHeight = Scl.VerticalOffset Then
                    'ScrollViewerが一番下の時
                    Scl.ScrollToBottom()
                ElseIf Scl.VerticalOffset = 0 Then
                    'ScrollViewerが一番上の時
                    Scl.ScrollToTop()
                Else
                    Scl.ScrollToVerticalOffset(Scl.VerticalOffset + h)
                End If
                If Scl.ScrollableWidth = Scl.HorizontalOffset Then
                    'ScrollViewerが一番右の時
                    Scl.ScrollToRightEnd()
                ElseIf Scl.HorizontalOffset = 0 Then
                    'ScrollViewerが一番左の時
                    Scl.ScrollToLeftEnd()
                Else
                    Scl.ScrollToHorizontalOffset(Scl.HorizontalOffset + w)
                End If
            Else
                ' First sizing scrolls to the middle of the content along each axis where it is
                ' larger than the grid.
                If Me.Vbox.Height > Me.Grd.ActualHeight Then
                    Me.Scl.ScrollToVerticalOffset((Me.Vbox.Height - Me.Grd.ActualHeight) / 2)
                End If
                If Me.Vbox.Width > Me.Grd.ActualWidth Then
                    Me.Scl.ScrollToHorizontalOffset((Me.Vbox.Width - Me.Grd.ActualWidth) / 2)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Removes the selected elements and then the selected strokes. Each removal runs in a second
    ''' pass, so the selection is fully read before the canvas changes. Nothing is pushed to the
    ''' undo stack.
    ''' </summary>
    Public Sub DeleteElements()
        Dim DelList As List(Of UIElement) = New List(Of UIElement)
        Dim DelStrokeList As List(Of System.Windows.Ink.Stroke) = New List(Of System.Windows.Ink.Stroke)
        For Each uie As UIElement In Me.InkC.GetSelectedElements
            If TypeOf uie Is ContentControl Then
                Dim dti As KNImageTagItem = DirectCast(DirectCast(uie, ContentControl).Content, Image).Tag
                If Not dti Is Nothing Then
                    If Not dti.ii Is Nothing Then
                        ' For a sound clip, the icon image, both thumbnail names and the .mp3 with
                        ' the same base name are queued. That base name matches the one SetSound
                        ' gives the audio file.
                        If dti.ii.ImageType = Cyvinex.ImageTypeEnum.Sound Then
                            Dim FN As String, MP3 As String
                            FN = dti.FileName
                            MP3 = Path.Combine(Path.GetDirectoryName(FN), Path.GetFileNameWithoutExtension(FN) & ".mp3")
                            RemoveFileList.Add(FN)
                            RemoveFileList.Add(MakeThumbnail.GetThumFileName(FN))
                            RemoveFileList.Add(MakeThumbnail.GetThumFileName500(FN))
                            RemoveFileList.Add(MP3)
                        End If
                    End If
                End If
            End If
            DelList.Add(uie)
        Next
        For Each uie As UIElement In DelList
            Me.InkC.Children.Remove(uie)
        Next
        For Each st As System.Windows.Ink.Stroke In Me.InkC.GetSelectedStrokes
            DelStrokeList.Add(st)
        Next
        For Each st As System.Windows.Ink.Stroke In DelStrokeList
            Me.InkC.Strokes.Remove(st)
        Next
        Me.Owner.WriteLog("オブジェクト削除")
    End Sub
    ''' <summary>
    ''' Keeps only children that are bare Image elements. Pictures placed by SetImage are
    ''' ContentControls, so they go, as do text boxes, sound icons and every stroke.
    ''' </summary>
    Public Sub Clear()
        Dim DelList As List(Of UIElement) = New List(Of UIElement)
        For Each uie As Object In Me.InkC.Children
            If Not TypeOf uie Is Image Then
                DelList.Add(uie)
            End If
        Next
        For Each uie As UIElement In DelList
            Me.InkC.Children.Remove(uie)
        Next
        Me.InkC.Strokes.Clear()
        Me.Owner.WriteLog("ICクリア")
    End Sub
    ''' <summary>
    ''' Does nothing, not even logging, while a text box is among the selected elements.
    ''' </summary>
    Public Sub Undo()
        For Each uie As UIElement In InkC.GetSelectedElements
            If TypeOf uie Is TextBox Then
                Exit Sub
            End If
        Next
        If UndoBufferList.Count > 0 Then
            Try
                ' Entries come from StrokeCollected, SetEllipse, SetRectange, SetText and SetImage.
                ' An entry may refer to an item already removed by Delete or Clear. Any exception
                ' from removing it is swallowed, and the entry is dropped.
                Dim Obj As Object = UndoBufferList.Pop
                If TypeOf (Obj) Is Windows.Ink.Stroke Then
                    Me.InkC.Strokes.Remove(Obj)
                Else
                    Me.InkC.Children.Remove(Obj)
                End If
            Catch ex As Exception

            End Try
        End If
        Me.Owner.WriteLog("Undo")
    End Sub
    ''' <summary>
    ''' Starts a range at p if a move arrives with none. Rect accepts its two corners in any order,
    ''' so dragging up or left still gives a positive-size rectangle.
    ''' </summary>
    Private Sub SetRangePathData(ByVal p As Point)
        If Range Is Nothing Then
            SetNewRange(p)
        End If
        Dim Rect = New Rect(StartPoint, p)
        Dim RectG = New RectangleGeometry(Rect)
        Range.Data = RectG
    End Sub
    ''' <summary>
    ''' Turns the dragged range into a closed ellipse stroke. Returns True without drawing when
    ''' there is no range or it has zero size, and False after storing the message in LastError when
    ''' something throws.
    ''' </summary>
    Private Function SetEllipse() As Boolean
        Try
            If Range Is Nothing Then
                Return True
            ElseIf Range.ActualHeight = 0 Or Range.ActualWidth = 0 Then
                Return True
            End If
            Me.InkC.Children.Remove(Range)
            If Range.Data.Bounds.Height > 0 AndAlso Range.Data.Bounds.Width > 0 Then
                ' The centre and half-sizes of the range bounds are passed with a 0.01 radian
                ' tolerance. Bounds at (100, 50) of 200 by 80 give centre (200, 90) and radii 100
                ' and 40.
                Dim pts As StylusPointCollection = CreateEllipsePoints(
                Range.Data.Bounds.X + Range.Data.Bounds.Width / 2,
                Range.Data.Bounds.Y + Range.Data.Bounds.Height / 2,
                Range.Data.Bounds.Width / 2,
                Range.Data.Bounds.Height / 2, 0.01)
                ' Repeating the first point closes the outline.
                pts.Add(New StylusPoint(pts(0).X, pts(0).Y))
                Dim MyStroke As Stroke = New System.Windows.Ink.Stroke(pts)
                ' A clone, so later pen colour or width changes don't alter the committed shape.
                MyStroke.DrawingAttributes = InkDA.Clone
                InkC.Strokes.Add(MyStroke)
                UndoBufferList.Push(MyStroke)
                DataChange = True
            End If
            Me.Owner.WriteLog("円描画")
            Return True
        Catch ex As Exception
            Me.LastError = ex.Message.ToString
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Turns the range into a closed rectangle stroke through its four corners. It has the same
    ''' early returns and error handling as SetEllipse.
    ''' </summary>
    Private Function SetRectange() As Boolean
        Try
            If Range Is Nothing Then
                Return True
            ElseIf Range.ActualHeight = 0 Or Range.ActualWidth = 0 Then
                Return True
            End If
            Me.InkC.Children.Remove(Range)

            Dim pts As New StylusPointCollection
            pts.Add(New StylusPoint(Range.Data.Bounds.X, Range.Data.Bounds.Y))
            pts.Add(New StylusPoint(Range.Data.Bounds.X + Range.Data.Bounds.Width, Range.Data.Bounds.Y))
            pts.Add(New StylusPoint(Range.Data.Bounds.X + Range.Data.Bounds.Width, Range.Data.Bounds.Y + Range.Data.Bounds.Height))
            pts.Add(New StylusPoint(Range.Data.Bounds.X, Range.Data.Bounds.Y + Range.Data.Bounds.Height))
            pts.Add(New StylusPoint(Range.Data.Bounds.X, Range.Data.Bounds.Y))
            Dim MyStroke As Stroke = New System.Windows.Ink.Stroke(pts)
            MyStroke.DrawingAttributes = InkDA.Clone
            ' Curve fitting and a round tip would soften the corners, so both are switched off for
            ' this stroke only.
            MyStroke.DrawingAttributes.FitToCurve = False
            MyStroke.DrawingAttributes.StylusTip = StylusTip.Rectangle
            InkC.Strokes.Add(MyStroke)
            UndoBufferList.Push(MyStroke)
            DataChange = True
            Me.Owner.WriteLog("四角形描画")
            Return True
        Catch ex As Exception
            Me.LastError = ex.Message.ToString
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Replaces Range with a new black 2-pixel path anchored at p. The geometry stays empty until
    ''' SetRangePathData supplies the second corner.
    ''' </summary>
    Private Sub SetNewRange(ByVal p As Point)
        StartPoint = p
        Range = New Shapes.Path
        Range.Stroke = Brushes.Black
        Range.StrokeThickness = 2
        Range.Data = New RectangleGeometry
        Me.InkC.Children.Add(Range)
        IsRangeDrag = True
    End Sub
    ''' <summary>
    ''' Limits a box starting at x so it stops at the next non-zero column limit to its right, or at
    ''' the canvas width. With Line1 = 300, Line2 = 600 and Line3 = 0, x = 350 gives 600 − 350 =
    ''' 250, and x = 100 gives 300 − 100 = 200.
    ''' </summary>
    Private Sub SetMaxWidth(tbox As TextBox, x As Integer)
        If Me.Line3 > 0 Then
            If x >= Me.Line3 Then
                tbox.MaxWidth = Me.InkC.Width - x
                Exit Sub
            End If
        End If
        If Me.Line2 > 0 Then
            If x >= Me.Line2 Then
                If Me.Line3 > 0 Then
                    tbox.MaxWidth = Me.Line3 - x
                Else
                    tbox.MaxWidth = Me.InkC.Width - x
                End If
                Exit Sub
            End If
        End If
        If Me.Line1 > 0 Then
            If x >= Me.Line1 Then
                If Me.Line2 > 0 Then
                    tbox.MaxWidth = Me.Line2 - x
                Else
                    tbox.MaxWidth = Me.InkC.Width - x
                End If
                Exit Sub
            End If
        End If
        If Me.Line1 > 0 Then
            tbox.MaxWidth = Me.Line1 - x
        Else
            tbox.MaxWidth = Me.InkC.Width - x
        End If
    End Sub

    ''' <summary>
    ''' Stamps the box's KNDateItem tag with the time and user of the edit. Relies on every box
    ''' carrying that tag, as SetText gives it.
    ''' </summary>
    Private Sub TBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        With DirectCast(sender, TextBox)
            Dim dti As KNDateItem
            dti = .Tag
            dti.LastWrite = Now
            dti.Koshinsya = Tantosya
            DataChange = True
        End With
    End Sub

    ''' <summary>
    ''' Places a sound icon at p, sized 5% of the canvas width on both sides. It writes the icon
    ''' image into the patient's Audio folder and raises SoundModeChanged. The icon is not pushed
    ''' onto the undo stack.
    ''' </summary>
    Private Function SetSound(ByVal p As Point) As ContentControl
        Dim CC As ContentControl = New ContentControl
        Dim IMG As New Image
        IMG.Stretch = Stretch.Uniform
        CC.Width = Me.InkC.Width * 0.05
        CC.Height = Me.InkC.Width * 0.05
        Dim kni As New KNImageTagItem
        Dim FN As String, MP As String
        ' A second-resolution timestamp names the icon and audio. File.Copy doesn't overwrite, so
        ' two clips started within the same second throw.
        FN = Now.ToString("yyyyMMddHHmmss")
        If Not Directory.Exists(Path.Combine(gr.GetPatientFolder(Me.KI.KaruteNo), "Audio")) Then
            Try
                Directory.CreateDirectory(Path.Combine(gr.GetPatientFolder(Me.KI.KaruteNo), "Audio"))
            Catch ex As Exception

            End Try
        End If
        MP = Path.Combine(gr.GetPatientFolder(Me.KI.KaruteNo), "Audio", FN & ".jpg")
        ' A failed folder creation above is ignored and surfaces here as a copy exception.
        System.IO.File.Copy(Path.Combine(AppPath, "kn_rec.jpg"), MP)
        Dim BI As New BitmapImage()
        ReadBitmapImageFromStream(BI, MP)
        IMG.Source = BI
        Dim ii As New ImageInfomation
        ii.ImageType = ImageTypeEnum.Sound
        ii.ExeID = ExeIDEnum.Other
        ii.ID = FN
        ii.ImageDate = Today
        ii.KNo = Me.KI.KaruteNo
        ' Only the audio file name is stored. ImageDoubleClick resolves it against the icon's
        ' folder.
        ii.SourceFile = FN & ".mp3"
        kni.ii = ii
        kni.FileName = MP
        IMG.Tag = kni
        CC.Content = IMG
        Dim knd As New KNDateItem
        knd.LastWrite = Now
        knd.Torokubi = Now
        knd.Torokusya = Tantosya
        knd.Koshinsya = Tantosya
        CC.Tag = knd
        InkCanvas.SetTop(CC, p.Y)
        InkCanvas.SetLeft(CC, p.X)
        Me.InkC.Children.Add(CC)
        Me.Owner.WriteLog("音声開始")
        DataChange = True
        AddHandler CC.MouseDoubleClick, AddressOf ImageDoubleClick
        RaiseEvent SoundModeChanged(kni, New EventArgs)
        Return CC
    End Function
    ''' <summary>
    ''' Applies the same manipulation rule as the Mode setter, so it also holds when EditingMode is
    ''' changed directly on InkC.
    ''' </summary>
    Private Sub InkC_EditingModeChanged(sender As Object, e As RoutedEventArgs) Handles InkC.EditingModeChanged
        If Me.InkC.EditingMode = InkCanvasEditingMode.Select Or Me.InkC.EditingMode = InkCanvasEditingMode.Ink Or Me.InkC.EditingMode = InkCanvasEditingMode.EraseByPoint Then
            Me.Grd.IsManipulationEnabled = False
            Me.Vbox.IsManipulationEnabled = False
            Me.InkC.IsManipulationEnabled = False
        Else
            Me.Grd.IsManipulationEnabled = True
            Me.Vbox.IsManipulationEnabled = True
            Me.InkC.IsManipulationEnabled = True
        End If
    End Sub

#Region "イベント"
    ''' <summary>
    ''' Promoted mouse-up events that arrive during a stylus or touch contact are ignored, because
    ''' the stylus and touch up handlers already act on them. Otherwise the active tool decides what
    ''' is committed at the release point.
    ''' </summary>
    Private Sub InkC_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles InkC.MouseUp
        If NowStylus Or NowTouch Then
            Exit Sub
        End If
        Dim p As Point = e.GetPosition(sender)
        If Me.TextMode Then
            ' SetText is not awaited, so the events below fire as soon as SetText first awaits or
            ' completes.
            Me.SetText(p)
            RaiseEvent ChangeToSelect(Nothing, New EventArgs)
            e.Handled = True
        ElseIf RecTextMode Then
            Me.SetText(p)
            RaiseEvent ChangeToRecStopActive(Nothing, New EventArgs)
            RaiseEvent ChangeToSelect(Nothing, New EventArgs)
            e.Handled = True
        ElseIf Me.SoundMode Then
            Me.SetSound(p)
            e.Handled = True
        ElseIf Me.TimeStampMode Then
            Me.SetTimeStamp(p)
            e.Handled = True
        ElseIf FileMode Then
            ' With Shishiki set, the file is shown as is. Otherwise it is copied into the patient
            ' folder together with SourceFile.
            If Me.Shishiki <> "" Then
                Me.SetImage(p, ImgFile)
            Else
                Me.SetImage(p, ImgFile, , SourceFile, True)
            End If
            DataChange = True
            e.Handled = True
        ElseIf Me.RangeMode Then
            IsRangeDrag = False
            If _RecMode Then
                Me.SetRectange()
            ElseIf _EllMode Then
                Me.SetEllipse()
            End If
        ElseIf Me.Mode = InkCanvasEditingMode.Ink Then
            ' Reduces the last stroke to its endpoints. Copies of the first and last points are
            ' appended, then points are dropped from the front until two remain. Points P0..P5
            ' become P0..P5, P0, P5, then just P0 and P5.
            If Me.LineMode = True Then
                If InkC.Strokes.Count > 0 Then
                    Dim st As System.Windows.Ink.Stroke = Me.InkC.Strokes(Me.InkC.Strokes.Count - 1)
                    Dim np As StylusPoint = New StylusPoint(st.StylusPoints(0).X, st.StylusPoints(0).Y)
                    Dim np2 As StylusPoint = New StylusPoint(st.StylusPoints(st.StylusPoints.Count - 1).X, st.StylusPoints(st.StylusPoints.Count - 1).Y)
                    st.StylusPoints.Add(np)
                    st.StylusPoints.Add(np2)
                    Do While st.StylusPoints.Count >= 3
                        st.StylusPoints.RemoveAt(0)
                    Loop
                End If
            End If
        End If
        ' Restores the resting width after a press had switched InkDA to DrawPenWidth.
        Me.InkDA.Width = WindowPenWidth
        Me.InkDA.Height = WindowPenWidth
    End Sub
    ''' <summary>
    ''' Acts only on a contact that Grd_PreviewTouchDown marked with NowTouch. The tool dispatch is
    ''' the same as for mouse-up, and at the end the pinch flag and pen width are reset.
    ''' </summary>
    Private Sub InkC_TouchUp(sender As Object, e As TouchEventArgs) Handles InkC.TouchUp
        If TouchMode = True And NowTouch = True Then
            Dim p As Point = e.GetTouchPoint(sender).Position
            If Me.TextMode Then
                Me.SetText(p)
                RaiseEvent ChangeToSelect(Nothing, New EventArgs)
                e.Handled = True
            ElseIf RecTextMode Then
                Me.SetText(p)
                RaiseEvent ChangeToRecStopActive(Nothing, New EventArgs)
                RaiseEvent ChangeToSelect(Nothing, New EventArgs)
                e.Handled = True
            ElseIf Me.SoundMode = True Then
                Me.SetSound(p)
                e.Handled = True
            ElseIf Me.TimeStampMode Then
                Me.SetTimeStamp(p)
                e.Handled = True
            ElseIf FileMode Then
                If Me.Shishiki <> "" Then
                    Me.SetImage(p, ImgFile)
                Else
                    Me.SetImage(p, ImgFile, , SourceFile, True)
                End If
                DataChange = True
                e.Handled = True
            ElseIf Me.RangeMode = True Then
                IsRangeDrag = False
                If _RecMode Then
                    Me.SetRectange()
                ElseIf _EllMode Then
                    Me.SetEllipse()
                End If
            ElseIf Me.Mode = InkCanvasEditingMode.Ink Then
                If Me.LineMode = True Then
                    If InkC.Strokes.Count > 0 Then
                        Dim st As System.Windows.Ink.Stroke = Me.InkC.Strokes(Me.InkC.Strokes.Count - 1)
                        Dim np As StylusPoint = New StylusPoint(st.StylusPoints(0).X, st.StylusPoints(0).Y)
                        Dim np2 As StylusPoint = New StylusPoint(st.StylusPoints(st.StylusPoints.Count - 1).X, st.StylusPoints(st.StylusPoints.Count - 1).Y)
                        st.StylusPoints.Add(np)
                        st.StylusPoints.Add(np2)
                        Do While st.StylusPoints.Count >= 3
                            st.StylusPoints.RemoveAt(0)
                        Loop
                    End If
                End If
            End If
            Me.NowTouch = False
            Me.NowDelta = False
            Me.InkDA.Width = WindowPenWidth
            Me.InkDA.Height = WindowPenWidth
        End If
    End Sub
    Private Sub InkC_StylusUp(sender As Object, e As StylusEventArgs) Handles InkC.StylusUp
        If StylusMode = True And NowStylus = True Then
            ' Uses the first stylus point of the up packet as the release position.
            Dim p As Point = e.GetStylusPoints(sender)(0).ToPoint()
            If Me.TextMode Then
                Me.SetText(p)
                RaiseEvent ChangeToSelect(Nothing, New EventArgs)
                e.Handled = True
            ElseIf RecTextMode Then
                Me.SetText(p)
                RaiseEvent ChangeToRecStopActive(Nothing, New EventArgs)
                RaiseEvent ChangeToSelect(Nothing, New EventArgs)
                e.Handled = True
            ElseIf Me.SoundMode = True Then
                Me.SetSound(p)
                e.Handled = True
            ElseIf Me.TimeStampMode = True Then
                Me.SetTimeStamp(p)
                e.Handled = True
            ElseIf FileMode Then
                If Me.Shishiki <> "" Then
                    Me.SetImage(p, ImgFile)
                Else
                    Me.SetImage(p, ImgFile, , SourceFile, True)
                End If
                DataChange = True
                e.Handled = True
            ElseIf Me.RangeMode = True Then
                IsRangeDrag = False
                If _RecMode Then
                    Me.SetRectange()
                ElseIf _EllMode Then
                    Me.SetEllipse()
                End If
            ElseIf Me.Mode = InkCanvasEditingMode.Ink Then
                If Me.LineMode = True Then
                    If InkC.Strokes.Count > 0 Then
                        Dim st As System.Windows.Ink.Stroke = Me.InkC.Strokes(Me.InkC.Strokes.Count - 1)
                        Dim np As StylusPoint = New StylusPoint(st.StylusPoints(0).X, st.StylusPoints(0).Y)
                        Dim np2 As StylusPoint = New StylusPoint(st.StylusPoints(st.StylusPoints.Count - 1).X, st.StylusPoints(st.StylusPoints.Count - 1).Y)
                        st.StylusPoints.Add(np)
                        st.StylusPoints.Add(np2)
                        Do While st.StylusPoints.Count >= 3
                            st.StylusPoints.RemoveAt(0)
                        Loop
                    End If
                End If
            End If
            Me.NowStylus = False
            Me.InkDA.Width = WindowPenWidth
            Me.InkDA.Height = WindowPenWidth
        End If
    End Sub
    Private Sub InkC_StrokeErased(sender As Object, e As RoutedEventArgs) Handles InkC.StrokeErased
        DataChange = True
    End Sub
    ''' <summary>
    ''' The collected stroke is the last one in InkC.Strokes when this fires, so that entry is the
    ''' one pushed for undo.
    ''' </summary>
    Private Sub InkC_StrokeCollected(sender As Object, e As InkCanvasStrokeCollectedEventArgs) Handles InkC.StrokeCollected
        Me.Owner.WriteLog("ストローク")
        UndoBufferList.Push(Me.InkC.Strokes(Me.InkC.Strokes.Count - 1))
        DataChange = True
    End Sub
    ''' <summary>
    ''' In range mode each left press discards the previous rubber band and anchors a new one.
    ''' Presses that are part of a stylus or touch contact are ignored.
    ''' </summary>
    Private Sub InkC_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles InkC.MouseDown
        If MouseMode And Not NowTouch And Not NowStylus Then
            If e.LeftButton = MouseButtonState.Pressed Then
                If Me.RangeMode = True Then
                    If Not Range Is Nothing Then
                        Me.InkC.Children.Remove(Range)
                        Range = Nothing
                    End If
                    SetNewRange(e.GetPosition(Me.InkC))
                End If
            End If
            Me.Owner.WriteLog("マウスダウン")
        End If
    End Sub
    Private Sub InkC_TouchDown(sender As Object, e As TouchEventArgs) Handles InkC.TouchDown
        If TouchMode And Not NowStylus Then
            If Me.RangeMode = True Then
                If Not Range Is Nothing Then
                    Me.InkC.Children.Remove(Range)
                    Range = Nothing
                End If
                Me.SetNewRange(e.GetTouchPoint(Me.InkC).Position)
            End If
            Me.Owner.WriteLog("タッチダウン")
        End If
    End Sub

    Private Sub InkC_StylusDown(sender As Object, e As StylusDownEventArgs) Handles InkC.StylusDown
        If StylusMode And Not NowTouch Then
            If Me.RangeMode = True Then
                If Not Range Is Nothing Then
                    Me.InkC.Children.Remove(Range)
                    Range = Nothing
                End If
                Me.SetNewRange(e.GetPosition(Me.InkC))
            End If
            Me.Owner.WriteLog("スタイラスダウン")
        End If
    End Sub

    ''' <summary>
    ''' Runs before the canvas handlers. It sets the pen to DrawPenWidth for the coming stroke and,
    ''' in move mode, records the press point and current scroll offsets for panning.
    ''' </summary>
    Private Sub Grd_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles Grd.PreviewMouseDown
        If MouseMode And Not NowTouch And Not NowStylus Then
            Me.InkDA.Width = Me.DrawPenWidth
            Me.InkDA.Height = Me.DrawPenWidth
            If e.LeftButton = MouseButtonState.Pressed Then
                If Me.MoveMode = True Then
                    StartPoint = e.GetPosition(sender)
                    NowDelta = False
                    VOffset = Me.Scl.VerticalOffset
                    HOffset = Me.Scl.HorizontalOffset
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Marks a touch contact, sets the pen width and records panning anchors like the mouse
    ''' version. It also tracks finger ids.
    ''' </summary>
    Private Sub Grd_PreviewTouchDown(sender As Object, e As TouchEventArgs) Handles Grd.PreviewTouchDown
        If TouchMode And Not NowStylus Then
            NowTouch = True
            Me.InkDA.Width = Me.DrawPenWidth
            Me.InkDA.Height = Me.DrawPenWidth
            If Me.MoveMode = True Then
                StartPoint = e.GetTouchPoint(sender).Position
                NowDelta = False
                VOffset = Me.Scl.VerticalOffset
                HOffset = Me.Scl.HorizontalOffset
            End If
            If dec.IndexOf(e.TouchDevice.Id) = -1 Then
                dec.Add(e.TouchDevice.Id)
            End If
            ' A second finger while any editing mode other than None is active switches the host
            ' to move mode through its command. The two-finger gesture then pans or zooms rather
            ' than inks.
            If dec.Count > 1 Then
                If Me.InkC.EditingMode <> 0 Then
                    Me.Owner.CmdEdit_Click(Me.Owner.CmdMove, Nothing)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Forgets the lifted finger, so the count in Grd_PreviewTouchDown reflects the fingers still
    ''' down.
    ''' </summary>
    Private Sub Grd_TouchUp(sender As Object, e As TouchEventArgs) Handles Grd.TouchUp
        dec.Remove(e.TouchDevice.Id)
    End Sub
    Private Sub Grd_PreviewStylusDown(sender As Object, e As StylusDownEventArgs) Handles Grd.PreviewStylusDown
        If StylusMode And Not NowTouch Then
            NowStylus = True
            Me.InkDA.Width = Me.DrawPenWidth
            Me.InkDA.Height = Me.DrawPenWidth
            If Me.MoveMode = True Then
                StartPoint = e.GetPosition(sender)
                NowDelta = False
                VOffset = Me.Scl.VerticalOffset
                HOffset = Me.Scl.HorizontalOffset
            End If
        End If
    End Sub
    Private Sub InkC_MouseMove(sender As Object, e As MouseEventArgs) Handles InkC.MouseMove
        If MouseMode And Not NowTouch And Not NowStylus Then
            If e.LeftButton = MouseButtonState.Pressed Then
                If Me.RangeMode = True Then
                    Dim Pt As Point = e.GetPosition(sender)
                    SetRangePathData(Pt)
                End If
            End If
        End If
    End Sub
    Private Sub InkC_StylusMove(sender As Object, e As StylusEventArgs) Handles InkC.StylusMove
        If StylusMode And Not NowTouch Then
            If Me.RangeMode = True Then
                Dim Pt As Point = e.GetPosition(sender)
                SetRangePathData(Pt)
            End If
        End If
    End Sub
    Private Sub InkC_TouchMove(sender As Object, e As TouchEventArgs) Handles InkC.TouchMove
        If TouchMode And Not NowStylus Then
            If Me.RangeMode = True Then
                Dim Pt As Point = e.GetTouchPoint(sender).Position
                SetRangePathData(Pt)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Scroll offset = offset at press + (press position − current position). With a press at y
    ''' 200, the pointer at 150 and VOffset 300, the view scrolls to 350, so the content follows the
    ''' drag.
    ''' </summary>
    Private Sub Grd_MouseMove(sender As Object, e As MouseEventArgs) Handles Grd.MouseMove
        If MouseMode And Not NowDelta And Not NowTouch And Not NowStylus Then
            If e.LeftButton = MouseButtonState.Pressed Then
                If Me.MoveMode = True And Not Double.IsNaN(_Scale) Then
                    Dim scrollbar As Primitives.ScrollBar =
                    DirectCast(Scl.Template.FindName("PART_VerticalScrollBar", Scl), Primitives.ScrollBar)
                    Dim Pt As Point = e.GetPosition(sender)
                    ' Positions in a band twice the vertical bar's width along the right and
                    ' bottom edges don't pan. Both bands use that bar's width.
                    If (Me.Grd.ActualWidth - scrollbar.Width * 2 <= Pt.X) Then
                    ElseIf (Me.Grd.ActualHeight - scrollbar.Width * 2 <= Pt.Y) Then
                    Else
                        Dim dy As Double = (Me.StartPoint.Y - Pt.Y)
                        Scl.ScrollToVerticalOffset(VOffset + dy)
                        Dim dx As Double = (Me.StartPoint.X - Pt.X)
                        Scl.ScrollToHorizontalOffset(HOffset + dx)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stylus panning uses the same formula as the mouse. It is skipped during a pinch and in
    ''' panning mode.
    ''' </summary>
    Private Sub Grd_StylusMove(sender As Object, e As StylusEventArgs) Handles Grd.StylusMove
        If StylusMode And Not NowTouch Then
            If NowDelta Then
                Exit Sub
            End If
            If (Me.MoveMode = True And Not Double.IsNaN(_Scale)) And Not Me.PanningMode Then
                Dim Pt As Point = e.GetPosition(sender)
                Dim dy As Double = (Me.StartPoint.Y - Pt.Y)
                Scl.ScrollToVerticalOffset(VOffset + dy)
                Dim dx As Double = (Me.StartPoint.X - Pt.X)
                Scl.ScrollToHorizontalOffset(HOffset + dx)
            End If
        End If
    End Sub
    Private Sub Grd_TouchMove(sender As Object, e As TouchEventArgs) Handles Grd.TouchMove
        If TouchMode And Not NowStylus Then
            If NowDelta Then
                Exit Sub
            End If
            If (Me.MoveMode = True And Not Double.IsNaN(_Scale)) And Not Me.PanningMode Then
                ' Only a single finger pans. With two fingers, InkC_ManipulationDelta zooms
                ' instead.
                If Me.Grd.TouchesOver.Count < 2 Then
                    Dim Pt As Point = e.GetTouchPoint(sender).Position
                    Dim dy As Double = (Me.StartPoint.Y - Pt.Y)
                    Scl.ScrollToVerticalOffset(VOffset + dy)
                    Dim dx As Double = (Me.StartPoint.X - Pt.X)
                    Scl.ScrollToHorizontalOffset(HOffset + dx)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Ends the pinch, so panning by single-finger moves works again.
    ''' </summary>
    Private Sub InkC_ManipulationCompleted(sender As Object, e As ManipulationCompletedEventArgs) Handles InkC.ManipulationCompleted
        NowDelta = False
    End Sub
    ''' <summary>
    ''' Measures manipulation relative to InkC and clears the zoom direction lock for the new
    ''' gesture.
    ''' </summary>
    Private Sub InkC_ManipulationStarting(sender As Object, e As ManipulationStartingEventArgs) Handles InkC.ManipulationStarting
        If Me.PanningMode Then
            Exit Sub
        End If
        e.ManipulationContainer = InkC
        DeltaKbn = 0
    End Sub

    ''' <summary>
    ''' Zooms only with exactly two touches. The delta is the larger axis factor if that exceeds 1,
    ''' else the smaller one. The first non-1 delta fixes the direction and opposite deltas are
    ''' ignored until the gesture ends. Scale stays within 0.1 to 3: 2.5 times 1.4 gives 3.5,
    ''' clamped to 3.
    ''' </summary>
    Private Sub InkC_ManipulationDelta(sender As Object, e As ManipulationDeltaEventArgs) Handles InkC.ManipulationDelta
        If PanningMode Then Exit Sub
        If Me.InkC.TouchesOver.Count <> 2 Then
            Exit Sub
        End If
        Dim xscale As Double, yscale As Double, nscale As Double
        xscale = Math.Max(e.DeltaManipulation.Scale.X, e.DeltaManipulation.Scale.Y)
        yscale = Math.Min(e.DeltaManipulation.Scale.X, e.DeltaManipulation.Scale.Y)
        NowDelta = True
        nscale = 1
        If xscale > 1 Then
            nscale = xscale
        Else
            nscale = yscale
        End If
        If nscale <> 1 Then
            If DeltaKbn = 0 Then
                If nscale > 1 Then
                    DeltaKbn = 1
                Else
                    DeltaKbn = 2
                End If
            ElseIf DeltaKbn = 1 And nscale < 1 Then
                Exit Sub
            ElseIf DeltaKbn = 2 And nscale > 1 Then
                Exit Sub
            End If
            _Scale *= nscale
            If _Scale > 3 Then
                _Scale = 3
            End If
            If _Scale < 0.1 Then
                _Scale = 0.1
            End If
            Me.SetScale()
        End If
    End Sub
    ''' <summary>
    ''' Only Ctrl alone (the modifiers must equal Control exactly) zooms, in steps of 0.1. A step
    ''' that would leave 0.1 to 3 is skipped entirely, so from 2.95 no further step is taken. The
    ''' event is marked handled in every Ctrl case, so the scroll viewer doesn't also scroll.
    ''' </summary>
    Private Sub Grd_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs) Handles Grd.PreviewMouseWheel
        If Keyboard.Modifiers = ModifierKeys.Control Then
            Dim nc As Double
            If e.Delta > 0 Then
                If Scale + 0.1 > 3 Then
                    nc = 0
                Else
                    nc = 0.1
                End If
            Else
                If Scale - 0.1 < 0.1 Then
                    nc = 0
                Else
                    nc = -0.1
                End If
            End If
            If nc <> 0 Then
                Me.Scale += nc
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Accepts only the "ImageItem" format, whose data is a Button with an ImageListItem in its
    ''' Tag. The picture is placed at the drop point from its own file, without copying.
    ''' </summary>
    Private Sub InkC_Drop(sender As Object, e As DragEventArgs) Handles InkC.Drop
        If e.Data.GetDataPresent("ImageItem") Then
            Dim ili As NImageList.ImageListItem = DirectCast(e.Data.GetData("ImageItem"), Button).Tag
            Dim p As Point = e.GetPosition(DirectCast(sender, InkCanvas))
            Me.SetImage(p, ili.FileName, ili.ImageInfo)
            Me.Owner.WriteLog("画像ドロップ")
            DataChange = True
        End If
    End Sub

    ''' <summary>
    ''' Opens whatever backs a double-clicked picture or sound icon. A SourceFile that isn't .xml is
    ''' opened from the icon's folder, or a message names the missing path. Otherwise ExeID selects
    ''' a program from the application folder that receives the patient number and image date, a PDF
    ''' with the image's base name, or the image file itself. Nothing happens when the tag has no
    ''' ImageInfomation.
    ''' </summary>
    Public Sub ImageDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Dim khi As KNImageTagItem = DirectCast(DirectCast(sender, ContentControl).Content, Image).Tag
        If khi.ii IsNot Nothing Then
            If khi.ii.SourceFile <> "" AndAlso Path.GetExtension(khi.ii.SourceFile).ToLower <> ".xml" Then
                Dim s As String = Path.GetDirectoryName(khi.FileName)
                If System.IO.File.Exists(System.IO.Path.Combine(s, khi.ii.SourceFile)) Then
                    Process.Start(System.IO.Path.Combine(s, khi.ii.SourceFile))
                Else
                    System.Windows.MessageBox.Show("ソースファイルがありません" & vbNewLine & Path.Combine(s, khi.ii.SourceFile), "確認", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
                Exit Sub
            End If
            Dim MainFolder = gr.GetApplicationFolder
            ' Each program gets the arguments /p, /c with the patient number and /d with the image
            ' date. The Quotation branch adds /i with the item ID.
            If khi.ii.ExeID = ExeIDEnum.Plaque Then
                Process.Start(NFil.GetFullPath(MainFolder, "Plaque.exe"), "/p /c " & gr.GetPatientNo(Me.KI.KaruteNo) & " /d " & khi.ii.ImageDate)
            ElseIf khi.ii.ExeID = ExeIDEnum.Pocket Then
                Process.Start(NFil.GetFullPath(MainFolder, "Pocket.exe"), "/p /c " & gr.GetPatientNo(Me.KI.KaruteNo) & " /d " & khi.ii.ImageDate)
            ElseIf khi.ii.ExeID = ExeIDEnum.RC Then
                Process.Start(NFil.GetFullPath(MainFolder, "RC.exe"), "/p /c " & gr.GetPatientNo(Me.KI.KaruteNo) & " /d " & khi.ii.ImageDate)
            ElseIf khi.ii.ExeID = ExeIDEnum.KokuJyoho Then
                Process.Start(NFil.GetFullPath(MainFolder, "KokuJyoho.exe"), "/p /c " & gr.GetPatientNo(Me.KI.KaruteNo) & " /d " & khi.ii.ImageDate)
            ElseIf khi.ii.ExeID = ExeIDEnum.Diagnodent Then
                Process.Start(NFil.GetFullPath(MainFolder, "Diagnodent.exe"), "/p /c " & gr.GetPatientNo(Me.KI.KaruteNo) & " /d " & khi.ii.ImageDate)
            ElseIf khi.ii.ExeID = ExeIDEnum.EuroPerio Then
                Process.Start(NFil.GetFullPath(MainFolder, "EuroPerio.exe"), "/p /c " & gr.GetPatientNo(Me.KI.KaruteNo) & " /d " & khi.ii.ImageDate)
            ElseIf khi.ii.ExeID = ExeIDEnum.Quotation Then
                Process.Start(NFil.GetFullPath(MainFolder, "Quotation.exe"), "/p /c " & gr.GetPatientNo(Me.KI.KaruteNo) & " /d " & khi.ii.ImageDate & " /i " & khi.ii.ID)
            ElseIf khi.ii.ExeID = ExeIDEnum.Pdf Then
                ' The PDF is expected beside the image with the same base name, for example
                ' 20240101.jpg and 20240101.pdf in one folder.
                If NFil.FileExt(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(khi.FileName), System.IO.Path.GetFileNameWithoutExtension(khi.FileName) & ".pdf")) Then
                    Process.Start(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(khi.FileName), System.IO.Path.GetFileNameWithoutExtension(khi.FileName) & ".pdf"))
                Else
                    MessageBox.Show("PDFファイルがありません", "ファイルエラー", MessageBoxButton.OK, MessageBoxImage.Information)
                End If
            Else
                Process.Start(khi.FileName)
            End If
        End If
    End Sub

#End Region
#Region "エリプス作成"
    ''' <summary>
    ''' Left and Top are added to every point as an offset, and SetEllipse passes the ellipse centre
    ''' there. ellWidth and ellHeight are used as radii, not full sizes.
    ''' </summary>
    Private Function CreateEllipsePoints(ByVal Left As Double,
                            ByVal Top As Double,
                            ByVal ellWidth As Double,
                            ByVal ellHeight As Double,
                            ByVal maxAngleErrorRadians As Double) As _
        StylusPointCollection
        ' get the thetas at which to place points
        Dim thetas As IEnumerable(Of Double) =
            CreateEllipseThetas(maxAngleErrorRadians, ellWidth, ellHeight)
        Dim pts As New StylusPointCollection()
        For Each theta As Double In thetas
            Dim pt As StylusPoint =
                 GetPointOnEllipse(theta, ellWidth, ellHeight)
            pt.X += Left
            pt.Y += Top
            pts.Add(pt)
        Next theta

        Return pts
    End Function
    ''' <summary>
    ''' Subdivides the first quadrant adaptively, mirrors it into the second quadrant, then shifts
    ''' both by π to cover the lower half. Flat parts of the ellipse get few points and sharply bent
    ''' parts get more.
    ''' </summary>
    Private Function CreateEllipseThetas(ByVal maxAngleErrorRadians As Double,
            ByVal ellWidth As Double,
            ByVal ellHeight As Double) As _
        IEnumerable(Of Double)
        Const startTheta As Double = 0
        Const endTheta As Double = Math.PI / 2
        Dim startPrimeAngle As Double = Math.PI / 2
        Dim endPrimeAngle As Double = 0.0

        Dim firstPass As Double() =
            RecursiveCreateEllipsePoints(startTheta, endTheta,
            maxAngleErrorRadians, ellWidth / ellHeight, startPrimeAngle, endPrimeAngle).ToArray()
        ' π minus the first pass read backwards keeps the angles ascending. For example, an angle
        ' of 0.3 maps to π − 0.3.
        Dim secondPass(firstPass.Length - 1) As Double
        For i As Integer = 0 To firstPass.Length - 1
            secondPass(i) = Math.PI - firstPass(firstPass.Length - i - 1)
        Next i
        Dim thirdPass As IEnumerable(Of Double) =
            firstPass.Concat(secondPass)
        ' Adding π to every angle of the upper half yields the lower half in the same ascending
        ' order.
        Return thirdPass.Concat(thirdPass.Select(Function(theta) theta +
             Math.PI))
    End Function

    ''' <summary>
    ''' Compares the chord direction of a segment, adjusted by the width-to-height ratio, with the
    ''' tangent angles at both ends. If both differ by less than the tolerance, only the segment's
    ''' end angle is returned; otherwise the segment is halved and each half is checked. For the
    ''' whole quadrant with ratio 2, the chord gives atan2(1, 2) ≈ 0.464 against a start angle of
    ''' π/2, so it splits.
    ''' </summary>
    Private Function RecursiveCreateEllipsePoints(ByVal startTheta As Double,
            ByVal endTheta As Double, ByVal maxAngleError As Double,
            ByVal widthHeightRatio As Double,
            ByVal startPrimeAngle As Double, ByVal endPrimeAngle As Double) As _
        IEnumerable(Of Double)
        'Called by CreateEllipseThetas.

        Dim x As Double = Math.Cos(startTheta) - Math.Cos(endTheta)
        Dim y As Double = Math.Sin(endTheta) - Math.Sin(startTheta)
        'Calculate the angle, making sure that the ratio of the width
        'to the height of the ellipse is taken into account.
        Dim midPrimeAngle As Double = Math.Atan2(y, x * widthHeightRatio)
        'If the angles are within tolerance, then consider them good.
        If Math.Abs(midPrimeAngle - startPrimeAngle) < maxAngleError AndAlso
            Math.Abs(midPrimeAngle - endPrimeAngle) < maxAngleError Then
            Return {endTheta}
        Else
            Dim midTheta As Double = (startTheta + endTheta) * 0.5
            Dim addlStartPrimeAngle As Double = GetPrimeAngle(midTheta,
                widthHeightRatio)
            Dim pts1 As IEnumerable(Of Double) =
                RecursiveCreateEllipsePoints(startTheta, midTheta,
                    maxAngleError, widthHeightRatio, startPrimeAngle, addlStartPrimeAngle)
            Dim pts2 As IEnumerable(Of Double) =
                    RecursiveCreateEllipsePoints(midTheta, endTheta, maxAngleError,
            widthHeightRatio, addlStartPrimeAngle, endPrimeAngle)
            Return pts1.Concat(pts2)
        End If
    End Function
    ''' <summary>
    ''' Tangent angle at theta for the given ratio. With ratio 2 and theta = π/4, tan is 1, so the
    ''' result is atan(0.5) ≈ 0.464. Near π/2 it approaches 0, the end angle CreateEllipseThetas
    ''' starts from.
    ''' </summary>
    Private Function GetPrimeAngle(ByVal theta As Double,
                        ByVal widthHeightRatio As Double) As _
        Double
        Return Math.Atan(1 / (Math.Tan(theta) * widthHeightRatio))
    End Function
    ''' <summary>
    ''' Point on an ellipse centred at the origin with radii ellWidth and ellHeight.
    ''' </summary>
    Private Function GetPointOnEllipse(ByVal theta As Double,
            ByVal ellWidth As Double, ByVal ellHeight As Double) As StylusPoint
        Dim x As Double = ellWidth * Math.Cos(theta)
        Dim y As Double = ellHeight * Math.Sin(theta)
        Return New StylusPoint(x, y)
    End Function
#End Region
    ''' <summary>
    ''' Counts the non-zero column limits and refuses to erase any stroke whose index is below that
    ''' count. With Line1 and Line2 set, strokes 0 and 1 cannot be erased.
    ''' </summary>
    Private Sub InkC_StrokeErasing(sender As Object, e As InkCanvasStrokeErasingEventArgs) Handles InkC.StrokeErasing
        Dim c As Integer = 0
        If Line1 > 0 Then c += 1
        If Line2 > 0 Then c += 1
        If Line3 > 0 Then c += 1
        If Me.InkC.Strokes.IndexOf(e.Stroke) < c Then
            e.Cancel = True
        End If
    End Sub
    Private Sub InkC_SelectionMoving(sender As Object, e As InkCanvasSelectionEditingEventArgs) Handles InkC.SelectionMoving
    End Sub

    ''' <summary>
    ''' The SDK raises this off the UI thread, so the update is posted to the dispatcher. A final
    ''' phrase is appended to RecString for good.
    ''' </summary>
    Private Sub recognizer_Recognized(sender As Object, e As Microsoft.CognitiveServices.Speech.SpeechRecognitionEventArgs) Handles recognizer.Recognized
        Me.Dispatcher.BeginInvoke(Sub()
                                      RecString &= e.Result.Text
                                      If Not RecText Is Nothing Then
                                          RecText.Text = RecString
                                      End If
                                  End Sub)
    End Sub

    ''' <summary>
    ''' Interim results are shown after the finalized text without being stored, so the next result
    ''' replaces them. With "hello " stored and the partial "wor", the box shows "hello wor".
    ''' </summary>
    Private Sub recognizer_Recognizing(sender As Object, e As Microsoft.CognitiveServices.Speech.SpeechRecognitionEventArgs) Handles recognizer.Recognizing
        Me.Dispatcher.BeginInvoke(Sub()
                                      If Not RecText Is Nothing Then
                                          RecText.Text = RecString & e.Result.Text
                                      End If
                                  End Sub)
    End Sub

    ''' <summary>
    ''' Stops continuous recognition if a recognizer exists, then detaches RecText so late results
    ''' are dropped. It also stops the owner's recording when one is running. RecString is not
    ''' cleared here; SetText resets it at the next dictation.
    ''' </summary>
    Public Async Function StopRecongizer() As Task(Of Boolean)
        If Not recognizer Is Nothing Then
            Await recognizer.StopContinuousRecognitionAsync
        End If
        RecText = Nothing
        If Owner.IsRecording = True Then
            Await Owner.StopRecording()
        End If
        RaiseEvent ChangeToRecTextStop(Nothing, New EventArgs)
        Me.Owner.WriteLog("音声認識終了")
        Return True
    End Function
    ''' <summary>
    ''' Delete removes the selection unless a text box has focus in the owner window, in which case
    ''' the key edits the text.
    ''' </summary>
    Private Sub Grd_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Grd.PreviewKeyDown
        If e.Key = Key.Delete Then
            If TypeOf FocusManager.GetFocusedElement(Me.Owner) Is TextBox Then
                Exit Sub
            End If
            Me.DeleteElements()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' After a drag, each moved text box gets its width limit recomputed for its new left edge, so
    ''' text wraps at the column it now sits in.
    ''' </summary>
    Private Sub InkC_SelectionMoved(sender As Object, e As EventArgs) Handles InkC.SelectionMoved
        For Each uie As UIElement In Me.InkC.GetSelectedElements
            If TypeOf uie Is TextBox Then
                Dim tbox As TextBox = DirectCast(uie, TextBox)
                Dim x As Integer = InkCanvas.GetLeft(tbox)
                SetMaxWidth(tbox, x)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Cancels the whole selection change if it would include BKCC or a shielded stroke. Stroke 0,
    ''' 1 or 2 is shielded when Line1, Line2 or Line3 respectively is non-zero.
    ''' </summary>
    Private Sub InkC_SelectionChanging(sender As Object, e As InkCanvasSelectionChangingEventArgs) Handles InkC.SelectionChanging
        Dim selElms As System.Collections.ObjectModel.ReadOnlyCollection(Of
            UIElement) = e.GetSelectedElements()
        If (selElms IsNot Nothing AndAlso selElms.Count > 0 AndAlso Not BKCC Is Nothing) Then
            For Each el In selElms
                If el Is BKCC Then
                    e.Cancel = True
                End If
            Next
        End If

        Dim selStrokes As System.Windows.Ink.StrokeCollection =
            e.GetSelectedStrokes()
        ' Selected strokes are matched by reference to find their index in InkC.Strokes.
        For x = 0 To InkC.Strokes.Count - 1
            For I As Integer = 0 To selStrokes.Count - 1
                If InkC.Strokes(x) Is selStrokes(I) Then
                    If x = 0 AndAlso Line1 > 0 Then
                        e.Cancel = True
                    ElseIf x = 1 AndAlso Line2 > 0 Then
                        e.Cancel = True
                    ElseIf x = 2 AndAlso Line3 > 0 Then
                        e.Cancel = True
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' A selection change during dictation ends it, and this waits for the stop to finish.
    ''' </summary>
    Private Async Sub InkC_SelectionChanged(sender As Object, e As EventArgs) Handles InkC.SelectionChanged
        If Not RecText Is Nothing Then
            If sender Is RecText Then Exit Sub
            Await StopRecongizer()
        End If

    End Sub

#Region "テキスト記録"

    ''' <summary>
    ''' Adds an editable text box at p and pushes it for undo. In dictation mode, after the
    ''' recognizer has started, a sound icon is placed 60 to the left of the box and the box becomes
    ''' RecText. Dictation mode needs a recognizer from SetSC.
    ''' </summary>
    Public Async Function SetText(ByVal p As Point) As Task(Of TextBox)
        If Me.RecTextMode Then
            ' Shifts the box 60 right, leaving room for the sound icon placed at the original
            ' point below.
            p.X += 60
        End If
        Dim TBox As New TextBox
        If String.IsNullOrEmpty(SetTextString) Then
            TBox.Text = "テキスト"
        Else
            TBox.Text = SetTextString
        End If
        TBox.HorizontalAlignment = Windows.HorizontalAlignment.Left
        TBox.VerticalAlignment = Windows.VerticalAlignment.Top
        ' Selecting all of the initial text lets the first keystroke replace it.
        TBox.Select(0, TBox.Text.Length)
        TBox.FontSize = TextFontSize
        TBox.FontFamily = Me.FindResource("GlobalFont")
        TBox.Foreground = New SolidColorBrush(Me.PenColor)
        TBox.AcceptsReturn = True
        Windows.Input.InputMethod.SetPreferredImeState(TBox, Input.InputMethodState.On)
        ' Turns the IME on in native full-width conversion, so typing goes straight into Japanese
        ' input.
        Windows.Input.InputMethod.SetPreferredImeConversionMode(TBox, Input.ImeConversionModeValues.Native Or Input.ImeConversionModeValues.FullShape)
        ' The one-shot borderless flag wins over a border colour. Without either, the box has no
        ' border.
        If Me.TextNoBorderFlg Then
            TBox.BorderThickness = New Thickness(0)
            TextNoBorderFlg = False
        ElseIf Me.TextBorderColor <> Nothing Then
            TBox.BorderBrush = New SolidColorBrush(Me.TextBorderColor)
        Else
            TBox.BorderThickness = New Thickness(0)
        End If
        Dim knd As New KNDateItem
        knd.LastWrite = Now
        knd.Torokubi = Now
        knd.Torokusya = Tantosya
        knd.Koshinsya = Tantosya
        TBox.Tag = knd
        ' Limits the width by column limits before adding the box. Wrapping then keeps the text
        ' inside its column.
        SetMaxWidth(TBox, p.X)
        AddHandler TBox.TextChanged, AddressOf TBox_TextChanged
        TBox.TextWrapping = TextWrapping.Wrap
        InkCanvas.SetTop(TBox, p.Y)
        InkCanvas.SetLeft(TBox, p.X)
        Me.InkC.Children.Add(TBox)
        FocusManager.SetFocusedElement(Me.Owner, TBox)
        UndoBufferList.Push(TBox)
        Me.Owner.WriteLog("テキスト描画")
        ' The recognizer is started before RecText is set, so results arriving during startup
        ' aren't shown in the box.
        If RecTextMode Then
            Me.Owner.WriteLog("音声認識開始")
            RecString = ""
            Await recognizer.StartContinuousRecognitionAsync()
            p.X -= 60
            Me.SetSound(p)
            RecText = TBox
        End If
        DataChange = True
        Return TBox
    End Function
    ''' <summary>
    ''' Places today's date as a read-only text box. Existing read-only text boxes are treated as
    ''' stamps and their text is read as a date. The same date twice is refused. A stamp with an
    ''' older date may not sit below the new one: with an older stamp at y 400, a tap at y 300 is
    ''' refused and a tap at y 500 is accepted.
    ''' </summary>
    Private Async Sub SetTimeStamp(ByVal p As Point)
        Dim sdt As Date = Today
        For Each obj In Me.InkC.Children
            If TypeOf obj Is TextBox Then
                Dim tbox As TextBox = DirectCast(obj, TextBox)
                If tbox.IsReadOnly Then
                    If sdt = CDate(tbox.Text) Then
                        MessageBox.Show("同じ日付のタイムスタンプがあります")
                        Exit Sub
                    ElseIf sdt > CDate(tbox.Text) Then
                        If InkCanvas.GetTop(tbox) > p.Y Then
                            MessageBox.Show("より古いタイムスタンプが押されています")
                            Exit Sub
                        End If
                    End If
                End If
            End If
        Next
        ' SetText supplies the box, its undo entry and its tags; the lines below then turn it into
        ' a stamp.
        Dim tb As TextBox = Await Me.SetText(p)
        tb.Text = sdt.ToString("yyyy/MM/dd")
        tb.IsReadOnly = True
        tb.FontSize = Me._TimeStampSize
        tb.BorderBrush = New SolidColorBrush(System.Windows.Media.Colors.Black)
        Me.Owner.WriteLog("タイムスタンプ")
        RaiseEvent ChangeToSelect(Nothing, New EventArgs)
        DataChange = True
    End Sub

    ''' <summary>
    ''' Places a picture at p and returns its ContentControl, or Nothing if copying fails. With
    ''' CopyMode, the file and optional SourceFile are first copied into the patient's KN folder
    ''' under a timestamp name, with thumbnails and an XML copy of the new ImageInfomation. Display
    ''' size and source bitmap then follow from Shishiki, w, h and the BS settings.
    ''' </summary>
    Public Async Function SetImage(ByVal p As Point, ByVal FileName As String, Optional ByVal ii As ImageInfomation = Nothing, Optional ByVal SourceFile As String = "", Optional ByVal CopyMode As Boolean = False, Optional ByVal w As Integer = 0, Optional ByVal h As Integer = 0, Optional ByVal NoTextFlg As Boolean = False, Optional ByVal Angle As Integer = 0, Optional ByVal Shishiki2 As String = "") As Task(Of ContentControl)
        If Shishiki2 <> "" Then
            Me.Shishiki = Shishiki2
        End If
        ' Any failure in this block returns Nothing before anything is added to the canvas. Files
        ' copied before the failure stay in the folder.
        If CopyMode Then
            Dim NewFolder As String, FDate As Date, NewPath As String, FN As String
            NewFolder = Path.Combine(gr.GetPatientFolder(Me.KI.KaruteNo), "KN")
            Try
                If Not Directory.Exists(NewFolder) Then
                    Directory.CreateDirectory(NewFolder)
                End If
                FDate = Now
                FN = FDate.ToString("yyyyMMddHHmmss")
                ii = New ImageInfomation()
                ii.ID = Path.GetFileNameWithoutExtension(FileName)
                NewPath = Path.Combine(NewFolder, FN & ".jpg")
                System.IO.File.Copy(FileName, NewPath)
                MakeThumbnail.GetThumImage(NewPath, MakeThumbnail.GetThumFileName(NewPath))
                MakeThumbnail.GetThumImage500(NewPath, MakeThumbnail.GetThumFileName500(NewPath))
                If SourceFile = "" Then
                    ii.ImageType = Cyvinex.ImageTypeEnum.Other
                    ii.ExeID = ExeIDEnum.Picture
                Else
                    ' SourceFile's extension decides ImageType and ExeID. PDFs later open their
                    ' sibling PDF, and most other types open the copied source file directly.
                    Select Case Path.GetExtension(SourceFile).ToLower
                        Case ".pdf"
                            ii.ImageType = ImageTypeEnum.PDF
                            ii.ExeID = ExeIDEnum.Pdf
                        Case ".doc", ".xls", ".docx", ".xlsx", ".ppt", ".pptx"
                            ii.ImageType = ImageTypeEnum.Other
                            ii.ExeID = ExeIDEnum.Other
                        Case ".png", ".bmp"
                            ii.ImageType = ImageTypeEnum.Other
                            ii.ExeID = ExeIDEnum.Picture
                        Case ".mp4"
                            ii.ImageType = ImageTypeEnum.Video
                            ii.ExeID = ExeIDEnum.VideoMP4
                        Case Else
                            ii.ImageType = ImageTypeEnum.Other
                            ii.ExeID = ExeIDEnum.Other
                    End Select
                    System.IO.File.Copy(SourceFile, Path.Combine(NewFolder, FN & Path.GetExtension(SourceFile).ToLower))
                    ii.SourceFile = FN & Path.GetExtension(SourceFile).ToLower
                End If
                ii.ImageDate = Today
                ii.KNo = Me.KI.KaruteNo
                GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(NewFolder, FN & ".xml"), ii, GetType(ImageInfomation), False, Nothing)
                FileName = Path.Combine(NewFolder, FN & ".jpg")
            Catch ex As Exception
                Return Nothing
            End Try
        End If
        Dim BI As BitmapImage = Nothing, BI2 As BitmapImage = Nothing
        ' With Shishiki set, the full file is shown, and its pixel size is used whenever w or h is
        ' 0.
        If Me.Shishiki <> "" Then
            BI = New BitmapImage
            ReadBitmapImageFromStream(BI, FileName)
            If w = 0 OrElse h = 0 Then
                w = BI.Width
                h = BI.Height
            End If
        Else
            ' The default width is KarteNoteImagePercent of the canvas width, but never wider than
            ' the bitmap. A 1000-wide canvas at 30% gives 300, and a 250-wide bitmap caps that at
            ' 250.
            If w = 0 Then
                BI2 = New BitmapImage
                ReadBitmapImageFromStream(BI2, FileName)
                w = (Me.InkC.Width * Me.BS.KarteNoteImagePercent / 100)
                If Not BI2 Is Nothing Then
                    If BI2.Width < w Then
                        w = BI2.Width
                    End If
                End If
            End If
            ' The width selects the bitmap shown: over 500 uses the full file, over 200 the 500
            ' thumbnail, otherwise the small thumbnail. A missing thumbnail is created first.
            If w > 500 Then
                If Not BI2 Is Nothing Then
                    BI = BI2
                Else
                    BI = New BitmapImage
                    ReadBitmapImageFromStream(BI, FileName)
                End If
            ElseIf w > 200 Then
                Dim s As String = MakeThumbnail.GetThumFileName500(FileName)
                If Not File.Exists(s) Then
                    MakeThumbnail.GetThumImage500(FileName, s)
                End If
                BI = New BitmapImage
                ReadBitmapImageFromStream(BI, s)
            Else
                Dim s As String = MakeThumbnail.GetThumFileName(FileName)
                If Not File.Exists(s) Then
                    MakeThumbnail.GetThumImage(FileName, s)
                End If
                BI = New BitmapImage
                ReadBitmapImageFromStream(BI, s)
            End If
            ' Height follows the shown bitmap's aspect ratio. If KarteNoteMaxImageHeight is set
            ' and exceeded, height is capped and width recomputed: at 4:3, a width of 300 gives
            ' 225, and a cap of 200 makes it 200 by 267.
            If h = 0 Then
                h = (BI.Height * w / BI.Width)
                If Me.BS.KarteNoteMaxImageHeight > 0 Then
                    If h > Me.BS.KarteNoteMaxImageHeight Then
                        h = Me.BS.KarteNoteMaxImageHeight
                        w = BI.Width * h / BI.Height
                    End If
                End If
            End If
        End If
        Dim CC As ContentControl = New ContentControl
        Dim IMG As New Image
        IMG.Stretch = Stretch.Uniform
        CC.Width = w
        CC.Height = h
        Dim knd As New KNDateItem
        knd.LastWrite = Now
        knd.Torokubi = Now
        knd.Torokusya = Me.Tantosya
        knd.Koshinsya = Me.Tantosya
        CC.Tag = knd
        IMG.Source = BI
        Dim khi As New KNImageTagItem
        khi.ii = ii
        khi.FileName = FileName
        khi.Shishiki = Me.Shishiki
        IMG.Tag = khi
        CC.Content = IMG
        If Angle > 0 Then
            Dim rt As New RotateTransform(Angle)
            CC.RenderTransform = rt
        End If

        ' The date label goes just below the picture at p.Y + h. Its SetText call pushes the label
        ' for undo before the picture is pushed, so Undo removes the picture first.
        If Me.BS.KarteNoteImageTextFlg AndAlso NoTextFlg = False AndAlso Not ii Is Nothing Then
            If ii.ImageDate <> Date.MinValue Then
                If String.IsNullOrEmpty(Me.Shishiki) Then
                    With Await Me.SetText(New Point(p.X, p.Y + h))
                        .Text = ii.ImageDate.ToString("yyyy/MM/dd")
                    End With
                End If
            End If
        End If
        AddHandler CC.MouseDoubleClick, AddressOf ImageDoubleClick
        InkCanvas.SetTop(CC, p.Y)
        InkCanvas.SetLeft(CC, p.X)
        Me.InkC.Children.Add(CC)
        ' Pushed last, so the next Undo removes this picture.
        UndoBufferList.Push(CC)

        RaiseEvent ChangeToSelect(Nothing, New EventArgs)
        ' Shishiki applies to one placement only, including one set through Shishiki2.
        Me.Shishiki = ""
        Me.Owner.WriteLog("画像描画")
        Return CC
    End Function
#End Region
End Class
