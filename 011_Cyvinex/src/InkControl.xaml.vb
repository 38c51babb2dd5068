' Shows an image inside an InkCanvas and adds editing tools on top of it: freehand ink and
' erasing, rectangles and ellipses dragged out as a range, straight lines that either print a
' length or report a calibration length, text entry, cropping, copying and saving. Each tool-mode
' setter clears the flags and temporary elements of the other tools. Mouse, touch and stylus
' handlers share NowTouch and NowStylus so that a press runs through one device path: a down event
' starts a shape, a move event grows it and an up event commits it. Zoom state in _Scale and
' _FitMode is applied by SetScale and also drives the pen and font sizes.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.IO.Path
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Ink
''' <summary>
''' Img, InkC, Vbox, Scl and Grd are named elements from the markup. Throughout, InkC.Children(0) is
''' treated as the base element that deletion and selection leave in place.
''' </summary>
Public Class InkControl
    Public Property BS As BaseSettingInfo
    Public Property gr As GlobalRegistry
    ''' <summary>
    ''' Only SetLogMode assigns this writer. WriteLog swallows the failure when it was never opened.
    ''' </summary>
    Private LogFileW As StreamWriter

    ''' <summary>
    ''' Raised by SetRangeFinalLine when a line is finished with IsScale off. By then
    ''' CalibrationTestScale already holds that line's length in canvas units.
    ''' </summary>
    Public Event CalibrationCompleting As EventHandler
    ''' <summary>
    ''' Canvas units per millimetre, used as the divisor in measured-line labels. No label or stroke
    ''' is drawn unless it is above zero.
    ''' </summary>
    Public Property CalibrationScale As Double
    ''' <summary>
    ''' Length of the last line finished with IsScale off, in canvas units.
    ''' </summary>
    Public Property CalibrationTestScale As Double
    Public Property Owner As Window
    ''' <summary>
    ''' Entries copied into the editable ComboBox that TextMode places. The first entry is
    ''' preselected.
    ''' </summary>
    Public Property TextList As New List(Of String)
    Public Property TextFontSize As Integer = 15
    ''' <summary>
    ''' Picks the multiplier in SetTextFontSize: 1 gives 10, 2 gives 15, 3 gives 30, and any other
    ''' value falls back to 10.
    ''' </summary>
    Public Property AutoTextFontSize As Integer = 1
    ''' <summary>
    ''' When True, SetTextFontSize leaves TextFontSize as it is, so a size set by the caller
    ''' survives mode changes and zooming.
    ''' </summary>
    Public Property TextFontLockMode As Boolean = False
    ''' <summary>
    ''' With Ink editing and mouse input, InkC_MouseUp reduces each finished stroke to a straight
    ''' segment from its first point to its last.
    ''' </summary>
    Public Property LineMode As Boolean = False

    ''' <summary>
    ''' Whole-image history. The Source setter pushes the image being replaced, and Undo pops it
    ''' back.
    ''' </summary>
    Public Property UndoList As New Stack(Of BitmapImage)
    ''' <summary>
    ''' Zero stops pushes after the first image. Values from 1 to 9 also cap the stack at UndoCount
    ''' + 1 entries.
    ''' </summary>
    Public Property UndoCount As Integer
    Public Property LastError As String
    ''' <summary>
    ''' Set True by every editing path. Reset to False only when a first image is loaded or the
    ''' source is cleared.
    ''' </summary>
    Public Property DataChange As Boolean = False
    ''' <summary>
    ''' Clone of the image loaded while UndoList was still empty.
    ''' </summary>
    Public Property Original As BitmapImage

    ''' <summary>
    ''' Text being typed: an editable ComboBox in TextMode, or a TextBox (TBox) in TextMode2. Each
    ''' is Nothing while no entry is open.
    ''' </summary>
    Dim NowT As ComboBox
    Dim TBox As TextBox
    ''' <summary>
    ''' Backing flags for the tool modes. Some paths write these fields directly to avoid the side
    ''' effects of the public setters.
    ''' </summary>
    Private _TextMode As Boolean = False
    Private _TextMode2 As Boolean = False
    Private _RangeMode As Boolean = False
    Private _RangeLineMode As Boolean = False
    Private _MoveMode As Boolean = False
    Private _RecMode As Boolean = False
    Private _EllMode As Boolean = False
    ''' <summary>
    ''' _IsScale and _IsCalibration are kept apart by their setters. Turning one on turns the other
    ''' off, and turning one off leaves the other unchanged.
    ''' </summary>
    Private _IsScale As Boolean = False
    Dim _IsCalibration As Boolean = False

    Public Property IsScale
        Get
            Return _IsScale
        End Get
        Set(value)
            _IsScale = value
            If value = True Then
                _IsCalibration = False
            End If
        End Set
    End Property
    Public Property IsCalibration
        Get
            Return _IsCalibration
        End Get
        Set(value)
            _IsCalibration = value
            If value = True Then
                _IsScale = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Divisors applied to the base pen widths and font multipliers. A value of 2 halves every
    ''' computed size.
    ''' </summary>
    Public Property PenWidthAdjust As Single = 1
    Public Property TextFontAdjust As Single = 1
    ''' <summary>
    ''' Start of the current range drag, line drag or pan. The tools share it because only one of
    ''' them is active at a time.
    ''' </summary>
    Private StartPoint As Point
    ''' <summary>
    ''' True from SetNewRange until the matching up event.
    ''' </summary>
    Private IsRangeDrag As Boolean
    ''' <summary>
    ''' Black preview rectangle while a range is dragged. It is removed from the canvas once it is
    ''' turned into a stroke, a crop or a copy.
    ''' </summary>
    Private Range As System.Windows.Shapes.Path
    ''' <summary>
    ''' Preview line drawn while RangeLineMode is active. It is created on the first point and
    ''' discarded by SetRangeFinalLine.
    ''' </summary>
    Private RangeLine As System.Windows.Shapes.Line
    ''' <summary>
    ''' Scroll offsets captured at the start of a pan. Each move scrolls relative to them rather
    ''' than to the previous move, so the error does not build up.
    ''' </summary>
    Private VOffset As Double
    Private HOffset As Double
    ''' <summary>
    ''' New assigns this same object as InkC.DefaultDrawingAttributes, so changing its colour or
    ''' size changes the next stroke. Finished shapes take a Clone so that later changes leave them
    ''' alone.
    ''' </summary>
    Public InkDA As New DrawingAttributes
    ''' <summary>
    ''' Snapshots of InkC.Strokes taken after each collected stroke or erase run, which UndoStroke
    ''' steps back through.
    ''' </summary>
    Private UndoBufferList As New List(Of StrokeCollection)

    ''' <summary>
    ''' Per-device switches. When one is False, every handler for that device does nothing.
    ''' </summary>
    Public Property MouseMode As Boolean = True
    Public Property TouchMode As Boolean = True
    Public Property StylusMode As Boolean = True
    ''' <summary>
    ''' Set by the PreviewTouchDown and PreviewStylusDown handlers and cleared by TouchUp and
    ''' StylusUp. Mouse handlers skip events while either is set, because touch and stylus input
    ''' also arrive as promoted mouse events.
    ''' </summary>
    Public Property NowTouch As Boolean = False
    Public Property NowStylus As Boolean = False
    ''' <summary>
    ''' True while a two-finger pinch is in progress. Panning is blocked until
    ''' Grd_ManipulationCompleted clears it.
    ''' </summary>
    Public Property NowDelta As Boolean = False
    ''' <summary>
    ''' Starting text for a new TextBox. An empty value makes SetText2 use its fixed placeholder.
    ''' </summary>
    Public Property DefautText As String = ""

    Private OldScale As Double

    ''' <summary>
    ''' True once the canvas holds more than its base child or any stroke. For example, an image
    ''' with nothing drawn gives Children.Count = 1 and no strokes, so the result is False.
    ''' </summary>
    Public ReadOnly Property LockMode As Boolean
        Get
            If InkC.Children.Count > 1 Or InkC.Strokes.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Get

    End Property

    Public ReadOnly Property Image As Image
        Get
            Return Img
        End Get
    End Property

    ''' <summary>
    ''' RangeMode and RangeLineMode are set through their setters so that Grd manipulation comes
    ''' back on and any line preview is removed. EditingMode None stops the canvas from inking while
    ''' text is placed. Turning the mode on recomputes TextFontSize for the current zoom, and
    ''' turning it off discards an unfinished ComboBox entry.
    ''' </summary>
    Public Property TextMode As Boolean
        Get
            Return _TextMode
        End Get
        Set(value As Boolean)
            _TextMode = value
            _TextMode2 = False
            RangeMode = False
            RangeLineMode = False
            _MoveMode = False
            If Not Range Is Nothing Then
                InkC.Children.Remove(Range)
                Range = Nothing
            End If
            InkC.EditingMode = InkCanvasEditingMode.None
            If value = False Then
                If Not NowT Is Nothing Then
                    InkC.Children.Remove(NowT)
                    NowT = Nothing
                End If
            Else
                SetTextFontSize()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same as TextMode, but for the plain TextBox entry kept in TBox instead of the ComboBox.
    ''' </summary>
    Public Property TextMode2 As Boolean
        Get
            Return _TextMode2
        End Get
        Set(value As Boolean)
            _TextMode2 = value
            _TextMode = False
            RangeMode = False
            RangeLineMode = False
            _MoveMode = False
            If Not Range Is Nothing Then
                InkC.Children.Remove(Range)
                Range = Nothing
            End If
            InkC.EditingMode = InkCanvasEditingMode.None
            If value = False Then
                If Not TBox Is Nothing Then
                    InkC.Children.Remove(TBox)
                    TBox = Nothing
                End If
            Else
                SetTextFontSize()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Turning this on disables Grd manipulation, so a drag draws the rectangle instead of panning
    ''' or pinching. It also clears the shape flags and removes any open text entry. Turning it off
    ''' only re-enables manipulation, and the other mode setters remove the leftover rectangle.
    ''' </summary>
    Public Property RangeMode As Boolean
        Get
            Return _RangeMode
        End Get
        Set(value As Boolean)
            _RangeMode = value
            If value = True Then
                RangeLineMode = False
                Grd.IsManipulationEnabled = False
                _RecMode = False
                _EllMode = False
                _MoveMode = False
                _TextMode = False
                _TextMode2 = False
                If Not NowT Is Nothing Then
                    InkC.Children.Remove(NowT)
                    NowT = Nothing
                End If
                If Not TBox Is Nothing Then
                    InkC.Children.Remove(TBox)
                    TBox = Nothing
                End If
                InkC.EditingMode = InkCanvasEditingMode.None
            Else
                Grd.IsManipulationEnabled = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same shutdown as RangeMode for the other tools. Turning it off also removes the preview
    ''' line, so a line that was never finished does not stay on the canvas.
    ''' </summary>
    Public Property RangeLineMode As Boolean
        Get
            Return _RangeLineMode
        End Get
        Set(value As Boolean)
            _RangeLineMode = value
            If value = True Then
                RangeMode = False
                Grd.IsManipulationEnabled = False
                _RecMode = False
                _EllMode = False
                _MoveMode = False
                _TextMode = False
                _TextMode2 = False
                If Not NowT Is Nothing Then
                    InkC.Children.Remove(NowT)
                    NowT = Nothing
                End If
                If Not TBox Is Nothing Then
                    InkC.Children.Remove(TBox)
                    TBox = Nothing
                End If
                InkC.EditingMode = InkCanvasEditingMode.None
            Else
                Grd.IsManipulationEnabled = True
                If Not RangeLine Is Nothing Then
                    InkC.Children.Remove(RangeLine)
                    RangeLine = Nothing
                End If


            End If
        End Set
    End Property
    ''' <summary>
    ''' RangeMode is set first because its setter clears _RecMode and _EllMode, so the flag set
    ''' afterward survives. The assigned value is never read, so any assignment selects the
    ''' rectangle tool.
    ''' </summary>
    Public Property RecMode As Boolean
        Set(value As Boolean)
            RangeMode = True
            _RecMode = True
        End Set
        Get
            Return _RecMode
        End Get
    End Property
    ''' <summary>
    ''' Same ordering as RecMode: RangeMode is set first, then the ellipse flag, and any assigned
    ''' value selects the ellipse tool.
    ''' </summary>
    Public Property EllMode As Boolean
        Set(value As Boolean)
            RangeMode = True
            _EllMode = True
        End Set
        Get
            Return _EllMode
        End Get
    End Property
    ''' <summary>
    ''' Panning tool. Every drawing and text tool is switched off and its temporary elements
    ''' removed. The pan itself runs in the Grd move handlers, which read this flag.
    ''' </summary>
    Public Property MoveMode As Boolean
        Get
            Return _MoveMode
        End Get
        Set(value As Boolean)
            _MoveMode = value
            _TextMode = False
            _TextMode2 = False
            RangeMode = False
            RangeLineMode = False
            If Not NowT Is Nothing Then
                InkC.Children.Remove(NowT)
                NowT = Nothing
            End If
            If Not TBox Is Nothing Then
                InkC.Children.Remove(TBox)
                TBox = Nothing
            End If
            If Not Range Is Nothing Then
                InkC.Children.Remove(Range)
                Range = Nothing
            End If
            InkC.EditingMode = InkCanvasEditingMode.None
        End Set

    End Property

    Public ReadOnly Property ICanvas As InkCanvas
        Get
            Return InkC
        End Get
    End Property
    ''' <summary>
    ''' Choosing a canvas editing mode ends every custom tool first. Source and Undo both set None
    ''' through here, so a new image always starts with all tools off.
    ''' </summary>
    Public Property Mode As InkCanvasEditingMode
        Get
            Return InkC.EditingMode
        End Get
        Set(value As InkCanvasEditingMode)

            _MoveMode = False
            RangeMode = False
            RangeLineMode = False
            If Not Range Is Nothing Then
                InkC.Children.Remove(Range)
                Range = Nothing
            End If
            If Not NowT Is Nothing Then
                InkC.Children.Remove(NowT)
                NowT = Nothing
            End If
            If Not TBox Is Nothing Then
                InkC.Children.Remove(TBox)
                TBox = Nothing
            End If
            _TextMode = False
            _TextMode2 = False
            InkC.EditingMode = value
            ' Ink, Select and EraseByPoint need raw pointer input, so manipulation is turned off
            ' on all three layers. Other modes let pinches reach Grd_ManipulationDelta.
            ' InkC_EditingModeChanged repeats this for changes made directly on InkC.
            If InkC.EditingMode = InkCanvasEditingMode.Select Or InkC.EditingMode = InkCanvasEditingMode.Ink Or InkC.EditingMode = InkCanvasEditingMode.EraseByPoint Then
                Grd.IsManipulationEnabled = False
                Vbox.IsManipulationEnabled = False
                InkC.IsManipulationEnabled = False
            Else
                Grd.IsManipulationEnabled = True
                Vbox.IsManipulationEnabled = True
                InkC.IsManipulationEnabled = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The loaded image alone, without strokes or added elements.
    ''' </summary>
    Public ReadOnly Property GetOriginalBitmapImage As BitmapImage
        Get
            Return Img.Source
        End Get
    End Property
    ''' <summary>
    ''' Copies the loaded image, without any edits, into a new GDI+ bitmap. Returns Nothing when no
    ''' image is set.
    ''' </summary>
    Public ReadOnly Property GetOriginalImage As System.Drawing.Image
        Get
            If Img.Source Is Nothing Then
                Return Nothing
            Else
                Dim bmpi As BitmapImage = Img.Source
                Dim bmp = New System.Drawing.Bitmap(bmpi.PixelWidth, bmpi.PixelHeight, System.Drawing.Imaging.PixelFormat.Format32bppPArgb)
                ' WPF Pbgra32 and GDI+ Format32bppPArgb share the same byte order, so the pixels
                ' are copied straight into the locked buffer with no per-pixel conversion.
                Dim data = bmp.LockBits(New System.Drawing.Rectangle(System.Drawing.Point.Empty, bmp.Size), System.Drawing.Imaging.ImageLockMode.[WriteOnly], System.Drawing.Imaging.PixelFormat.Format32bppPArgb)
                Dim conv As New FormatConvertedBitmap(bmpi, PixelFormats.Pbgra32, Nothing, 0)
                ' Int32Rect.Empty copies the whole image. The buffer size Height * Stride matches
                ' the locked region exactly.
                conv.CopyPixels(Int32Rect.Empty, data.Scan0, data.Height * data.Stride, data.Stride)
                bmp.UnlockBits(data)
                Return bmp
            End If

        End Get
    End Property
    ''' <summary>
    ''' Renders the whole canvas (image, strokes and children) at 96 dpi, so one canvas unit becomes
    ''' one pixel. Returns Nothing if rendering fails, for example when the canvas has no size yet.
    ''' </summary>
    Public ReadOnly Property GetBitmapImage As BitmapImage
        Get
            Try


                Dim rtb = New RenderTargetBitmap(CInt(InkC.ActualWidth), CInt(InkC.ActualHeight), 96, 96, System.Windows.Media.PixelFormats.[Default])
                rtb.Render(InkC)
                Dim pngEnc As BitmapEncoder = New PngBitmapEncoder()
                pngEnc.Frames.Add(BitmapFrame.Create(rtb))
                Dim result = New BitmapImage()
                Using ms = New MemoryStream()
                    pngEnc.Save(ms)
                    ms.Seek(0, SeekOrigin.Begin)
                    result.BeginInit()
                    ' OnLoad decodes during EndInit, so the result stays usable after the Using
                    ' block disposes the MemoryStream.
                    result.CacheOption = BitmapCacheOption.OnLoad
                    result.StreamSource = ms
                    result.EndInit()
                End Using
                Return result
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' GDI+ copy of the rendered canvas including edits, built by way of a BMP encoding. It checks
    ''' that an image is loaded, but what it encodes is the GetBitmapImage render.
    ''' </summary>
    Public ReadOnly Property GetImage As System.Drawing.Bitmap
        Get
            If Img.Source Is Nothing Then
                Return Nothing
            Else
                Using outStream As New MemoryStream()
                    Dim enc As BitmapEncoder = New BmpBitmapEncoder()
                    enc.Frames.Add(BitmapFrame.Create(GetBitmapImage))
                    enc.Save(outStream)
                    ' A GDI+ bitmap read from a stream depends on that stream for its whole life.
                    ' The copy made here is what outlives both Using blocks.
                    Using bmpTmp As New System.Drawing.Bitmap(outStream)
                        Return New System.Drawing.Bitmap(bmpTmp)
                    End Using
                End Using
            End If
        End Get
    End Property

    Public Property PenColor As System.Windows.Media.Color
        Get
            Return InkDA.Color
        End Get
        Set(value As System.Windows.Media.Color)
            InkDA.Color = value
        End Set
    End Property

    ''' <summary>
    ''' Setting Nothing empties the control and its history. Any other value goes through the undo
    ''' bookkeeping below and then becomes the displayed image, with the canvas sized to its pixel
    ''' dimensions.
    ''' </summary>
    Public Property Source As BitmapImage
        Get
            Return Img.Source
        End Get
        Set(value As BitmapImage)
            If value Is Nothing Then
                Img.Source = Nothing
                UndoList.Clear()
                DataChange = False
                InkC.Visibility = Windows.Visibility.Collapsed
            Else
                ' First image: earlier edits are cleared and the history is seeded with one entry.
                ' Original and DataChange describe the unedited image.
                If UndoList.Count = 0 Then
                    Clear()
                    If Not Source Is Nothing Then
                        UndoList.Push(Source.Clone)
                    Else
                        UndoList.Push(value.Clone)
                    End If
                    Original = value.Clone
                    DataChange = False
                Else
                    ' Later images: the image being replaced is pushed so Undo can return to it.
                    ' With UndoCount = 0 nothing is pushed and only DataChange is set.
                    If UndoCount > 0 Then
                        DataChange = True
                        If Not Source Is Nothing Then
                            UndoList.Push(Source.Clone)
                        End If
                        ' Trimming drops the second-oldest entry and keeps the bottom one.
                        ' Example: UndoCount 3 with stack A (bottom) B C D E gives L = E D C B A;
                        ' pushing A, then C, D and E, leaves A C D E, which is 4 entries, or
                        ' UndoCount + 1.
                        If UndoCount < 10 And UndoList.Count > 2 Then
                            If UndoList.Count > UndoCount + 1 Then
                                Dim L As New List(Of BitmapImage)
                                Do Until UndoList.Count = 0
                                    L.Add(UndoList.Pop())
                                Loop
                                UndoList.Push(L(L.Count - 1))
                                For r = L.Count - 3 To 0 Step -1
                                    UndoList.Push(L(r))
                                Next
                                L.Clear()
                            End If
                        End If
                    Else
                        DataChange = True
                    End If
                End If

                ' The canvas takes the pixel size of the image, so ink coordinates map to image
                ' pixels. SetScale then applies the current zoom, and Mode None resets every tool.
                Img.Source = value
                InkC.Visibility = Windows.Visibility.Visible
                InkC.Width = value.PixelWidth
                InkC.Height = value.PixelHeight
                SetScale()
                Mode = InkCanvasEditingMode.None

            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting a zoom leaves fit mode. SetScale then sizes the Viewbox to canvas size times this
    ''' value.
    ''' </summary>
    Public Property Scale As Double
        Get
            Return _Scale
        End Get
        Set(value As Double)
            _Scale = value
            _FitMode = False
            SetScale()
        End Set
    End Property

    Public Property FitScale As Double
        Get
            Return _FitScale
        End Get
        Set(value As Double)
            _FitScale = value
        End Set
    End Property

    ''' <summary>
    ''' Entering fit mode records the fit ratio in _Scale, so a later zoom step starts from what is
    ''' on screen. Leaving it with _Scale at 0 falls back to 1:1 so the Viewbox gets a real size.
    ''' </summary>
    Public Property FitMode As Boolean
        Get
            Return _FitMode
        End Get
        Set(value As Boolean)
            _FitMode = value
            If _FitMode Then
                _Scale = Vbox.ActualWidth / InkC.ActualWidth
            ElseIf Not _FitMode And _Scale = 0 Then
                _Scale = 1
            End If
            SetScale()
        End Set
    End Property

    ''' <summary>
    ''' 1, 2 or 3 select the base widths used by SetWindowPenWidth and GetDrawPenWidth. Any other
    ''' value behaves like 1.
    ''' </summary>
    Public Property PenWidth As Integer
        Get
            Return _PenWidth
        End Get
        Set(value As Integer)
            _PenWidth = value
            SetWindowPenWidth()
        End Set
    End Property

    ''' <summary>
    ''' InkDA becomes the canvas default before its tip and smoothing are set. Because it is the
    ''' same object, those settings reach new strokes, and the starting pen width applies straight
    ''' away.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        InkC.DefaultDrawingAttributes = InkDA
        InkDA.StylusTip = StylusTip.Ellipse
        InkDA.FitToCurve = True
        SetWindowPenWidth()
    End Sub

    ''' <summary>
    ''' Writes the rendered canvas to Fn as JPEG, whatever extension Fn has, and overwrites any
    ''' existing file. Any failure returns False instead of throwing.
    ''' </summary>
    Public Function Save(Fn As String) As Boolean
        Try
            Dim rtb = New RenderTargetBitmap(CInt(InkC.ActualWidth), CInt(InkC.ActualHeight), 96, 96, System.Windows.Media.PixelFormats.[Default])
            rtb.Render(InkC)

            Dim png = New JpegBitmapEncoder()
            png.Frames.Add(BitmapFrame.Create(rtb))
            Using stm = New FileStream(Fn, FileMode.Create)
                png.Save(stm)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads a file as the new Source. On failure the control is emptied and False is returned.
    ''' </summary>
    Public Function SetImage(Fn As String) As Boolean


        Try
            Dim bmpImg = New BitmapImage()

            Using stm = New FileStream(Fn, FileMode.Open, FileAccess.Read)
                bmpImg.BeginInit()
                ' OnLoad reads all pixels in EndInit, so the file is closed when the Using block
                ' ends and is not kept locked.
                bmpImg.CacheOption = BitmapCacheOption.OnLoad
                bmpImg.StreamSource = stm
                bmpImg.EndInit()
            End Using
            Source = bmpImg
            Return True
        Catch ex As Exception
            Source = Nothing
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same as the file overload, but the conversion from a GDI+ bitmap is done by
    ''' ImageOperation.GetBitmapImage.
    ''' </summary>
    Public Function SetImage(Img As System.Drawing.Bitmap) As Boolean
        Try
            Dim bmpImg As BitmapImage = ImageOperation.GetBitmapImage(Img)
            Source = bmpImg
            Return True
        Catch ex As Exception
            Source = Nothing
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The top of UndoList is the image shown before the last Source change, so popping it steps
    ''' back one image. The last entry is only peeked, so one image always remains. Img.Source is
    ''' set directly so nothing is pushed, then the rest of the Source setter's steps are repeated.
    ''' </summary>
    Public Sub Undo()
        If UndoList.Count > 1 Then
            Me.Img.Source = UndoList.Pop()

        Else
            Me.Img.Source = UndoList.Peek()
        End If
        Clear()
        InkC.Visibility = Windows.Visibility.Visible
        InkC.Width = CType(Img.Source, BitmapImage).PixelWidth
        InkC.Height = CType(Img.Source, BitmapImage).PixelHeight
        SetScale()
        Mode = InkCanvasEditingMode.None
    End Sub

    ''' <summary>
    ''' Applies _FitMode and _Scale to the Viewbox and ScrollViewer. It also keeps the visible
    ''' centre steady when the zoom changes between two sized states.
    ''' </summary>
    Private Sub SetScale()
        If FitMode Then
            Scl.HorizontalScrollBarVisibility = ScrollBarVisibility.Disabled
            Scl.VerticalScrollBarVisibility = ScrollBarVisibility.Disabled
            Vbox.Width = Double.NaN
            Vbox.Height = Double.NaN
            Vbox.Stretch = Stretch.Uniform
            ' _FitScale is NaN after a division of 0 by 0 before layout. It is recomputed here
            ' once the Viewbox has a size.
            If Double.IsNaN(_FitScale) Then
                FitScale = Vbox.ActualWidth / InkC.ActualWidth
            End If
        Else
            ' At 1:1 the Viewbox is sized to the canvas without stretching, and scrollbars appear
            ' when it exceeds the viewport.
            If Scale = 1 Then
                Vbox.Stretch = Stretch.None
                Vbox.Width = InkC.ActualWidth
                Vbox.Height = InkC.ActualHeight
                Scl.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
                Scl.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
            Else
                ' oldw stays 0 when the Viewbox had no fixed width (fit mode), which selects the
                ' centring branch below.
                Dim oldw As Integer
                Dim oldh As Integer
                If Not Double.IsNaN(Vbox.Width) Then
                    oldw = Vbox.Width
                    oldh = Vbox.Height
                End If
                Vbox.Width = InkC.ActualWidth * Scale
                Vbox.Height = InkC.ActualHeight * Scale
                Vbox.Stretch = Stretch.Uniform
                Scl.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto
                Scl.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
                ' Half the size change is added to each offset so the centre stays in place.
                ' Example: width from 1000 to 1200 scrolls 100 further right.
                If oldw > 0 Then
                    Dim oldN As Double = (Vbox.Height - oldh) / 2
                    Dim oldW2 As Double = (Vbox.Width - oldw) / 2
                    Scl.ScrollToVerticalOffset(Scl.VerticalOffset + oldN)
                    Scl.ScrollToHorizontalOffset(Scl.HorizontalOffset + oldW2)
                Else
                    ' Coming from fit mode, the view starts centred on the enlarged content in
                    ' each direction where it overflows Grd.
                    If Vbox.Height > Grd.ActualHeight Then
                        Scl.ScrollToVerticalOffset((Vbox.Height - Grd.ActualHeight) / 2)
                    End If
                    If Vbox.Width > Grd.ActualWidth Then
                        Scl.ScrollToHorizontalOffset((Vbox.Width - Grd.ActualWidth) / 2)
                    End If
                End If

            End If
        End If

    End Sub
    ''' <summary>
    ''' Sets TextFontSize in canvas units so that text appears at a steady on-screen size whatever
    ''' the zoom.
    ''' </summary>
    Private Sub SetTextFontSize()
        If TextFontLockMode = False Then
            If Img.Source Is Nothing Then
                TextFontSize = 15
            Else
                TextFontSize = 15
                Dim w As Integer = CType(Img.Source, BitmapImage).PixelWidth

                If Not Img.Source Is Nothing Then
                    ' M is canvas units per screen unit on the larger axis. For example, a
                    ' 2000-wide canvas shown 1000 wide gives M = 2.
                    Dim Sw As Double = InkC.ActualWidth / Vbox.ActualWidth
                    Dim Sh As Double = InkC.ActualHeight / Vbox.ActualHeight
                    Dim M As Double
                    If Sw > Sh Then
                        M = Sw
                    Else
                        M = Sh
                    End If

                    ' With M = 2 and TextFontAdjust = 1, setting 1 gives 20 and setting 3 gives
                    ' 60. The Double result is rounded when stored in the Integer TextFontSize.
                    Select Case _AutoTextFontSize
                        Case 1
                            TextFontSize = M * 10 / TextFontAdjust
                        Case 2
                            TextFontSize = M * 15 / TextFontAdjust
                        Case 3
                            TextFontSize = M * 30 / TextFontAdjust
                        Case Else
                            TextFontSize = M * 10 / TextFontAdjust
                    End Select
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Pen size used between presses. It does not scale with zoom: PenWidth 1 or 2 gives 10 and 3
    ''' gives 15 when PenWidthAdjust is 1, and anything under 10 is raised to 10. M is computed only
    ''' to catch the NaN case before layout.
    ''' </summary>
    Private Sub SetWindowPenWidth()
        If Img.Source Is Nothing Then
            InkDA.Width = 10
            InkDA.Height = 10
        Else
            Dim p As Integer = 1
            Dim Ip As Integer
            Dim w As Integer = CType(Img.Source, BitmapImage).PixelWidth


            Dim Sw As Double = InkC.ActualWidth / Vbox.ActualWidth
            Dim Sh As Double = InkC.ActualHeight / Vbox.ActualHeight
            Dim M As Double
            If Sw > Sh Then
                M = Sw
            Else
                M = Sh
            End If
            If Double.IsNaN(M) Then
                InkDA.Width = 10
                InkDA.Height = 10
            Else
                ' p is an Integer, so each quotient is rounded on assignment. With PenWidthAdjust
                ' 2, case 3 gives 7.5, which rounds to 8 and is then raised to 10.
                Select Case _PenWidth
                    Case 1
                        p = 5 / PenWidthAdjust
                    Case 2
                        p = (10) / PenWidthAdjust
                    Case 3
                        p = (15) / PenWidthAdjust
                    Case Else
                        p = (5) / PenWidthAdjust
                End Select
                Ip = p
                If Ip < 10 Then
                    Ip = 10
                End If
                InkDA.Width = Ip
                InkDA.Height = Ip
                ' The eraser uses the same square size as the pen.
                InkC.EraserShape = New RectangleStylusShape(Ip, Ip)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Zoom-dependent width: the base value times M, so a stroke keeps the same on-screen thickness
    ''' at any zoom. Example: M = 2 and PenWidth 2 give 20. Returns 5 when M is NaN before layout.
    ''' </summary>
    Private Function GetDrawPenWidth() As Integer
        Dim p As Integer = 1
        Dim Ip As Integer
        Dim w As Integer = CType(Img.Source, BitmapImage).PixelWidth


        Dim Sw As Double = InkC.ActualWidth / Vbox.ActualWidth
        Dim Sh As Double = InkC.ActualHeight / Vbox.ActualHeight
        Dim M As Double
        If Sw > Sh Then
            M = Sw
        Else
            M = Sh
        End If
        If Double.IsNaN(M) Then
            Return 5
        Else
            Select Case _PenWidth
                Case 1
                    p = (M * 5 / PenWidthAdjust)
                Case 2
                    p = (M * 10 / PenWidthAdjust)
                Case 3
                    p = (M * 15 / PenWidthAdjust)
                Case Else
                    p = (M * 5 / PenWidthAdjust)
            End Select
            Ip = p
            Return Ip
        End If
    End Function
    ''' <summary>
    ''' Applies GetDrawPenWidth to the pen and eraser. A result of 0 becomes 1, because a zero-size
    ''' tip or eraser shape is not usable.
    ''' </summary>
    Private Sub SetDrawPenWidth()
        If Img.Source Is Nothing Then
            InkDA.Width = 10
            InkDA.Height = 10
        Else

            Dim Ip As Integer = GetDrawPenWidth()
            If Ip = 0 Then Ip = 1
            InkDA.Width = Ip
            InkDA.Height = Ip
            InkC.EraserShape = New RectangleStylusShape(Ip, Ip)
        End If

    End Sub

    ''' <summary>
    ''' Removes the selected strokes and elements, leaving the base child even when it is part of
    ''' the selection.
    ''' </summary>
    Public Sub DeleteElements()
        Dim removeElementsList As New List(Of UIElement)
        Dim removeStrokesList As New List(Of System.Windows.Ink.Stroke)
        For Each element As UIElement In InkC.GetSelectedElements()

            'Delete only items created by InkCanvas
            If Not element Is InkC.Children(0) Then
                removeElementsList.Add(element)
            End If
        Next

        For Each st As System.Windows.Ink.Stroke In InkC.GetSelectedStrokes()
            removeStrokesList.Add(st)
        Next

        ' Removal happens after both loops, because changing Children or Strokes while enumerating
        ' them would throw.
        For Each element As UIElement In removeElementsList
            InkC.Children.Remove(element)
        Next
        For Each st As System.Windows.Ink.Stroke In removeStrokesList
            InkC.Strokes.Remove(st)
        Next
    End Sub
    ''' <summary>
    ''' Removes strokes and every child except Image elements. The collect-then-remove order avoids
    ''' changing Children while enumerating it.
    ''' </summary>
    Public Sub Clear()

        Dim removeElementsList As New List(Of UIElement)
        For Each element In InkC.Children
            If TypeOf element Is Image Then

            Else
                removeElementsList.Add(element)
            End If

        Next

        For Each element As UIElement In removeElementsList
            InkC.Children.Remove(element)
        Next
        InkC.Strokes.Clear()
    End Sub

    ''' <summary>
    ''' Enter in either text box ends here. Each open entry is replaced by a TextBlock at the same
    ''' canvas position, using its font size and the current pen colour, and the editor reference is
    ''' released so the next tap starts a new one.
    ''' </summary>
    Public Sub TextComplete()
        If Not NowT Is Nothing Then
            Dim TB As New TextBlock
            TB.Text = NowT.Text
            TB.FontSize = NowT.FontSize
            TB.Foreground = New SolidColorBrush(InkDA.Color)
            InkCanvas.SetTop(TB, InkCanvas.GetTop(NowT))
            InkCanvas.SetLeft(TB, InkCanvas.GetLeft(NowT))
            ICanvas.Children.Remove(NowT)
            ICanvas.Children.Add(TB)
            DataChange = True
            NowT = Nothing
        End If
        If Not TBox Is Nothing Then
            Dim TB As New TextBlock
            TB.Text = TBox.Text
            TB.FontSize = TBox.FontSize
            TB.Foreground = New SolidColorBrush(InkDA.Color)
            InkCanvas.SetTop(TB, InkCanvas.GetTop(TBox))
            InkCanvas.SetLeft(TB, InkCanvas.GetLeft(TBox))
            ICanvas.Children.Remove(TBox)
            ICanvas.Children.Add(TB)
            DataChange = True
            TBox = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Escape path: the open entries are removed without leaving any text.
    ''' </summary>
    Public Sub TextCancel()
        If Not NowT Is Nothing Then
            ICanvas.Children.Remove(NowT)
            NowT = Nothing
        End If
        If Not TBox Is Nothing Then
            ICanvas.Children.Remove(TBox)
            TBox = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Restores the previous snapshot. Example: strokes A and B give [{A},{A,B}]; erasing B adds
    ''' {A} and then erasing A overwrites it with {}; one undo restores {A,B}, so an erase run
    ''' undoes as one step. With one snapshot or none, the canvas is emptied.
    ''' </summary>
    Public Sub UndoStroke()
        If UndoBufferList.Count > 1 Then
            UndoBufferList.RemoveAt(UndoBufferList.Count - 1)
            InkC.Strokes.Clear()
            For Each st As System.Windows.Ink.Stroke In UndoBufferList.Last()
                InkC.Strokes.Add(st)
            Next
        Else
            UndoBufferList.Clear()
            InkC.Strokes.Clear()
        End If
    End Sub

    ''' <summary>
    ''' A move without a recorded down event starts a new range at the current point.
    ''' </summary>
    Private Sub SetRangePathData(p As Point)
        If Range Is Nothing Then
            SetNewRange(p)
        End If

        ' Rect built from two points is normalized, so dragging up or to the left still gives a
        ' positive width and height.
        Dim r = New Rect(StartPoint, p)
        Dim rg = New RectangleGeometry(r)
        Range.Data = rg


    End Sub
    ''' <summary>
    ''' Turns the dragged range into an ellipse stroke. A missing or zero-size range is not an error
    ''' and returns True. Exceptions are stored in LastError and return False.
    ''' </summary>
    Private Function SetEllipse() As Boolean
        Try
            If Range Is Nothing Then Return True
            If Range.ActualHeight = 0 Or Range.ActualWidth = 0 Then Return True
            ' Pen width is set before the clone below, so the stroke gets the zoom-dependent
            ' width.
            SetDrawPenWidth()
            InkC.Children.Remove(Range)
            ' The centre and half sizes of the range are passed as the Left, Top, width and height
            ' arguments, with a tangent tolerance of 0.01 radian.
            Dim pts As StylusPointCollection = CreateEllipsePoints(Range.Data.Bounds.X + (Range.Data.Bounds.Width / 2), Range.Data.Bounds.Y + (Range.Data.Bounds.Height / 2), Range.Data.Bounds.Width / 2, Range.Data.Bounds.Height / 2, 0.01)
            ' Repeating the first point closes the outline.
            pts.Add(New StylusPoint(pts(0).X, pts(0).Y))

            Dim s_stroke = New Stroke(pts)
            s_stroke.DrawingAttributes = InkDA.Clone
            InkC.Strokes.Add(s_stroke)
            DataChange = True
            Return True
        Catch ex As Exception
            LastError = ex.Message.ToString
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Turns the dragged range into a closed five-point rectangle stroke, with the same early
    ''' returns and error handling as SetEllipse.
    ''' </summary>
    Private Function SetRectange() As Boolean
        Try
            If Range Is Nothing Then Return True
            If Range.ActualHeight = 0 Or Range.ActualWidth = 0 Then Return True
            InkC.Children.Remove(Range)
            SetDrawPenWidth()
            Dim pts As StylusPointCollection = New StylusPointCollection()
            pts.Add(New StylusPoint(Range.Data.Bounds.X, Range.Data.Bounds.Y))
            pts.Add(New StylusPoint(Range.Data.Bounds.X + Range.Data.Bounds.Width, Range.Data.Bounds.Y))
            pts.Add(New StylusPoint(Range.Data.Bounds.X + Range.Data.Bounds.Width, Range.Data.Bounds.Y + Range.Data.Bounds.Height))
            pts.Add(New StylusPoint(Range.Data.Bounds.X, Range.Data.Bounds.Y + Range.Data.Bounds.Height))
            pts.Add(New StylusPoint(Range.Data.Bounds.X, Range.Data.Bounds.Y))
            Dim s_stroke = New Stroke(pts)
            s_stroke.DrawingAttributes = InkDA.Clone
            ' Curve fitting and a round tip would round off the corners. These settings on the
            ' clone keep them square without touching InkDA.
            s_stroke.DrawingAttributes.FitToCurve = False
            s_stroke.DrawingAttributes.StylusTip = StylusTip.Rectangle
            InkC.Strokes.Add(s_stroke)
            DataChange = True
            Return True
        Catch ex As Exception
            LastError = ex.Message.ToString
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Replaces the image with the rendered canvas cropped to the range. Because GetBitmapImage
    ''' renders at one pixel per canvas unit, the range bounds serve directly as pixel bounds. A
    ''' range reaching past the canvas makes CroppedBitmap throw, which is caught into LastError.
    ''' </summary>
    Public Function ImageCut() As Boolean
        Try
            If Range Is Nothing Then Return True
            If Range.ActualHeight = 0 Or Range.ActualWidth = 0 Then Return True
            ' Bounds are Double and are rounded to whole pixels in the Int32Rect.
            Dim RG As New Int32Rect(Range.Data.Bounds.Left, Range.Data.Bounds.Top, Range.Data.Bounds.Width, Range.Data.Bounds.Height)
            InkC.Children.Remove(Range)
            Range = Nothing
            ' Range is removed before rendering, so the black preview outline is not in the crop.
            Dim cropped = New CroppedBitmap(GetBitmapImage, RG)
            Dim stm As IO.MemoryStream = New IO.MemoryStream()
            Dim pngEnc2 As BitmapEncoder = New PngBitmapEncoder()
            pngEnc2.Frames.Add(BitmapFrame.Create(cropped))
            pngEnc2.Save(stm)
            stm.Seek(0, SeekOrigin.Begin)
            Dim bmps As BitmapImage = New BitmapImage
            bmps.BeginInit()
            bmps.StreamSource = stm
            bmps.EndInit()

            ' Going through Source records the old image in UndoList when UndoCount allows it.
            Source = bmps
            Return True
        Catch ex As Exception
            LastError = ex.Message.ToString
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same crop as ImageCut, but the result goes to the clipboard and the canvas is left
    ''' unchanged.
    ''' </summary>
    Public Function ImageCopy() As Boolean
        Try
            If Range Is Nothing Then Return True
            If Range.ActualHeight = 0 Or Range.ActualWidth = 0 Then Return True
            Dim RG As New Int32Rect(Range.Data.Bounds.Left, Range.Data.Bounds.Top, Range.Data.Bounds.Width, Range.Data.Bounds.Height)
            InkC.Children.Remove(Range)
            Range = Nothing
            Dim cropped = New CroppedBitmap(GetBitmapImage, RG)
            Clipboard.SetImage(cropped)
            Return True
        Catch ex As Exception
            LastError = ex.Message.ToString
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Starts a range preview at p and adds it to the canvas, with a fixed black outline that is
    ''' separate from the pen colour.
    ''' </summary>
    Private Sub SetNewRange(p As Point)
        StartPoint = p
        Range = New System.Windows.Shapes.Path
        Range.Stroke = Brushes.Black
        Range.StrokeThickness = 2
        Range.Data = New RectangleGeometry
        InkC.Children.Add(Range)
        IsRangeDrag = True
    End Sub

    ''' <summary>
    ''' Creates the preview line once and moves its endpoints on every call. Colour and thickness
    ''' are taken from the current pen each time.
    ''' </summary>
    Private Sub SetNewRangeLine(p As Point, p2 As Point)
        If RangeLine Is Nothing Then
            RangeLine = New System.Windows.Shapes.Line
            RangeLine.StrokeStartLineCap = PenLineCap.Round
            RangeLine.StrokeEndLineCap = PenLineCap.Round
            InkC.Children.Add(RangeLine)
        End If

        RangeLine.X1 = p.X
        RangeLine.X2 = p2.X
        RangeLine.Y1 = p.Y
        RangeLine.Y2 = p2.Y
        RangeLine.Stroke = New SolidColorBrush(InkDA.Color)
        RangeLine.StrokeThickness = InkDA.Width
    End Sub
    ''' <summary>
    ''' With IsScale on, draws the line as a stroke and labels it with its length in millimetres.
    ''' With IsScale off, stores the length and raises CalibrationCompleting. The preview line is
    ''' removed in every case.
    ''' </summary>
    Private Sub SetRangeFinalLine()
        If Not RangeLine Is Nothing Then
            If IsScale = True Then
                If CalibrationScale > 0 Then
                    SetDrawPenWidth()
                    Dim X As Integer
                    If RangeLine.X1 > RangeLine.X2 Then
                        X = RangeLine.X2
                    Else
                        X = RangeLine.X1
                    End If
                    Dim y As Integer
                    If RangeLine.Y1 > RangeLine.Y2 Then
                        y = RangeLine.Y2
                    Else
                        y = RangeLine.Y1
                    End If

                    ' X and y become the centre of the line's bounding box, where the label is
                    ' placed. Example: (100,50) to (400,450) gives (250,250).
                    Dim abx As Double = Math.Abs(RangeLine.X1 - RangeLine.X2)
                    Dim aby As Double = Math.Abs(RangeLine.Y1 - RangeLine.Y2)
                    X = X + (abx / 2)
                    y = y + (aby / 2)
                    Dim pts As StylusPointCollection = New StylusPointCollection()
                    pts.Add(New StylusPoint(RangeLine.X1, RangeLine.Y1))
                    pts.Add(New StylusPoint(RangeLine.X2, RangeLine.Y2))
                    Dim s_stroke = New Stroke(pts)
                    s_stroke.DrawingAttributes = InkDA.Clone
                    InkC.Strokes.Add(s_stroke)

                    Dim TL As New TextBlock
                    ' Euclidean length divided by canvas units per millimetre, rounded to 2
                    ' decimals. Example: dx 300, dy 400 and CalibrationScale 10 give "50mm".
                    TL.Text = Math.Round(Math.Sqrt((Math.Pow(abx, 2) + Math.Pow(aby, 2))) / CalibrationScale, 2).ToString & "mm"
                    SetTextFontSize()
                    TL.FontSize = TextFontSize

                    TL.Foreground = RangeLine.Stroke
                    InkCanvas.SetTop(TL, y)
                    InkCanvas.SetLeft(TL, X)
                    InkC.Children.Add(TL)
                    DataChange = True
                    ' Restores the between-press pen size after the draw-width stroke.
                    SetWindowPenWidth()
                End If
            Else
                ' Any line finished while IsScale is False lands here, whether IsCalibration is
                ' set or not.
                Dim abx As Double = Math.Abs(RangeLine.X1 - RangeLine.X2)
                Dim aby As Double = Math.Abs(RangeLine.Y1 - RangeLine.Y2)
                CalibrationTestScale = Math.Sqrt((Math.Pow(abx, 2) + Math.Pow(aby, 2)))
                RaiseEvent CalibrationCompleting(Me, New EventArgs)

            End If
            If Not RangeLine Is Nothing Then
                InkC.Children.Remove(RangeLine)
                RangeLine = Nothing
            End If

        End If
    End Sub
    ''' <summary>
    ''' Places or moves the ComboBox entry. Only the first tap creates it; later taps move it and
    ''' give focus back.
    ''' </summary>
    Private Sub SetText1(p As Point)
        If NowT Is Nothing Then
            NowT = New ComboBox
            AddHandler NowT.KeyDown, AddressOf Txt_KeyDown
            NowT.IsEditable = True
            ' FindResource throws if no resource named ComboStyle is in scope.
            NowT.Style = FindResource("ComboStyle")
            NowT.HorizontalAlignment = HorizontalAlignment.Left
            NowT.VerticalAlignment = VerticalAlignment.Top

            For Each S In TextList
                NowT.Items.Add(S)
            Next
            NowT.SelectedIndex = 0
            SetTextFontSize()

            NowT.FontSize = TextFontSize
            InkCanvas.SetTop(NowT, p.Y)
            InkCanvas.SetLeft(NowT, p.X)
            InkC.Children.Add(NowT)
            ' Focus is set within Owner's focus scope so typing goes straight into the entry.
            FocusManager.SetFocusedElement(Owner, NowT)
            DataChange = True
        Else
            InkCanvas.SetTop(NowT, p.Y)
            InkCanvas.SetLeft(NowT, p.X)
            FocusManager.SetFocusedElement(Owner, NowT)
        End If
    End Sub
    ''' <summary>
    ''' TextBox counterpart of SetText1, with the same create-or-move behaviour.
    ''' </summary>
    Private Sub SetText2(p As Point)
        If TBox Is Nothing Then
            TBox = New TextBox
            AddHandler TBox.KeyDown, AddressOf Txt_KeyDown
            TBox.HorizontalAlignment = HorizontalAlignment.Left
            TBox.VerticalAlignment = VerticalAlignment.Top
            ' With no DefautText, a fixed placeholder string is used.
            If DefautText = "" Then
                TBox.Text = "テキスト"
            Else
                TBox.Text = DefautText
            End If
            ' The caret goes to the end of the text so typing appends to it.
            TBox.Select(TBox.Text.Length, 0)


            SetTextFontSize()
            TBox.FontSize = TextFontSize
            InkCanvas.SetTop(TBox, p.Y)
            InkCanvas.SetLeft(TBox, p.X)
            InkC.Children.Add(TBox)
            FocusManager.SetFocusedElement(Owner, TBox)
            DataChange = True
        Else
            InkCanvas.SetTop(TBox, p.Y)
            InkCanvas.SetLeft(TBox, p.X)
            FocusManager.SetFocusedElement(Owner, TBox)
        End If
    End Sub

    ''' <summary>
    ''' Uniform stretch is used in fit mode and at any zoom other than 1. FitScale then tracks the
    ''' ratio as the control resizes.
    ''' </summary>
    Private Sub InkControl_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        If Vbox.Stretch = Stretch.Uniform Then
            FitScale = Vbox.ActualWidth / InkC.ActualWidth
        End If
    End Sub
    ''' <summary>
    ''' Shared by both text entries: Enter commits the text and Escape cancels it.
    ''' </summary>
    Private Sub Txt_KeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Enter Then
            TextComplete()
        ElseIf e.Key = Key.Escape Then
            TextCancel()
        End If
    End Sub

    ''' <summary>
    ''' Zooming changes the Viewbox size, so the pen width is recomputed for active editing modes.
    ''' The size chosen depends on MouseMode.
    ''' </summary>
    Private Sub Vbox_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Vbox.SizeChanged
        If Mode <> InkCanvasEditingMode.None Then
            If MouseMode = True Then
                SetWindowPenWidth()
            Else
                SetDrawPenWidth()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Repeats the manipulation switch from the Mode setter for changes made directly on InkC, such
    ''' as the toggles in the preview handlers.
    ''' </summary>
    Private Sub InkC_EditingModeChanged(sender As Object, e As RoutedEventArgs) Handles InkC.EditingModeChanged
        If InkC.EditingMode = InkCanvasEditingMode.Select Or InkC.EditingMode = InkCanvasEditingMode.Ink Or InkC.EditingMode = InkCanvasEditingMode.EraseByPoint Then
            Grd.IsManipulationEnabled = False
            Vbox.IsManipulationEnabled = False
            InkC.IsManipulationEnabled = False
        Else
            Grd.IsManipulationEnabled = True
            Vbox.IsManipulationEnabled = True
            InkC.IsManipulationEnabled = True
        End If


    End Sub

    ''' <summary>
    ''' Mouse release: commits whichever tool is active, then restores the between-press pen size.
    ''' </summary>
    Private Sub InkC_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles InkC.MouseUp
        If MouseMode Then
            ' Touch and stylus input also raise promoted mouse events. Skipping while either flag
            ' is set keeps one press from being handled twice.
            If Not (NowStylus Or NowTouch) Then
                If TextMode = True Then
                    Dim p As Point = e.GetPosition(CType(sender, InkCanvas))
                    SetText1(p)
                    e.Handled = True
                ElseIf TextMode2 = True Then
                    Dim p As Point = e.GetPosition(CType(sender, InkCanvas))
                    SetText2(p)
                    e.Handled = True
                ElseIf RangeMode = True Then
                    IsRangeDrag = False
                    If _RecMode = True Then
                        SetRectange()
                    ElseIf _EllMode = True Then
                        SetEllipse()
                    End If
                ElseIf RangeLineMode = True Then
                    SetRangeFinalLine()
                ElseIf Mode = InkCanvasEditingMode.Ink AndAlso LineMode AndAlso Me.InkC.Strokes.Count > 0 Then
                    Dim combinestroke = Me.InkC.Strokes(Me.InkC.Strokes.Count - 1)
                    Dim startsp = New StylusPoint(combinestroke.StylusPoints(0).X, combinestroke.StylusPoints(0).Y)
                    Dim endsp = New StylusPoint(combinestroke.StylusPoints(combinestroke.StylusPoints.Count - 1).X, combinestroke.StylusPoints(combinestroke.StylusPoints.Count - 1).Y)
                    combinestroke.StylusPoints.Add(startsp)
                    combinestroke.StylusPoints.Add(endsp)
                    While combinestroke.StylusPoints.Count >= 3
                        combinestroke.StylusPoints.RemoveAt(0)
                    End While
                ElseIf Mode = InkCanvasEditingMode.Select Then
                    Dim ObjA As Boolean = False
                    For Each element As UIElement In InkC.GetSelectedElements()
                        If Not element Is InkC.Children(0) Then
                            ObjA = True
                            Exit For

                        End If
                    Next
                    If ObjA = False Then
                        If InkC.GetSelectedStrokes.Count = 0 Then
                            Mode = InkCanvasEditingMode.None
                            Mode = InkCanvasEditingMode.Select
                        End If
                    End If
                End If
                SetWindowPenWidth()
            End If

        End If

    End Sub
    ''' <summary>
    ''' Touch release: same commit steps as InkC_MouseUp, then NowTouch is cleared so that mouse and
    ''' stylus handling resume.
    ''' </summary>
    Private Sub InkC_TouchUp(sender As Object, e As TouchEventArgs) Handles InkC.TouchUp
        If TouchMode Then
            If TextMode = True Then
                Dim p As Point = e.GetTouchPoint(CType(sender, InkCanvas)).Position
                SetText1(p)
                e.Handled = True
            ElseIf TextMode2 = True Then
                Dim p As Point = e.GetTouchPoint(CType(sender, InkCanvas)).Position
                SetText2(p)
                e.Handled = True
            ElseIf RangeMode = True Then
                IsRangeDrag = False
                If _RecMode = True Then
                    SetRectange()
                ElseIf _EllMode = True Then
                    SetEllipse()
                End If
            ElseIf RangeLineMode = True Then
                SetRangeFinalLine()
            End If
            SetWindowPenWidth()
            NowTouch = False
        End If

    End Sub

    ''' <summary>
    ''' Stylus release: same commit steps as InkC_MouseUp, then NowStylus is cleared.
    ''' </summary>
    Private Sub InkC_StylusUp(sender As Object, e As StylusEventArgs) Handles InkC.StylusUp
        If StylusMode Then
            If TextMode = True Then
                ' The first stylus point of this event gives the position.
                Dim p As Point = e.GetStylusPoints(CType(sender, InkCanvas))(0).ToPoint
                SetText1(p)
                e.Handled = True
            ElseIf TextMode2 = True Then
                Dim p As Point = e.GetStylusPoints(CType(sender, InkCanvas))(0).ToPoint
                SetText2(p)
                e.Handled = True
            ElseIf RangeMode = True Then
                IsRangeDrag = False
                If _RecMode = True Then
                    SetRectange()
                ElseIf _EllMode = True Then
                    SetEllipse()
                End If
            ElseIf RangeLineMode = True Then
                SetRangeFinalLine()
            End If
            SetWindowPenWidth()
            NowStylus = False
        End If

    End Sub

    ''' <summary>
    ''' Before a drawing or erasing press, the zoom-dependent width is applied. The editing mode is
    ''' then toggled through None and back so the canvas picks up the eraser shape that was just
    ''' set.
    ''' </summary>
    Private Sub InkC_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles InkC.PreviewMouseDown
        If MouseMode Then

            If Not NowTouch Then
                If Not NowStylus Then
                    If TextMode = False And RangeMode = False And TextMode2 = False Then
                        If InkC.EditingMode <> InkCanvasEditingMode.Select Then
                            SetDrawPenWidth()
                            Dim MD As InkCanvasEditingMode = InkC.EditingMode

                            InkC.EditingMode = InkCanvasEditingMode.None
                            InkC.EditingMode = MD
                        End If
                    End If
                End If

            End If

        End If
    End Sub
    ''' <summary>
    ''' Marks the press as stylus input so mouse and touch handlers ignore it, then applies the same
    ''' pen-width switch as the mouse path.
    ''' </summary>
    Private Sub InkC_PreviewStylusDown(sender As Object, e As StylusDownEventArgs) Handles InkC.PreviewStylusDown
        If StylusMode Then
            If Not NowTouch Then
                WriteLog("PSD1")
                NowStylus = True
                If TextMode = False And RangeMode = False And TextMode2 = False Then
                    If InkC.EditingMode <> InkCanvasEditingMode.Select Then
                        SetDrawPenWidth()
                        Dim MD As InkCanvasEditingMode = InkC.EditingMode
                        InkC.EditingMode = InkCanvasEditingMode.None
                        InkC.EditingMode = MD
                    End If
                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Touch counterpart: marks NowTouch and applies the draw width, unless a stylus press is
    ''' already active.
    ''' </summary>
    Private Sub InkC_PreviewTouchDown(sender As Object, e As TouchEventArgs) Handles InkC.PreviewTouchDown
        If TouchMode Then
            If Not NowStylus Then
                NowTouch = True
                If TextMode = False And RangeMode = False And TextMode2 = False Then
                    If InkC.EditingMode <> InkCanvasEditingMode.Select Then

                        SetDrawPenWidth()
                        Dim MD As InkCanvasEditingMode = InkC.EditingMode
                        InkC.EditingMode = InkCanvasEditingMode.None
                        InkC.EditingMode = MD
                    End If


                End If
            End If

        End If

    End Sub


    ''' <summary>
    ''' The three preview up handlers restore the between-press pen width before the up handlers
    ''' commit shapes.
    ''' </summary>
    Private Sub InkC_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles InkC.PreviewMouseUp

        If MouseMode Then

            If Not (NowStylus Or NowTouch) Then
                SetWindowPenWidth()
            End If

        End If

    End Sub
    Private Sub InkC_PreviewStylusUp(sender As Object, e As StylusEventArgs) Handles InkC.PreviewStylusUp

        If StylusMode Then

            If NowStylus Then
                SetWindowPenWidth()
            End If

        End If

    End Sub

    Private Sub InkC_PreviewTouchUp(sender As Object, e As TouchEventArgs) Handles InkC.PreviewTouchUp

        If TouchMode Then


            If NowTouch Then
                SetWindowPenWidth()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Only a first result with Strong confidence is acted on. A square or circle gesture becomes a
    ''' shape sized to the gesture's bounds, with a zoom-dependent outline.
    ''' </summary>
    Private Sub InkC_Gesture(sender As Object, e As InkCanvasGestureEventArgs) Handles InkC.Gesture
        Dim gestureResultCollection As ReadOnlyCollection(Of GestureRecognitionResult) = e.GetGestureRecognitionResults()
        If gestureResultCollection(0).RecognitionConfidence = RecognitionConfidence.Strong Then
            Dim bounds As Rect = e.Strokes.GetBounds()
            Select Case gestureResultCollection(0).ApplicationGesture

                Case ApplicationGesture.Square
                    Dim rectangle As New System.Windows.Shapes.Rectangle()
                    rectangle.Width = bounds.Width
                    rectangle.Height = bounds.Height

                    rectangle.SetValue(InkCanvas.LeftProperty, bounds.X)
                    rectangle.SetValue(InkCanvas.TopProperty, bounds.Y)
                    rectangle.Stroke = New SolidColorBrush(PenColor)
                    rectangle.StrokeThickness = GetDrawPenWidth()
                    InkC.Children.Add(rectangle)
                    DataChange = True
                    Exit Select
                Case ApplicationGesture.Circle
                    Dim ellipse As New System.Windows.Shapes.Ellipse()
                    ellipse.Width = bounds.Width
                    ellipse.Height = bounds.Height
                    ellipse.SetValue(InkCanvas.LeftProperty, bounds.X)

                    ellipse.SetValue(InkCanvas.TopProperty, bounds.Y)
                    ellipse.Stroke = New SolidColorBrush(PenColor)
                    ellipse.StrokeThickness = GetDrawPenWidth()
                    InkC.Children.Add(ellipse)
                    DataChange = True
                    Exit Select
                Case Else
                    ' Cancel keeps other recognised gestures as ordinary ink instead of discarding
                    ' them.
                    e.Cancel = True
                    Exit Select
            End Select
        End If
        SetWindowPenWidth()

    End Sub
    ''' <summary>
    ''' Records whether the last stroke change was drawing or erasing, so consecutive erasures share
    ''' one undo snapshot.
    ''' </summary>
    Private Enum LAST_STROKE_TYPE
        STROKE
        ERASER
    End Enum


    Dim LastStrokeType As LAST_STROKE_TYPE = LAST_STROKE_TYPE.STROKE
    ''' <summary>
    ''' The first erasure after drawing adds a snapshot. Later erasures in the same run overwrite
    ''' it, so UndoStroke undoes the whole run at once.
    ''' </summary>
    Private Sub InkC_StrokeErased(sender As Object, e As RoutedEventArgs) Handles InkC.StrokeErased

        If LastStrokeType = LAST_STROKE_TYPE.STROKE Then
            UndoBufferList.Add(InkC.Strokes.Clone())
        Else
            If UndoBufferList.Count > 0 Then
                UndoBufferList(UndoBufferList.Count - 1) = InkC.Strokes.Clone()
            End If

        End If
        LastStrokeType = LAST_STROKE_TYPE.ERASER
        DataChange = True
    End Sub

    ''' <summary>
    ''' Each finished stroke adds a full snapshot of the canvas strokes and starts a new run.
    ''' </summary>
    Private Sub InkC_StrokeCollected(sender As Object, e As InkCanvasStrokeCollectedEventArgs) Handles InkC.StrokeCollected

        UndoBufferList.Add(InkC.Strokes.Clone())
        LastStrokeType = LAST_STROKE_TYPE.STROKE
        DataChange = True
        SetWindowPenWidth()

    End Sub
    ''' <summary>
    ''' A left-button press in RangeMode discards the previous rectangle and starts a new one. In
    ''' RangeLineMode it starts a zero-length line that move events stretch.
    ''' </summary>
    Private Sub InkC_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles InkC.MouseDown
        If MouseMode Then

            If Not (NowTouch Or NowStylus) Then
                If e.LeftButton = MouseButtonState.Pressed Then
                    If RangeMode = True Then
                        If Not Range Is Nothing Then
                            InkC.Children.Remove(Range)
                            Range = Nothing
                        End If
                        SetNewRange(e.GetPosition(InkC))
                    ElseIf RangeLineMode = True Then
                        StartPoint = e.GetPosition(InkC)
                        SetNewRangeLine(StartPoint, StartPoint)
                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Touch counterpart of InkC_MouseDown. The WriteLog calls trace which branches run when
    ''' logging is enabled.
    ''' </summary>
    Private Sub InkC_TouchDown(sender As Object, e As TouchEventArgs) Handles InkC.TouchDown

        WriteLog("TD1")
        If TouchMode Then
            WriteLog("TD2")

            If Not NowStylus Then
                WriteLog("TD3")

                If RangeMode = True Then
                    WriteLog("TD4")

                    If Not Range Is Nothing Then
                        InkC.Children.Remove(Range)
                        Range = Nothing
                    End If
                    SetNewRange(e.GetTouchPoint(InkC).Position)
                ElseIf RangeLineMode = True Then
                    StartPoint = e.GetTouchPoint(InkC).Position
                    SetNewRangeLine(StartPoint, StartPoint)
                End If


            End If


        End If


    End Sub

    ''' <summary>
    ''' Stylus counterpart of InkC_MouseDown, skipped while a touch press is active.
    ''' </summary>
    Private Sub InkC_StylusDown(sender As Object, e As System.Windows.Input.StylusDownEventArgs) Handles InkC.StylusDown

        If StylusMode Then

            If Not NowTouch Then

                If RangeMode = True Then
                    If Not Range Is Nothing Then
                        InkC.Children.Remove(Range)
                        Range = Nothing
                    End If
                    SetNewRange(e.GetPosition(InkC))
                ElseIf RangeLineMode = True Then
                    StartPoint = e.GetPosition(InkC)
                    SetNewRangeLine(StartPoint, StartPoint)
                End If

            End If

        End If

    End Sub
#Region "移動"


    ''' <summary>
    ''' In MoveMode, records where a left-button pan starts and the scroll offsets at that moment.
    ''' NowDelta is reset so the pan can run.
    ''' </summary>
    Private Sub Grd_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles Grd.PreviewMouseDown
        If MouseMode Then

            If Not (NowTouch Or NowStylus) Then
                If e.LeftButton = MouseButtonState.Pressed Then
                    If MoveMode Then
                        StartPoint = e.GetPosition(CType(sender, Grid))
                        NowDelta = False
                        VOffset = Scl.VerticalOffset
                        HOffset = Scl.HorizontalOffset
                    End If


                End If


            End If

        End If

    End Sub
    ''' <summary>
    ''' Touch counterpart of the pan start, skipped during stylus input.
    ''' </summary>
    Private Sub Grd_PreviewTouchDown(sender As Object, e As TouchEventArgs) Handles Grd.PreviewTouchDown

        If TouchMode Then

            If Not NowStylus Then

                If MoveMode Then
                    StartPoint = e.GetTouchPoint(CType(sender, Grid)).Position
                    NowDelta = False
                    VOffset = Scl.VerticalOffset
                    HOffset = Scl.HorizontalOffset
                End If


            End If

        End If


    End Sub

    ''' <summary>
    ''' Stylus counterpart of the pan start, skipped during touch input.
    ''' </summary>
    Private Sub Grd_PreviewStylusDown(sender As Object, e As System.Windows.Input.StylusDownEventArgs) Handles Grd.PreviewStylusDown

        If StylusMode Then

            If Not NowTouch Then

                If MoveMode Then
                    StartPoint = e.GetPosition(CType(sender, Grid))
                    NowDelta = False
                    VOffset = Scl.VerticalOffset
                    HOffset = Scl.HorizontalOffset
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' While the left button is held, a mouse move grows the range rectangle or the preview line.
    ''' Returning early keeps it from doing anything else.
    ''' </summary>
    Private Sub InkC_MouseMove(sender As Object, e As MouseEventArgs) Handles InkC.MouseMove

        If MouseMode Then

            If Not (NowTouch Or NowStylus) Then
                If e.LeftButton = MouseButtonState.Pressed Then
                    If RangeMode = True Then
                        Dim p As Point = e.GetPosition(CType(sender, InkCanvas))
                        SetRangePathData(p)
                        Return
                    ElseIf RangeLineMode = True Then
                        SetNewRangeLine(StartPoint, e.GetPosition(InkC))
                        Return
                    End If
                End If


            End If

        End If

    End Sub


    ''' <summary>
    ''' Stylus counterpart of InkC_MouseMove.
    ''' </summary>
    Private Sub InkC_StylusMove(sender As Object, e As StylusEventArgs) Handles InkC.StylusMove

        If StylusMode Then

            If Not NowTouch Then

                If RangeMode = True Then
                    Dim p As Point = e.GetPosition(CType(sender, InkCanvas))
                    SetRangePathData(p)
                    Exit Sub
                ElseIf RangeLineMode = True Then
                    SetNewRangeLine(StartPoint, e.GetPosition(CType(sender, InkCanvas)))
                    Exit Sub
                End If

            End If

        End If
    End Sub
    ''' <summary>
    ''' Touch counterpart of InkC_MouseMove.
    ''' </summary>
    Private Sub InkC_TouchMove(sender As Object, e As TouchEventArgs) Handles InkC.TouchMove

        If TouchMode Then


            If Not NowStylus Then

                If RangeMode = True Then
                    Dim p As Point = e.GetTouchPoint(CType(sender, InkCanvas)).Position
                    SetRangePathData(p)
                    Exit Sub
                ElseIf RangeLineMode = True Then
                    SetNewRangeLine(StartPoint, e.GetTouchPoint(CType(sender, InkCanvas)).Position)
                    Exit Sub
                End If


            End If

        End If

    End Sub

    ''' <summary>
    ''' Mouse pan: scrolls by the drag distance scaled by _Scale, measured from the offsets captured
    ''' at the press. It is blocked during a pinch, or while _Scale is NaN.
    ''' </summary>
    Private Sub Grd_MouseMove(sender As Object, e As MouseEventArgs) Handles Grd.MouseMove

        If MouseMode Then

            If Not NowDelta Then
                If Not (NowTouch Or NowStylus) Then
                    If e.LeftButton = MouseButtonState.Pressed Then
                        If MoveMode Then
                            If Double.IsNaN(_Scale) Then Exit Sub
                            Dim sb As ScrollBar = Scl.Template.FindName("PART_VerticalScrollBar", Scl)
                            Dim p As Point = e.GetPosition(CType(sender, Grid))

                            ' Moves within twice the vertical scrollbar width of the right or
                            ' bottom edge are ignored, so dragging a scrollbar does not also pan.
                            If Not (Grd.ActualWidth - (sb.Width * 2) <= p.X Or Grd.ActualHeight - (sb.Width * 2) <= p.Y) Then
                                ' Example: start y 200, pointer at 150 and _Scale 2 give hh = 100,
                                ' so the view scrolls 100 further down than VOffset.
                                Dim hh = (StartPoint.Y - p.Y) * _Scale
                                Scl.ScrollToVerticalOffset(VOffset + hh)

                                Dim ww = (StartPoint.X - p.X) * _Scale
                                Scl.ScrollToHorizontalOffset(HOffset + ww)
                                WriteLog("MMove")
                            End If

                        End If


                    End If
                End If

            End If
        End If

    End Sub
    ''' <summary>
    ''' Stylus pan, using the same arithmetic as the mouse path but without the scrollbar-edge
    ''' check.
    ''' </summary>
    Private Sub Grd_StylusMove(sender As Object, e As StylusEventArgs) Handles Grd.StylusMove

        If StylusMode Then

            If Not NowTouch Then
                If Not NowDelta Then
                    If MoveMode Then
                        If Double.IsNaN(_Scale) Then Exit Sub
                        Dim p As Point = e.GetPosition(CType(sender, Grid))
                        Dim hh = (StartPoint.Y - p.Y) * _Scale
                        Scl.ScrollToVerticalOffset(VOffset + hh)

                        Dim ww = (StartPoint.X - p.X) * _Scale
                        Scl.ScrollToHorizontalOffset(HOffset + ww)
                        WriteLog("StMove")
                    End If


                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Touch pan, using the same arithmetic as the stylus path. It is skipped while a pinch has set
    ''' NowDelta.
    ''' </summary>
    Private Sub Grd_TouchMove(sender As Object, e As TouchEventArgs) Handles Grd.TouchMove

        If TouchMode Then

            If Not NowStylus Then
                If Not NowDelta Then
                    If MoveMode Then
                        If Double.IsNaN(_Scale) Then Exit Sub
                        Dim p As Point = e.GetTouchPoint(CType(sender, Grid)).Position
                        Dim hh = (StartPoint.Y - p.Y) * _Scale
                        Scl.ScrollToVerticalOffset(VOffset + hh)

                        Dim ww = (StartPoint.X - p.X) * _Scale
                        Scl.ScrollToHorizontalOffset(HOffset + ww)
                        WriteLog("TMove")
                    End If


                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' End of a pinch, which lets panning resume.
    ''' </summary>
    Private Sub Grd_ManipulationCompleted(sender As Object, e As ManipulationCompletedEventArgs) Handles Grd.ManipulationCompleted
        NowDelta = False
    End Sub
    ''' <summary>
    ''' Only a two-finger manipulation zooms. Ns is the larger axis scale factor of this step, and
    ''' the zoom is kept between 0.1 and 3.
    ''' </summary>
    Private Sub Grd_ManipulationDelta(sender As Object, e As ManipulationDeltaEventArgs) Handles Grd.ManipulationDelta
        If Grd.TouchesOver.Count = 2 Then
            NowDelta = True
            WriteLog("DeltaStart")
            Dim Ns As Double = Math.Max(e.DeltaManipulation.Scale.X, e.DeltaManipulation.Scale.Y)

            If (Ns <> 1) Then
                If _FitMode Then
                    If Double.IsNaN(_FitScale) Then
                        SetScale()
                    End If
                    ' Leaving fit mode starts the zoom from the ratio that is on screen. Example:
                    ' FitScale 0.4 and Ns 1.25 give 0.5.
                    _Scale = FitScale * Ns
                    _FitMode = False
                Else
                    ' Already at a limit and pushing further, so nothing changes. Otherwise the
                    ' product is clamped: 2.9 × 1.1 = 3.19 becomes 3.
                    If (_Scale = 3 AndAlso Ns > 1) OrElse (_Scale = 0.1 AndAlso Ns < 1) Then
                        Return
                    End If
                    If _Scale * Ns >= 3 Then
                        _Scale = 3
                    ElseIf _Scale * Ns <= 0.1 Then
                        _Scale = 0.1
                    Else
                        _Scale *= Ns
                    End If
                End If
                WriteLog("CallScale")
                SetScale()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Each wheel notch steps the zoom by 0.1 within 0.1 to 3. From fit mode the step starts at
    ''' FitScale: 0.45 becomes 0.55 on wheel up. Handled stops the ScrollViewer from scrolling as
    ''' well.
    ''' </summary>
    Private Sub Grd_PreviewMouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs) Handles Grd.PreviewMouseWheel
        If e.Delta > 0 Then
            If _FitMode Then
                If Double.IsNaN(_FitScale) Then
                    SetScale()
                End If
                _Scale = _FitScale + 0.1
                ' The FitMode setter recomputes _Scale only when fit mode is turned on, so the
                ' value set above is kept.
                FitMode = False
            Else
                If _Scale + 0.1 <= 3 Then
                    _Scale += 0.1
                Else
                    _Scale = 3
                End If
            End If

        Else

            If _FitMode Then
                If Double.IsNaN(_FitScale) Then
                    SetScale()
                End If
                _Scale = Math.Max(_FitScale - 0.1, 0.1)
                FitMode = False
            Else
                If _Scale - 0.1 >= 0.1 Then
                    _Scale -= 0.1
                Else
                    _Scale = 0.1
                End If
            End If


        End If
        SetScale()
        WriteLog(_Scale)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Zoom state: _Scale is the factor used outside fit mode, and _FitScale is the
    ''' Viewbox-to-canvas width ratio measured in fit mode.
    ''' </summary>
    Private _Scale As Double = 1
    Private _FitMode As Boolean = True
    ''' <summary>
    ''' Starts at 0, not NaN. The IsNaN checks only fire after a 0/0 division before layout.
    ''' </summary>
    Private _FitScale As Double
    Private _PenWidth As Integer = 1

    ''' <summary>
    ''' Samples an ellipse as stylus points offset by Left and Top. SetEllipse passes the centre in
    ''' those two arguments and the half sizes as width and height.
    ''' </summary>
    Private Function CreateEllipsePoints _
  (Left As Double, _
   Top As Double, _
   ellipseWidth As Double, _
   ellipseHeight As Double, _
   maxAngleErrorRadians As Double) _
   As StylusPointCollection

        Dim thetas As IEnumerable(Of Double) =
            CreateEllipseThetas(maxAngleErrorRadians,
                ellipseWidth, ellipseHeight)

        Dim pts As StylusPointCollection =
            New StylusPointCollection()
        For Each theta As Double In thetas
            Dim pt As StylusPoint = GetPointOnEllipse(theta,
                ellipseWidth, ellipseHeight)
            pt.X += Left
            pt.Y += Top
            pts.Add(pt)
        Next theta

        Return pts

    End Function
    ''' <summary>
    ''' Angles for a full turn, computed adaptively for the first quadrant and reused for the others
    ''' by symmetry, so flatter parts of the ellipse get fewer points.
    ''' </summary>
    Private Function CreateEllipseThetas _
        (maxAngleErrorRadians As Double, ellipseWidth As Double,
            ellipseHeight As Double) _
            As IEnumerable(Of Double)

        Dim startTheta As Double = 0
        Dim endTheta As Double = Math.PI / 2
        Dim startPrimeAngle As Double = Math.PI / 2
        Dim endPrimeAngle As Double = 0


        'Create the enumerator for the first quadrant:
        Dim EnumeratorQuad1 As IEnumerable(Of Double) =
            RecursiveCreateEllipsePoints _
            (startTheta, endTheta, maxAngleErrorRadians,
                ellipseWidth / ellipseHeight, startPrimeAngle,
                endPrimeAngle)

        ' The second quadrant mirrors the first with θ → π − θ, taken in reverse order so the
        ' angles keep increasing.
        Dim CMCount As Integer = EnumeratorQuad1.ToArray().Length

        Dim EnumeratorQuad2 As Double() =
            New Double(CMCount - 1) {}
        For I As Integer = 0 To (CMCount - 1)
            EnumeratorQuad2(I) = Math.PI -
                EnumeratorQuad1.ToArray()(CMCount - I - 1)
        Next I

        Dim enumeratorQuad1And2 As IEnumerable(Of Double) =
             EnumeratorQuad1.Concat(EnumeratorQuad2)

        ' Adding π to every angle of the upper half gives the lower half, because the ellipse is
        ' point-symmetric about its centre.
        Dim enumeratorQuad3And4 As IEnumerable(Of Double) =
             enumeratorQuad1And2.Select _
             (Function(theta As Double) theta + Math.PI)

        Return enumeratorQuad1And2.Concat _
                (enumeratorQuad3And4)

    End Function

    ''' <summary>
    ''' Returns the end angles of a subdivision of [startTheta, endTheta]. The chord direction
    ''' between the endpoints is compared with the tangent directions at both ends, and the range is
    ''' halved until each chord stays within maxAngleError of both.
    ''' </summary>
    Private Function RecursiveCreateEllipsePoints _
 (startTheta As Double, endTheta As Double,
     maxAngleError As Double, widthHeightRatio As Double,
     startPrimeAngle As Double, endPrimeAngle As Double) _
     As IEnumerable(Of Double)

        Dim y As Double = Math.Sin(endTheta) -
            Math.Sin(startTheta)
        ' Δsin and negated Δcos scaled by width over height give the chord direction in the same
        ' frame GetPrimeAngle uses for tangents, which is between 0 and π/2 in the first quadrant.
        Dim x As Double = (Math.Cos(startTheta) -
            Math.Cos(endTheta)) * widthHeightRatio
        Dim midPrimeAngle As Double = Math.Atan2(y, x)

        ' Example: for a circle over 0 to π/2, the chord angle is π/4 while the tangents are π/2
        ' and 0, off by 0.785, so the range is split.
        If Math.Abs(midPrimeAngle - startPrimeAngle) <
            maxAngleError AndAlso
                Math.Abs(midPrimeAngle - endPrimeAngle) <
                    maxAngleError Then
            Return New Double() {endTheta}
        Else
            Dim midTheta As Double = (startTheta +
                endTheta) / 2
            Dim primeAngle As Double =
                GetPrimeAngle(midTheta, widthHeightRatio)

            Dim enumerator1 As IEnumerable(Of Double) =
                RecursiveCreateEllipsePoints _
                (startTheta, midTheta, maxAngleError,
                widthHeightRatio,
                startPrimeAngle, primeAngle)

            Dim enumerator2 As IEnumerable(Of Double) =
                RecursiveCreateEllipsePoints _
                (midTheta, endTheta, maxAngleError,
                    widthHeightRatio, primeAngle,
                    endPrimeAngle)

            Return enumerator1.Concat(enumerator2)

        End If
    End Function

    ''' <summary>
    ''' Tangent direction at theta in the same frame as the chord angle. At theta 0, tan is 0, 1/0
    ''' is positive infinity and Atan gives π/2.
    ''' </summary>
    Private Function GetPrimeAngle _
(theta As Double, widthHeightRatio As Double) As Double

        Return Math.Atan( _
            1 / (Math.Tan(theta) * widthHeightRatio))

    End Function
    ''' <summary>
    ''' Standard parametric point (a cos θ, b sin θ), relative to the centre.
    ''' </summary>
    Private Function GetPointOnEllipse _
    (theta As Double, ellipseWidth As Double, ellipseHeight As Double) _
    As StylusPoint

        Dim x As Double = ellipseWidth * Math.Cos(theta)
        Dim y As Double = ellipseHeight * Math.Sin(theta)

        Return New StylusPoint(x, y)

    End Function


    ''' <summary>
    ''' Writes a time-stamped line only when the DEBUG value read through gr is not 0. Any
    ''' exception, for example when SetLogMode never opened a writer, is swallowed so logging cannot
    ''' break input handling.
    ''' </summary>
    Public Sub WriteLog(Msg As String)
        Try
            If gr.regkey.GetValue("DEBUG", 0) = 0 Then Return
            LogFileW.WriteLine(Now.ToString("HH:mm:ss") & " " & Msg)
            LogFileW.Flush()
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Opens the log only when the DEBUG value is 1, creating its folder if needed. A failure to
    ''' create the folder is ignored here and surfaces when the writer is opened.
    ''' </summary>
    Sub SetLogMode(Path As String)
        If gr.regkey.GetValue("DEBUG", 0) = 1 Then
            Dim dirname = IO.Path.GetDirectoryName(Path)
            If Not Directory.Exists(dirname) Then
                Try
                    Directory.CreateDirectory(dirname)
                Catch ex As Exception

                End Try

            End If
            ' The StreamWriter(path) constructor replaces any existing file, so each session
            ' starts a fresh log.
            LogFileW = New System.IO.StreamWriter(Path)
        End If
    End Sub
    ''' <summary>
    ''' Flushes and closes the log when the control leaves the visual tree.
    ''' </summary>
    Private Sub InkControl_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        If LogFileW IsNot Nothing Then
            LogFileW.Flush()
            LogFileW.Close()
            LogFileW.Dispose()
        End If

    End Sub
#End Region

End Class
