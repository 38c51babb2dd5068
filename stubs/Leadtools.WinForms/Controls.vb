' Stand-in for the LEADTOOLS WinForms controls assembly (Leadtools.WinForms), which no package
' registry serves: an image viewer and a thumbnail list that paint RasterImages with System.Drawing.
' Only the members that the callers call.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Leadtools.Drawing

''' <summary>
''' Shows one image, scaled to fit with SizeMode FitAlways, placed by the align modes.
''' </summary>
Public Class RasterImageViewer
    Inherits Panel

    Private _image As RasterImage
    Private Shown As Image

    Public Sub New()
        DoubleBuffered = True
        ResizeRedraw = True
    End Sub

    Public Property SizeMode As RasterPaintSizeMode
    Public Property HorizontalAlignMode As RasterPaintAlignMode
    Public Property VerticalAlignMode As RasterPaintAlignMode

    Public Property Image As RasterImage
        Get
            Return _image
        End Get
        Set(value As RasterImage)
            _image = value
            Shown?.Dispose()
            Shown = If(value Is Nothing, Nothing, RasterImageConverter.ConvertToImage(value, ConvertToImageOptions.None))
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Shown Is Nothing Then Return
        Dim scale = If(SizeMode = RasterPaintSizeMode.FitAlways, Math.Min(ClientSize.Width / Shown.Width, ClientSize.Height / Shown.Height), 1)
        Dim w = CInt(Shown.Width * scale), h = CInt(Shown.Height * scale)
        e.Graphics.DrawImage(Shown, If(HorizontalAlignMode = RasterPaintAlignMode.Center, (ClientSize.Width - w) \ 2, 0),
                             If(VerticalAlignMode = RasterPaintAlignMode.Center, (ClientSize.Height - h) \ 2, 0), w, h)
    End Sub
End Class

Public Class RasterImageListItem
    Public Property Image As RasterImage
    Public Property Tag As Object
    Public Property Text As String
    Friend Selected As Boolean
    Friend Thumbnail As Image
End Class

''' <summary>
''' Thumbnails of Items in rows, each in a cell of ItemSize with ItemSpacingSize between cells, the
''' picture fitted into ItemImageSize and the text under it. A click selects one item.
''' </summary>
Public Class RasterImageList
    Inherits Panel

    Public Event SelectedIndexChanged As EventHandler

    Public Sub New()
        DoubleBuffered = True
        AutoScroll = True
        AddHandler Items.CollectionChanged, Sub() Arrange()
        AddHandler Resize, Sub() Arrange()
    End Sub

    Public ReadOnly Property Items As New ObservableCollection(Of RasterImageListItem)
    Public Property ItemBackColor As Color
    Public Property ItemSelectedBackColor As Color
    Public Property ItemImageSize As Size
    Public Property ItemSize As Size
    Public Property ItemSpacingSize As Size

    Public ReadOnly Property SelectedItems As List(Of RasterImageListItem)
        Get
            Return Items.Where(Function(i) i.Selected).ToList()
        End Get
    End Property

    Public Sub SelectAll(value As Boolean)
        For Each i In Items
            i.Selected = value
        Next
        Invalidate()
        RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
    End Sub

    Private ReadOnly Property Columns As Integer
        Get
            Return Math.Max(1, (ClientSize.Width - ItemSpacingSize.Width) \ Math.Max(1, ItemSize.Width + ItemSpacingSize.Width))
        End Get
    End Property

    ''' <summary>
    ''' Where item number index lies, scrolled.
    ''' </summary>
    Private Function Cell(index As Integer) As Rectangle
        Return New Rectangle(ItemSpacingSize.Width + (index Mod Columns) * (ItemSize.Width + ItemSpacingSize.Width) + AutoScrollPosition.X,
                             ItemSpacingSize.Height + (index \ Columns) * (ItemSize.Height + ItemSpacingSize.Height) + AutoScrollPosition.Y,
                             ItemSize.Width, ItemSize.Height)
    End Function

    Private Sub Arrange()
        AutoScrollMinSize = New Size(0, ((Items.Count + Columns - 1) \ Columns) * (ItemSize.Height + ItemSpacingSize.Height) + ItemSpacingSize.Height)
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        For n = 0 To Items.Count - 1
            Dim item = Items(n), r = Cell(n)
            If item.Thumbnail Is Nothing AndAlso item.Image IsNot Nothing Then item.Thumbnail = RasterImageConverter.ConvertToImage(item.Image, ConvertToImageOptions.None)
            Using back As New SolidBrush(If(item.Selected, ItemSelectedBackColor, ItemBackColor))
                e.Graphics.FillRectangle(back, r)
            End Using
            If item.Thumbnail IsNot Nothing Then
                Dim scale = Math.Min(ItemImageSize.Width / item.Thumbnail.Width, ItemImageSize.Height / item.Thumbnail.Height)
                Dim w = CInt(item.Thumbnail.Width * scale), h = CInt(item.Thumbnail.Height * scale)
                e.Graphics.DrawImage(item.Thumbnail, r.X + (r.Width - w) \ 2, r.Y + (ItemImageSize.Height - h) \ 2 + 4, w, h)
            End If
            TextRenderer.DrawText(e.Graphics, item.Text, Font, New Rectangle(r.X, r.Y + ItemImageSize.Height + 4, r.Width, r.Height - ItemImageSize.Height - 4),
                                  ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.EndEllipsis)
        Next
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        For n = 0 To Items.Count - 1
            Items(n).Selected = Cell(n).Contains(e.Location)
        Next
        Invalidate()
        RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
    End Sub
End Class
