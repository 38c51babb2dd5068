''' <summary>
''' Portrait is zero and Landscape is one, so an unset variable means Portrait.
''' </summary>
Public Enum PrintOrientationEnum
    Portrait
    Landscape
End Enum
