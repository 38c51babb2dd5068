''' <summary>
''' Four medicine divisions, from Naifuku at zero to Injection at three.
''' </summary>
Public Enum MedicineKbnEnum
    Naifuku
    Gaiyo
    Tonpuku
    Injection
End Enum
