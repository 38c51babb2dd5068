''' <summary>
''' 全体で共通の定義
''' </summary>
Public Class GlobalBase
    ''' <summary>
    ''' カルテ番号の桁ルール（BaseSettingInfo.PatientRool に数値で保存）
    ''' </summary>
    Public Enum PatientRoolEnum
        NONE = 0
        K4
        K5
        K6
        K7
        K8
        K9
        K10
        K10_FREE
        ITOEN_13
        NARITA_10
        DENTI7OUR
    End Enum
End Class
