''' <summary>A patient's age in whole years and months (#AGE# of the ortho sheet).</summary>
Friend Class AgeItem
  Public Year As Integer
  Public Month As Integer
End Class

Friend Module AgeFunctions
  Friend Function GetAge2(ByVal Birth As Date) As AgeItem
    '変数定義
    Dim Age As New AgeItem

    '年齢測定不能なら終わる
    If Birth = Nothing Then
      Age.Year = 0
      Age.Month = 0
      Return Age
    End If

    ' DateDiff in years counts calendar-year boundaries, so a year is taken off before the
    ' birthday is reached. In the same month but before the day, the age is one year less plus 11
    ' months.
    If Birth.Month = Today.Month Then
      If Today.Day >= Birth.Day Then
        Age.Year = DateDiff(DateInterval.Year, Birth, Today)
        Age.Month = 0
      Else
        Age.Year = DateDiff(DateInterval.Year, Birth, Today) - 1
        Age.Month = 11
      End If
    ElseIf Today.Month > Birth.Month Then
      Age.Year = DateDiff(DateInterval.Year, Birth, Today)
      If Today.Day >= Birth.Day Then
        Age.Month = Today.Month - Birth.Month
      Else
        ' Example: born in month 3 on day 20, today in month 5 on day 10 gives month 5 - 3 - 1 =
        ' 1.
        Age.Month = Today.Month - Birth.Month - 1
      End If
    Else
      Age.Year = DateDiff(DateInterval.Year, Birth, Today) - 1
      If Today.Day >= Birth.Day Then
        ' Example: born in month 11 on day 5, today in month 2 on day 10 gives year difference - 1
        ' and month 2 - 11 + 12 = 3.
        Age.Month = Today.Month - Birth.Month + 12
      Else
        Age.Month = Today.Month - Birth.Month - 1 + 12
      End If
    End If
    Return Age
  End Function
End Module
