''' <summary>
''' A4 is zero, B5 one and B4 two, so an unset variable means A4.
''' </summary>
Public Enum PrintPaperSize
    A4
    B5
    B4
End Enum
