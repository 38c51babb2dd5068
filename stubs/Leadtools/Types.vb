' Stand-in for the LEADTOOLS imaging SDK's core assembly (Leadtools): the small types, regions,
' file metadata and licence call that its callers use. Only the members they call.
Imports System.Collections.ObjectModel

''' <summary>
''' Licensing of the imaging SDK. The stand-in needs no licence: the call is accepted and changes
''' nothing. The product's own licence checks are elsewhere and stay in force.
''' </summary>
Public NotInheritable Class RasterSupport
    Public Shared Sub SetLicense(licenseFile As String, developerKey As String)
    End Sub
End Class

Public Structure LeadRect
    Public Sub New(x As Integer, y As Integer, width As Integer, height As Integer)
        Me.X = x
        Me.Y = y
        Me.Width = width
        Me.Height = height
    End Sub

    Public ReadOnly Property X As Integer
    Public ReadOnly Property Y As Integer
    Public ReadOnly Property Width As Integer
    Public ReadOnly Property Height As Integer

    Public ReadOnly Property Left As Integer
        Get
            Return X
        End Get
    End Property
End Structure

Public Structure LeadPoint
    Friend ReadOnly X As Integer
    Friend ReadOnly Y As Integer

    Public Sub New(x As Integer, y As Integer)
        Me.X = x
        Me.Y = y
    End Sub
End Structure

Public Structure RasterColor
    ''' <summary>
    ''' The colour as an opaque 32-bit ARGB value, as the image's pixels are held.
    ''' </summary>
    Friend ReadOnly Argb As Integer

    Public Sub New(r As Integer, g As Integer, b As Integer)
        Argb = &HFF000000 Or (r And 255) << 16 Or (g And 255) << 8 Or (b And 255)
    End Sub
End Structure

''' <summary>
''' A copy of an image's region: one flag per pixel, row by row.
''' </summary>
Public Class RasterRegion
    Implements IDisposable

    Friend ReadOnly Width As Integer
    Friend ReadOnly Height As Integer
    Friend ReadOnly Mask As Boolean()

    Friend Sub New(width As Integer, height As Integer, mask As Boolean())
        Me.Width = width
        Me.Height = height
        Me.Mask = mask
    End Sub

    ''' <summary>
    ''' The smallest rectangle holding every pixel of the region; all zero when it has none.
    ''' </summary>
    Public Function GetBounds() As LeadRect
        Dim x0 = Width, y0 = Height, x1 = -1, y1 = -1
        For i = 0 To Mask.Length - 1
            If Mask(i) Then
                x0 = Math.Min(x0, i Mod Width) : x1 = Math.Max(x1, i Mod Width)
                y0 = Math.Min(y0, i \ Width) : y1 = Math.Max(y1, i \ Width)
            End If
        Next
        Return If(x1 < 0, New LeadRect(0, 0, 0, 0), New LeadRect(x0, y0, x1 - x0 + 1, y1 - y0 + 1))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

''' <summary>
''' Moves a shape added to a region by XOffset and YOffset pixels.
''' </summary>
Public Class RasterRegionXForm
    Public Property XOffset As Integer
    Public Property YOffset As Integer
End Class

Public Class RasterCollection(Of T)
    Inherits Collection(Of T)
End Class

Public Class RasterCommentMetadataCollection
    Inherits RasterCollection(Of RasterCommentMetadata)
End Class

''' <summary>
''' A text comment of an image file: an EXIF/TIFF text tag, or a JPEG comment segment.
''' </summary>
Public Class RasterCommentMetadata
    Private ReadOnly Data As Byte()

    Friend Sub New(type As RasterCommentMetadataType, data As Byte())
        Me.Type = type
        Me.Data = data
    End Sub

    Public ReadOnly Property Type As RasterCommentMetadataType

    ''' <summary>
    ''' The text, up to its first NUL.
    ''' </summary>
    Public Function ToAscii() As String
        Return Text.Encoding.ASCII.GetString(Data).Split(ChrW(0))(0)
    End Function
End Class

''' <summary>
''' One EXIF/TIFF tag of an image file, as its number and raw bytes.
''' </summary>
Public Class RasterTagMetadata
    Private ReadOnly Data As Byte()

    Friend Sub New(id As Integer, data As Byte())
        Me.Id = id
        Me.Data = data
    End Sub

    Public ReadOnly Property Id As Integer

    Public Function GetData() As Byte()
        Return Data
    End Function
End Class

''' <summary>
''' The comments RasterCodecs.ReadComments reads. Description is the JPEG comment segment; the rest
''' are the EXIF/TIFF text tags of the same names.
''' </summary>
Public Enum RasterCommentMetadataType
    Description
    ImageDescription
    Model
    Software
    Artist
    HostComputer
    DateTimeOriginal
End Enum

Public Enum RasterImageFormat
    Jpeg = 1
    Jpg = Jpeg
    ExifJpeg411
    ExifJpeg422
    Png
    Bmp
    Tif
    Gif
End Enum

Public Enum RasterMemoryFlags
    Conventional
End Enum

Public Enum RasterByteOrder
    Bgr
End Enum

Public Enum RasterViewPerspective
    TopLeft
End Enum

Public Enum RasterRegionCombineMode
    [Set]
    SetNot
    [And]
    [Or]
End Enum

''' <summary>
''' How a polygon is filled: Winding, or 0 for alternate.
''' </summary>
Public Enum LeadFillMode
    Winding = 1
End Enum

Public Enum RasterSizeFlags
    Bicubic = 1
End Enum

''' <summary>
''' How a viewer sizes its image: FitAlways scales it to fit, up or down; 0 shows it at its size.
''' </summary>
Public Enum RasterPaintSizeMode
    FitAlways = 1
End Enum

''' <summary>
''' Where a viewer puts its image on an axis: Center, or 0 for the near edge.
''' </summary>
Public Enum RasterPaintAlignMode
    Center = 1
End Enum
