''' <summary>
''' Assigns 27 members explicit integer codes 0 to 26, with no gaps or repeats, so each member keeps
''' its number even if the declarations are reordered.
''' </summary>
Public Enum ExeIDEnum
    TW = 0
    TW3D = 1
    TatsujinPlus = 2
    DBSWin = 3
    Cliniview = 4
    Xera = 5
    Xera3D = 6
    FineCube = 7
    Plaque = 8
    Pocket = 9
    Picture = 10
    Quotation = 11
    SetPicture = 12
    Other = 13
    iVIEW = 14
    NAOMI = 15
    PDF = 16
    Video = 17
    VideoOld = 18
    VideoOther = 19
    KokuJyoho = 20
    RC = 21
    Diagnodent = 22
    EuroPerio = 23
    Sirona = 24
    Asahi = 25
    GC = 26
End Enum
