''' <summary>
''' Eighteen image kinds by position, Panorama zero through PDF seventeen.
''' </summary>
Public Enum ImageTypeEnum
    Panorama
    Cephalo
    CT
    Dental
    IntraOral
    Clinical
    SetPicture
    Shishiki
    Other
    FMS
    Video
    Face
    Cadcam
    OCT
    STL
    Sound
    Karte
    PDF
End Enum
