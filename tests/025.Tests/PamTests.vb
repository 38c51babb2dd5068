Imports Xunit

Public Class PamTests

    ''' <summary>
    ''' The raw reading 0 is the top of each scale; past the point where a curve falls below zero
    ''' (Mode7 gives -0.76 at 500, Mode13 gives -7.6 at 1000) the value stays at 0.
    ''' </summary>
    <Theory>
    <InlineData(Pam.PamMode.Mode7, 0, 7)>
    <InlineData(Pam.PamMode.Mode7, 500, 0)>
    <InlineData(Pam.PamMode.Mode13, 0, 13)>
    <InlineData(Pam.PamMode.Mode13, 1000, 0)>
    Public Sub ReadingsFollowTheCurveOfTheMode(Mode As Pam.PamMode, RealValue As Integer, Value As Integer)
        Assert.Equal(Value, Pam.GetValue(Mode, RealValue))
    End Sub

    ''' <summary>With no Pam device listed the port is "".</summary>
    <Fact>
    Public Sub NoDeviceGivesNoPort()
        Assert.Equal("", Pam.GetPamPortName())
    End Sub
End Class
