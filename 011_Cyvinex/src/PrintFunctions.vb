Imports O2S.Components.PDF4NET.Graphics
Imports O2S.Components.PDF4NET.Graphics.Shapes

''' <summary>Helpers shared by the print layouts that fill PDF templates.</summary>
Public Class PrintFunctions
    ''' <summary>
    ''' Sets the text alignment of tfo to the layout position and returns tfo. Both enums run row by
    ''' row from the top left; All leaves the alignment as it is.
    ''' </summary>
    Public Shared Function SetAlign(bp As LayoutPosition, tfo As PDFTextFormatOptions) As PDFTextFormatOptions
        If bp <= LayoutPosition.BottomRight Then tfo.Align = CType(CInt(bp), PDFTextAlign)
        Return tfo
    End Function
End Class
