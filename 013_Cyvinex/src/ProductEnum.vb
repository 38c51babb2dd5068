''' <summary>
''' Twenty-nine products numbered by position, Pocket zero through Kyosei twenty-eight; inserting a
''' member shifts every later value.
''' </summary>
Public Enum ProductEnum
    Pocket
    Plaque
    KokuJyoho
    EuroPerio
    ChiryoKeikaku
    RC
    Diag
    Twain
    VideoCapture
    HikakuMovie
    Quotation
    OptionalData
    Medicine
    Letter
    Memo
    Implant
    Recording
    Movie
    Picture
    ImportX
    Edit
    SearchPicture
    Open
    Cambra
    Ortho
    Tvm
    KaruteNote
    Rireki
    Kyosei
End Enum
