''' <summary>
''' Three plaque modes: OLeary zero, Tsuho one, E1 two.
''' </summary>
Public Enum PlaqueModeEnum
    OLeary
    Tsuho
    E1
End Enum
