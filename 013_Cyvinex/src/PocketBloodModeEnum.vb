''' <summary>
''' Two modes: PocketBloodHa is zero and PocketBloodBui is one.
''' </summary>
Public Enum PocketBloodModeEnum
    PocketBloodHa
    PocketBloodBui
End Enum
