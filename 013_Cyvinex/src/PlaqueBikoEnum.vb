''' <summary>
''' No is zero and Yes is one, so an unset variable means No.
''' </summary>
Public Enum PlaqueBikoEnum
    No
    Yes
End Enum
