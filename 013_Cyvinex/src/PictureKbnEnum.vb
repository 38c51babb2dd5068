''' <summary>
''' Patient is zero and Master is one, so an unset variable reads Patient.
''' </summary>
Public Enum PictureKbnEnum
    Patient
    Master
End Enum
