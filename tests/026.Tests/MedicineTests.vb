Imports System.IO
Imports Xunit

''' <summary>The medicine handout's logic that needs no WPF.</summary>
Public Class MedicineTests

    <Fact>
    Public Sub ChartIniGivesTheMatchedMedicinesWithTheirDoses()
        Dim f = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".ini")
        File.WriteAllText(f, String.Join(vbCrLf, {
            "[INNAI01]", "YAKUCD=A1", "TOYAKU=1", "SURYO=6", "KAISU=14",
            "[INNAI02]", "MEISHO=SALVE", "TOYAKU=3", "SURYO=5", "KAISU=1",
            "[INNAI03]", "YAKUCD=A1", "TOYAKU=3", "SURYO=1"}))
        Dim m As New MedicineMaster With {.Items = New List(Of MedicineMasterItem) From {
            New MedicineMasterItem With {.ID = 1, .KaruteCode = "A1", .Kbn = MedicineKbnEnum.Naifuku, .YoryoEnzanFlg = True, .YohoKaisu = 3},
            New MedicineMasterItem With {.ID = 2, .KaruteCode = "SALVE", .Kbn = MedicineKbnEnum.Gaiyo, .Yoryo = "0"}}}
        Try
            Dim rows = MedicineImport.Read(f, m)

            ' An internal medicine takes the day's dose (6 over 3 doses) and the amount; an external
            ' one keeps its master values with a dose of 0 shown blank; code A1 given as external
            ' matches nothing.
            Assert.Equal(2, rows.Count)
            Assert.Equal({"1", "2", "14"}, {CStr(rows(0).Item.ID), rows(0).Yoryo, rows(0).Syohoryo})
            Assert.Equal(2, rows(1).Item.ID)
            Assert.Equal("", rows(1).Yoryo)
            Assert.Null(rows(1).Syohoryo)
        Finally
            File.Delete(f)
        End Try
    End Sub
End Class
