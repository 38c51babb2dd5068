''' <summary>
''' 実行ID
''' </summary>
Public Enum ExeIDEnum As Integer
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
    ''' <summary>
    ''' FrmMain converts only records tagged Video or VideoOld, then retags them as VideoMP4.
    ''' </summary>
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
    Kavo = 27
    QRware = 28
    XeraOne = 29
    ''' <summary>
    ''' XmlSerializer stores enum fields by member name, so renaming a member breaks reading
    ''' existing XML even if its number stays.
    ''' </summary>
    VideoMP4 = 30
    VideoMILKIN = 31
    VideoShikon = 32
    VistaSoft = 33
    SURGEONE = 34
    InformDocument = 35
    ProfitMyPage = 36
    OD01V1 = 37
    MEDIT = 38
    JMM = 39
    iCAT = 40
    RayScan = 41
    Osada = 42
    XOther = 43
End Enum
