''' <summary>
''' Explicit values keep each member's number fixed if members are reordered.
''' </summary>
Public Enum PDFTypeEnum As Integer
  ''' <summary>
  ''' Zero, so an unassigned PDFTypeEnum defaults to Old.
  ''' </summary>
  Old = 0             '旧版
  Quotation = 1       '御見積書
  Medicine = 2        'お薬表
  KokuJyoho = 3       '告示材料表
  Plaque = 4          '麻薬処方掲示
  Pocket = 5          '麻薬処方控え
  Other = 6           'その他
End Enum
