''' <summary>
''' Normal is 0 and the default. Values run to 29, so append only at the end.
''' </summary>
Public Enum KarteEnum
    Normal
    Aquilax
    YDS
    Asano
    Hitachi
    Nhosa
    MIC
    Vantec
    Delta
    CSV
    DentalSystems
    Media
    Taijyu
    LEAD
    Optec
    SunSystem
    Softteks
    Selvolia
    ITSS
    Idens
    Planet
    Power4G
    Recec
    Expert
    OEC
    THS
    WandD
    CSV10
    Santemed
    DentalHeart
    ''' <summary>An electronic chart that hands its prescriptions to Medicine.exe in an INI file</summary>
    電子
    Profit
    Profit3
End Enum
