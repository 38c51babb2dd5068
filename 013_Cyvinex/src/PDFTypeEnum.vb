''' <summary>
''' Seven PDF kinds, from Old at zero to Other at six.
''' </summary>
Public Enum PDFTypeEnum
    Old
    Quotation
    Medicine
    KokuJyoho
    Plaque
    Pocket
    Other
End Enum
