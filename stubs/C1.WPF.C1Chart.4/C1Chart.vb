' Stand-in for ComponentOne's C1Chart for WPF (not served by any registry): a control that draws
' its data series as a line chart with symbols or as a radar chart, with axes, titles and a
' legend, and saves itself as a PNG or JPEG image (Extended.Export.SaveImage).
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media

Public Enum ChartType
    LineSymbols
    Radar
End Enum

Public Enum AxisType
    X
    Y
End Enum

Public Enum AxisPosition
    Near
    Far
End Enum

<RuntimeNameProperty("Name")>
Public Class Axis
    Public Property Name As String = ""
    Public Property Visible As Boolean = True
    Public Property AxisType As AxisType = AxisType.Y
    Public Property Position As AxisPosition = AxisPosition.Near
    Public Property Min As Double = Double.NaN
    Public Property Max As Double = Double.NaN
    Public Property Title As Object
    Public Property MajorGridStroke As Brush = Brushes.LightGray
    Public Property MinorGridStroke As Brush
    Public Property MajorGridStrokeThickness As Double = 1
    Public Property MinorGridStrokeThickness As Double
    Public Property FontFamily As FontFamily = New FontFamily("Segoe UI")
    Public Property FontSize As Double = 12

    Friend ReadOnly Property TitleText As String
        Get
            If TypeOf Title Is TextBlock Then Return DirectCast(Title, TextBlock).Text
            Return If(Title?.ToString, "")
        End Get
    End Property
End Class

Public Class ChartView
    Public Property AxisX As New Axis With {.AxisType = AxisType.X}
    Public Property AxisY As New Axis
    Public ReadOnly Property Axes As New Collection(Of Axis)
End Class

Public Class DataSeries
    Public Property Label As String = ""
    Public Property ValuesSource As IEnumerable
    Public Property AxisY As String = ""
End Class

Public Class ChartData
    Public ReadOnly Property Children As New ObservableCollection(Of DataSeries)
    Public Property ItemNames As IEnumerable
End Class

Public Class C1ChartLegend
    Inherits FrameworkElement
End Class

<ContentProperty("Children")>
Public Class C1Chart
    Inherits Control

    Private Shared ReadOnly DefaultPalette As Brush() = {Brushes.SteelBlue, Brushes.OrangeRed, Brushes.ForestGreen, Brushes.Goldenrod, Brushes.Purple}

    Public Property ChartType As ChartType = ChartType.LineSymbols
    Public Property View As New ChartView
    Public ReadOnly Property Data As New ChartData
    Public Property CustomPalette As IEnumerable(Of Brush)
    Public ReadOnly Property Children As New Collection(Of Object)

    Public Sub New()
        AddHandler Data.Children.CollectionChanged, Sub() InvalidateVisual()
    End Sub

    Private Function SeriesBrush(i As Integer) As Brush
        Dim p = If(CustomPalette?.ToArray, DefaultPalette)
        If p.Length = 0 Then p = DefaultPalette
        Return p(i Mod p.Length)
    End Function

    Private Shared Function Values(ds As DataSeries) As Double()
        If ds.ValuesSource Is Nothing Then Return New Double() {}
        Return ds.ValuesSource.Cast(Of Object).Select(Function(v) Convert.ToDouble(v)).ToArray
    End Function

    Private Function Names() As String()
        If Data.ItemNames Is Nothing Then Return New String() {}
        Return Data.ItemNames.Cast(Of Object).Select(Function(v) v.ToString).ToArray
    End Function

    Private Function Text(s As String, size As Double, Optional brush As Brush = Nothing) As FormattedText
        Return New FormattedText(s, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface(FontFamily.Source),
                                 size, If(brush, Brushes.Black), 1.0)
    End Function

    Private Function AxisFor(ds As DataSeries) As Axis
        Return If(View.Axes.FirstOrDefault(Function(a) a.Name = ds.AxisY AndAlso ds.AxisY <> ""), View.AxisY)
    End Function

    ' The axis range: Min/Max where set, else from the values of the series drawn against it.
    Private Function Range(ax As Axis) As Double()
        Dim vals = Data.Children.Where(Function(d) AxisFor(d) Is ax).SelectMany(Function(d) Values(d)).ToList
        Dim lo = If(Double.IsNaN(ax.Min), If(vals.Count > 0, Math.Min(0, vals.Min), 0), ax.Min)
        Dim hi = If(Double.IsNaN(ax.Max), If(vals.Count > 0, vals.Max, 1), ax.Max)
        If hi <= lo Then hi = lo + 1
        Return {lo, hi}
    End Function

    Protected Overrides Sub OnRender(dc As DrawingContext)
        Dim w = ActualWidth, h = ActualHeight
        If w <= 0 OrElse h <= 0 Then Return
        dc.DrawRectangle(If(Background, Brushes.White), Nothing, New Rect(0, 0, w, h))
        Dim legendW = If(Children.OfType(Of C1ChartLegend).Any AndAlso Data.Children.Count > 0,
                         Data.Children.Max(Function(d) Text(d.Label, 12).Width) + 40, 0)
        Dim plot As New Rect(60, 20, Math.Max(10, w - 120 - legendW), Math.Max(10, h - 70))
        If ChartType = ChartType.Radar Then RenderRadar(dc, plot) Else RenderLines(dc, plot)
        If legendW > 0 Then
            Dim y = plot.Top
            For i = 0 To Data.Children.Count - 1
                dc.DrawRectangle(SeriesBrush(i), Nothing, New Rect(w - legendW + 4, y + 4, 12, 12))
                dc.DrawText(Text(Data.Children(i).Label, 12), New Point(w - legendW + 22, y))
                y += 20
            Next
        End If
    End Sub

    Private Sub RenderLines(dc As DrawingContext, plot As Rect)
        Dim n = Math.Max(Names.Length, If(Data.Children.Count > 0, Data.Children.Max(Function(d) Values(d).Length), 0))
        Dim xAt = Function(i As Integer) plot.Left + If(n <= 1, plot.Width / 2, plot.Width * i / (n - 1))
        Dim axes = View.Axes.Where(Function(a) a.AxisType = AxisType.Y).ToList
        If View.AxisY.Visible OrElse axes.Count = 0 Then axes.Insert(0, View.AxisY)
        For Each ax In axes
            If Not ax.Visible Then Continue For
            Dim r = Range(ax)
            Dim far = ax.Position = AxisPosition.Far
            Dim x = If(far, plot.Right, plot.Left)
            dc.DrawLine(New Pen(Brushes.Black, 1), New Point(x, plot.Top), New Point(x, plot.Bottom))
            For k = 0 To 5
                Dim v = r(0) + (r(1) - r(0)) * k / 5
                Dim y = plot.Bottom - plot.Height * k / 5
                If ax.MajorGridStroke IsNot Nothing AndAlso ax.MajorGridStrokeThickness > 0 Then
                    dc.DrawLine(New Pen(ax.MajorGridStroke, ax.MajorGridStrokeThickness), New Point(plot.Left, y), New Point(plot.Right, y))
                End If
                Dim t = Text(v.ToString("0.##"), ax.FontSize)
                dc.DrawText(t, New Point(If(far, x + 4, x - t.Width - 4), y - t.Height / 2))
            Next
            Dim tt = Text(ax.TitleText, ax.FontSize)
            dc.DrawText(tt, New Point(If(far, x - tt.Width, x), 2))
        Next
        dc.DrawLine(New Pen(Brushes.Black, 1), plot.BottomLeft, plot.BottomRight)
        If View.AxisX.Visible Then
            Dim nm = Names()
            For i = 0 To nm.Length - 1
                Dim t = Text(nm(i), View.AxisX.FontSize)
                dc.DrawText(t, New Point(xAt(i) - t.Width / 2, plot.Bottom + 4 + (i Mod 2) * t.Height))
            Next
        End If
        For s = 0 To Data.Children.Count - 1
            Dim ds = Data.Children(s)
            Dim r = Range(AxisFor(ds))
            Dim vals = Values(ds)
            Dim pen As New Pen(SeriesBrush(s), 2)
            Dim pts = vals.Select(Function(v, i) New Point(xAt(i), plot.Bottom - plot.Height * (Math.Min(Math.Max(v, r(0)), r(1)) - r(0)) / (r(1) - r(0)))).ToArray
            For i = 0 To pts.Length - 1
                If i > 0 Then dc.DrawLine(pen, pts(i - 1), pts(i))
                dc.DrawEllipse(SeriesBrush(s), Nothing, pts(i), 4, 4)
            Next
        Next
    End Sub

    Private Sub RenderRadar(dc As DrawingContext, plot As Rect)
        Dim nm = Names()
        Dim n = Math.Max(nm.Length, If(Data.Children.Count > 0, Data.Children.Max(Function(d) Values(d).Length), 0))
        If n < 3 Then Return
        Dim c As New Point(plot.Left + plot.Width / 2, plot.Top + plot.Height / 2)
        Dim rad = Math.Min(plot.Width, plot.Height) / 2
        Dim at = Function(i As Integer, f As Double) New Point(c.X + Math.Sin(2 * Math.PI * i / n) * rad * f, c.Y - Math.Cos(2 * Math.PI * i / n) * rad * f)
        Dim grid As New Pen(Brushes.LightGray, 1)
        For Each f In {0.25, 0.5, 0.75, 1.0}
            For i = 0 To n - 1
                dc.DrawLine(grid, at(i, f), at((i + 1) Mod n, f))
            Next
        Next
        For i = 0 To n - 1
            dc.DrawLine(grid, c, at(i, 1))
            If View.AxisX.Visible AndAlso i < nm.Length Then
                Dim t = Text(nm(i), View.AxisX.FontSize)
                Dim p = at(i, 1.08)
                dc.DrawText(t, New Point(p.X - t.Width / 2, p.Y - t.Height / 2))
            End If
        Next
        For s = 0 To Data.Children.Count - 1
            Dim r = Range(AxisFor(Data.Children(s)))
            Dim vals = Values(Data.Children(s))
            Dim pen As New Pen(SeriesBrush(s), 3)
            Dim f = Function(i As Integer) (Math.Min(Math.Max(vals(i), r(0)), r(1)) - r(0)) / (r(1) - r(0))
            For i = 0 To vals.Length - 1
                dc.DrawLine(pen, at(i, f(i)), at((i + 1) Mod vals.Length, f((i + 1) Mod vals.Length)))
            Next
        Next
    End Sub
End Class

Namespace Extended
    Public Enum ImageFormat
        Png
        Jpeg
    End Enum

    Public Class Export
        ''' <summary>Writes the element as it is laid out on screen to the stream.</summary>
        Public Shared Sub SaveImage(element As FrameworkElement, stream As IO.Stream, format As ImageFormat)
            Dim w = CInt(Math.Max(1, element.ActualWidth)), h = CInt(Math.Max(1, element.ActualHeight))
            Dim bmp As New Imaging.RenderTargetBitmap(w, h, 96, 96, PixelFormats.Pbgra32)
            bmp.Render(element)
            Dim enc As Imaging.BitmapEncoder = If(format = ImageFormat.Png, New Imaging.PngBitmapEncoder, CType(New Imaging.JpegBitmapEncoder, Imaging.BitmapEncoder))
            enc.Frames.Add(Imaging.BitmapFrame.Create(bmp))
            enc.Save(stream)
        End Sub
    End Class
End Namespace
