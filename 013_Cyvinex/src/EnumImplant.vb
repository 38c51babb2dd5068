''' <summary>
''' Four implant values, Implant through Complete, numbered zero to three.
''' </summary>
Public Enum EnumImplant
    Implant
    Isyoku
    Remove
    Complete
End Enum
