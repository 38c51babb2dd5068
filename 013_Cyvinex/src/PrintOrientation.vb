''' <summary>
''' Horizontal is zero and Vertical is one, so an unset variable means Horizontal.
''' </summary>
Public Enum PrintOrientation
    Horizontal
    Vertical
End Enum
