''' <summary>
''' KanjyaItem.Sex as the patient records store it: 1 male, 2 female.
''' </summary>
Public Enum SexEnum
    Men = 1
    Women = 2
End Enum
