''' <summary>
''' Gives ten members fixed codes 0 to 9; SetPicture, Other and Video have different numbers here
''' than in ExeIDEnum.
''' </summary>
Public Enum ImageTypeEnum
    Panorama = 0
    Cephalo = 1
    CT = 2
    Dental = 3
    IntraOral = 4
    Clinical = 5
    SetPicture = 6
    Other = 7
    FMS = 8
    Video = 9
End Enum
