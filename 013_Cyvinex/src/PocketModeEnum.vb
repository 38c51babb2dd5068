''' <summary>
''' Mode1, Mode4 and Mode6 hold zero, one and two, not their digits.
''' </summary>
Public Enum PocketModeEnum
    Mode1
    Mode4
    Mode6
End Enum
