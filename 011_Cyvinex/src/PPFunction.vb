''' <summary>
''' The summary figures of a pocket exam, computed from its per-site values.
''' </summary>
Public Class PPFunction

    ' Approximate root circumference (mm) at the cementoenamel junction by position in the
    ' quadrant (1 central incisor to 8 third molar), upper and lower jaw.
    Private Shared ReadOnly UpperRoot As Double() = {0, 20, 17, 23, 21, 20, 32, 30, 28}
    Private Shared ReadOnly LowerRoot As Double() = {0, 14, 15, 20, 18, 18, 29, 27, 26}

    ''' <summary>
    ''' Decodes the saved strings (Functions.OpenPocketData) and sets ToothCount, AllCount, PDAve,
    ''' Count4/PI4 (sites 4-5 mm), Count6/PI6 (sites 6 mm and deeper), the same per tooth by its
    ''' deepest site (Count4ha/PI4ha, Count6ha/PI6ha), Countb/BOP (bleeding sites) and PISA (mm²).
    ''' Teeth with Kensashi 1 or 2 are measured; PMode gives 1, 4 or 6 sites a tooth. With
    ''' PocketBloodHa the bleeding mark of site 1 stands for the whole tooth.
    ''' </summary>
    Public Shared Sub CalcPocket(pj As PocketItem, KI As KanjyaItem, BS As BaseSettingInfo)
        Functions.OpenPocketData(pj, KI)
        Dim sites As Integer = If(pj.PMode = PocketModeEnum.Mode1, 1, If(pj.PMode = PocketModeEnum.Mode4, 4, 6))
        Dim teeth = 0, all = 0, c4 = 0, c6 = 0, c4ha = 0, c6ha = 0, cb = 0, depth = 0
        Dim pisa As Double = 0
        For q = 1 To 4
            For n = 1 To 8
                Dim ha = q * 10 + n
                If pj.Kensashi(ha) <> 1 AndAlso pj.Kensashi(ha) <> 2 Then Continue For
                teeth += 1
                all += sites
                Dim deepest = 0, bleed = 0, sum = 0
                For j = 1 To sites
                    Dim p = pj.Pocket(j, ha)
                    sum += p
                    deepest = Math.Max(deepest, p)
                    If p >= 6 Then c6 += 1 Else If p >= 4 Then c4 += 1
                    Dim mark = If(pj.BMode = PocketBloodModeEnum.PocketBloodHa, 1, j)
                    If pj.Syuketsu(mark, ha) = 1 OrElse pj.Haino(mark, ha) = 1 Then bleed += 1
                Next
                If deepest >= 6 Then c6ha += 1 Else If deepest >= 4 Then c4ha += 1
                depth += sum
                cb += bleed
                Dim root = If(q <= 2, UpperRoot(n), LowerRoot(n))
                pisa += sum / sites * root * bleed / sites
            Next
        Next
        pj.ToothCount = teeth
        pj.AllCount = all
        pj.Count4 = c4
        pj.Count6 = c6
        pj.Count4ha = c4ha
        pj.Count6ha = c6ha
        pj.Countb = cb
        pj.PI4 = Percent(c4, all)
        pj.PI6 = Percent(c6, all)
        pj.PI4ha = Percent(c4ha, teeth)
        pj.PI6ha = Percent(c6ha, teeth)
        pj.BOP = Percent(cb, all)
        pj.PDAve = If(all = 0, 0, CSng(Math.Round(depth / all, 1)))
        pj.PISA = Math.Round(pisa, 1)
    End Sub

    Private Shared Function Percent(part As Integer, whole As Integer) As Integer
        If whole = 0 Then Return 0
        Return CInt(Math.Round(part * 100.0 / whole))
    End Function
End Class
