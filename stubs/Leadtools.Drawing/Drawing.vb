' Stand-in for the LEADTOOLS GDI+ bridge assembly (Leadtools.Drawing), which no package registry
' serves: conversion between RasterImage and System.Drawing images and colours, and drawing onto a
' RasterImage with System.Drawing. Only the members that the callers call.
Imports System.Drawing

Public NotInheritable Class RasterImageConverter
    ''' <summary>
    ''' A RasterImage holding a copy of image's pixels.
    ''' </summary>
    Public Shared Function ConvertFromImage(image As Image, options As ConvertFromImageOptions) As RasterImage
        Return RasterImage.FromImage(image)
    End Function

    ''' <summary>
    ''' A new 32-bit bitmap holding a copy of image's pixels.
    ''' </summary>
    Public Shared Function ConvertToImage(image As RasterImage, options As ConvertToImageOptions) As Image
        Return New Bitmap(image.Bitmap)
    End Function
End Class

Public Enum ConvertFromImageOptions
    None
End Enum

Public Enum ConvertToImageOptions
    None
End Enum

Public NotInheritable Class RasterColorConverter
    Public Shared Function FromColor(color As Color) As RasterColor
        Return New RasterColor(color.R, color.G, color.B)
    End Function
End Class

''' <summary>
''' A System.Drawing Graphics that draws straight onto a RasterImage's pixels.
''' </summary>
Public Class RasterImageGdiPlusGraphicsContainer
    Implements IDisposable

    Public Sub New(image As RasterImage)
        Graphics = System.Drawing.Graphics.FromImage(image.Bitmap)
    End Sub

    Public ReadOnly Property Graphics As Graphics

    Public Sub Dispose() Implements IDisposable.Dispose
        Graphics.Dispose()
    End Sub
End Class
