''' <summary>
''' Values are implicit, running 0 to 43 in order. Append new members only at the end.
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
    ''' <summary>
    ''' Other is 13, not the highest value.
    ''' </summary>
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
    ''' <summary>お口を録画 (TVM): a patient's video fetched by TvmRelay</summary>
    TVM
    ''' <summary>The ortho visit sheet (023), its PDFs in the patient's PDF folder</summary>
    Ortho
    ''' <summary>The medicine handout (026, Medicine.exe), its PDFs in the patient's PDF folder</summary>
    Medicine
    Letter
    ''' <summary>Pictures with an original of the Ken imaging tools (.tw, .pano, .crio, .crpano, .ceph), stored by DE</summary>
    KenPhoto
    ''' <summary>Printouts kept as an image with their printed file as SourceFile</summary>
    Printer
End Enum
