''' <summary>
''' Before is zero and After is one, so an unset variable means Before.
''' </summary>
Public Enum PocketBloodBAEnum
    Before
    After
End Enum
