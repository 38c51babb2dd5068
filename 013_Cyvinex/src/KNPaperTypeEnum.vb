''' <summary>
''' Two paper kinds: Note is zero and Paper is one.
''' </summary>
Public Enum KNPaperTypeEnum
    Note
    Paper
End Enum
