Imports System

''' <summary>
''' Members take implicit values from 0 in declaration order, Panorama 0 through Sound 14; inserting
''' or reordering shifts the value of every later member.
''' </summary>
Public Enum ImageTypeEnum
    Panorama
    Cephalo
    CT
    Dental
    IntraOral
    Clinical
    SetPicture
    Other
    FMS
    Video
    Face
    Cadcam
    OCT
    STL
    Sound
End Enum

''' <summary>
''' Values also count from 0, so Other is 13 and thirty more members follow it, up to XOther at 43;
''' adding members at the end keeps the existing values.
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
    VideoOld
    VideoOther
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
    InformDocument
    ProfitMyPage
    OD01V1
    MEDIT
    JMM
    iCAT
    RayScan
    Osada
    XOther
End Enum


Public Enum PictureKbnEnum
    Patient
    Master
End Enum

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
End Enum

Public Enum PDFTypeEnum
    Old
    Quotation
    Medicine
    KokuJyoho
    Plaque
    Pocket
    Other
End Enum


Public Enum TantosyaEnum
    Dr
    Dh
    Other
End Enum

Public Enum PrintOrientationEnum
    Portrait
    Landscape
End Enum
Public Enum PrintPaperSize
    A4
    B5
End Enum

Public Enum PlaqueModeEnum
    OLeary
    Tsuho
End Enum

Public Enum PlaqueBikoEnum
    No
    Yes
End Enum

''' <summary>
''' Mode1, Mode4 and Mode6 are 0, 1 and 2, not 1, 4 and 6; PocketController maps the request's PMode
''' numbers 1, 4 and 6 onto them explicitly.
''' </summary>
Public Enum PocketModeEnum
    Mode1
    Mode4
    Mode6
End Enum

Public Enum PocketBloodModeEnum
    PocketBloodHa
    PocketBloodBui
End Enum

Public Enum PocketBloodBAEnum
    Before
    After
End Enum

Public Enum PocketFurcationEnum
    All
    Normal
End Enum

Public Enum PocketBikoEnum
    No
    PI4
    BOP
End Enum

Public Enum LayoutPosition
    TopLeft
    TopCenter
    TopRight
    MiddleLeft
    MiddleCenter
    MiddleRight
    BottomLeft
    BottomCenter
    BottomRight
End Enum


''' <summary>
''' KokuImportController switches on KokuItem.BlockModeEnum, not on this type.
''' </summary>
Public Enum MedicineKbnEnum
    Naifuku
    Gaiyo
    Tonpuku
End Enum
