''' <summary>
''' All is zero and Normal is one, so an unset variable reads All.
''' </summary>
Public Enum PocketFurcationEnum
    All
    Normal
End Enum
