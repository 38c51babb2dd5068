''' <summary>
''' Members have no explicit values, so each number is its position from 0. Inserting or reordering
''' shifts every later number; only appending at the end keeps the existing ones.
''' </summary>
Public Enum ExeIDEnum
    TW

    TW3D

    TatsujinPlus

    DBSWin

    Cliniview

    Xera

    Xera3D

    FineCube

    'Knowleadge入力
    Plaque

    Pocket

    Picture

    Quotation

    SetPicture

    Other

    iVIEW

    NAOMI

    PDF

    Video

    ''' <summary>
    ''' 2017年以前の動画であることを意味する
    ''' </summary>
    VideoOld

    VideoOther

    ''' <summary>
    ''' 国重交付申請
    ''' </summary>
    KokuJyoho

    RC
    Diagnodent
    EuroPerio
    Sirona
    Asahi
    GC
    Kavo
    QRware
    XeraOne

    VideoMP4
    VideoMILKIN
    VideoShikon
    VistaSoft
    SURGEONE

    ''' <summary>
    ''' インフォーム文書
    ''' </summary>
    InformDocument

    ''' <summary>
    ''' 収益MyPage
    ''' </summary>
    ProfitMyPage

    ''' <summary>
    ''' OD01v1(クッシング)
    ''' </summary>
    OD01V1

    MEDIT

    JMM

    iCAT

    RayScan

    Osada

    ''' <summary>
    ''' X-XX-XXXX形式.必要な場合、さらに分割する予定
    ''' </summary>
    XOther
End Enum
''' <summary>
''' 画像種類
''' </summary>
Public Enum ImageTypeEnum
    ''' <summary>
    ''' Numbered by position as well: Panorama is 0 and Sound is 15.
    ''' </summary>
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

    ''' <summary>
    ''' 動画
    ''' </summary>
    Video

    ''' <summary>
    ''' 顔貌
    ''' </summary>
    Face
    Cadcam
    ''' <summary>
    ''' OCT用 微妙に違うため別ハッシュにしておく
    ''' </summary>
    OCT
    STL
    Sound
End Enum
''' <summary>
''' PDFの簡易分類用
''' </summary>
Public Enum PDFTypeEnum
    ''' <summary>
    ''' Names shared with ExeIDEnum have different numbers, for example Quotation is 1 here but 11
    ''' there. Convert between them by name.
    ''' </summary>
    Old '旧式
    Quotation '見積
    Medicine '薬関連
    KokuJyoho '国重交付
    Plaque 'PlaqueからのPDF
    Pocket 'PocketからのPDF
    Other
End Enum
