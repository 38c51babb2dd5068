''' <summary>
''' 画像種別
''' </summary>
Public Enum ImageTypeEnum As Integer
    Panorama = 0
    Cephalo = 1
    CT = 2
    Dental = 3
    IntraOral = 4
    Clinical = 5
    SetPicture = 6
    Other = 7
    FMS = 8
    ''' <summary>
    ''' Saved in ImageInfomation.ImageType; XmlSerializer writes this member's name, not its number.
    ''' </summary>
    Video = 9
    Face = 10
    Cadcam = 11
    OCT = 12
    STL = 13
End Enum
