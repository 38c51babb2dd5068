''' <summary>
''' No is zero, then PI4 and BOP, so an unset variable reads No.
''' </summary>
Public Enum PocketBikoEnum
    No
    PI4
    BOP
End Enum
