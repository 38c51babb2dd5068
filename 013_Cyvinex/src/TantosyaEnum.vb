''' <summary>
''' Dr is zero, Dh one and Other two, so an unset variable reads Dr.
''' </summary>
Public Enum TantosyaEnum
    Dr
    Dh
    Other
End Enum
