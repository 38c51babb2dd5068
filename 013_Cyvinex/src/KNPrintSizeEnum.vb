''' <summary>
''' A3 is 0, so an unset field reads as A3.
''' </summary>
Public Enum KNPrintSizeEnum
    A3
    A4
    A5
    B4
    B5
    A6
    ''' <summary>短冊: a strip, printed on A7</summary>
    短冊
End Enum
