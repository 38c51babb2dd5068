Imports Xunit

''' <summary>The ortho sheet's logic that needs no WPF.</summary>
Public Class OrthoTests

    ''' <summary>#AGE#: whole years and months, never negative, before and after the birthday in any month.</summary>
    <Fact>
    Public Sub AgeCountsWholeMonthsOnEitherSideOfTheBirthday()
        For n = 0 To 24
            Dim b = Today.AddMonths(-n)
            Dim age = GetAge2(b)
            Assert.Equal(n \ 12, age.Year)
            Assert.Equal(n Mod 12, age.Month)
            ' A day later in the month: that month is not complete yet.
            If n > 0 AndAlso Today.Day < 28 Then
                age = GetAge2(New Date(b.Year, b.Month, Today.Day + 1))
                Assert.Equal({(n - 1) \ 12, (n - 1) Mod 12}, {age.Year, age.Month})
            End If
        Next
        Assert.Equal({0, 0}, {GetAge2(Nothing).Year, GetAge2(Nothing).Month})
    End Sub
End Class
