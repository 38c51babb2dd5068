''' <summary>
''' The direct import (-o, -f) from an electronic chart's INI file: sections INNAI01 to INNAI06, each
''' one medicine (MEISHO name, YAKUCD code, TOYAKU kind 1 internal, 2 injection, 3 external,
''' SURYO dose, KAISU amount), matched against the medicine master.
''' </summary>
Public Class MedicineImport
    ''' <summary>A matched medicine; Yoryo and Syohoryo replace the master's dose and amount unless Nothing.</summary>
    Public Class Row
        Public Item As MedicineMasterItem
        Public Yoryo As String
        Public Syohoryo As String
    End Class

    ''' <summary>The matched medicines of file f, in section order.</summary>
    Public Shared Function Read(f As String, m As MedicineMaster) As List(Of Row)
        Dim Rows As New List(Of Row)
        Dim ini As New NIni(f)
        For i As Integer = 1 To 6
            ' Sections are named INNAI01 to INNAI06 (i = 3 reads INNAI03). A section
            ' counts if it has either a name or a code.
            If ini.GetIniString("INNAI" & String.Format("{0:D2}", i), "MEISHO", "") <> "" Or ini.GetIniString("INNAI" & String.Format("{0:D2}", i), "YAKUCD", "") <> "" Then

                Dim Yun As MedicineKbnEnum
                ' Yun has no initializer, so a TOYAKU value other than 1, 2 or 3 keeps the
                ' kind from the previous section, because VB keeps loop-body locals across
                ' iterations. On the first section it stays at the enum's zero value.
                Select Case ini.GetIniString("INNAI" & String.Format("{0:D2}", i), "TOYAKU", "")
                    Case "1"
                        Yun = MedicineKbnEnum.Naifuku
                    Case "2"
                        Yun = MedicineKbnEnum.Injection
                    Case "3"
                        Yun = MedicineKbnEnum.Gaiyo
                End Select
                ' A master item matches by code and kind together, or by its KaruteCode
                ' equal to the name. The first match wins.
                Dim y1 As MedicineMasterItem = m.Items.Where(Function(c) (c.KaruteCode = ini.GetIniString("INNAI" & String.Format("{0:D2}", i), "YAKUCD", "") And c.Kbn = Yun) Or c.KaruteCode = ini.GetIniString("INNAI" & String.Format("{0:D2}", i), "MEISHO", "")).FirstOrDefault
                If y1 IsNot Nothing Then
                    Dim r As New Row With {.Item = y1}
                    If y1.Kbn <> MedicineKbnEnum.Gaiyo Then
                        ' When YoryoEnzanFlg is set, the dose field gets SURYO divided by
                        ' YohoKaisu. For example, SURYO 6 with YohoKaisu 3 shows 2, and
                        ' SURYO 10 shows 3.333333 because the division is done in Single.
                        If y1.YoryoEnzanFlg Then
                            If IsNumeric(ini.GetIniString("INNAI" & String.Format("{0:D2}", i), "SURYO", "0")) Then
                                Dim y2 As Single = ini.GetIniString("INNAI" & String.Format("{0:D2}", i), "SURYO", "0")
                                Dim y3 As Integer = y1.YohoKaisu
                                ' A YohoKaisu of zero or less shows the raw SURYO instead
                                ' of dividing.
                                If y3 > 0 Then
                                    r.Yoryo = y2 / y3
                                Else
                                    r.Yoryo = ini.GetIniString("INNAI" & String.Format("{0:D2}", i), "SURYO", "")
                                End If
                            Else
                                r.Yoryo = ini.GetIniString("INNAI" & String.Format("{0:D2}", i), "SURYO", "")
                            End If
                        Else
                            r.Yoryo = ini.GetIniString("INNAI" & String.Format("{0:D2}", i), "SURYO", "")
                        End If
                        r.Syohoryo = ini.GetIniString("INNAI" & String.Format("{0:D2}", i), "KAISU", "")
                    Else
                        ' For external medicines SURYO and KAISU are not copied, and a
                        ' dose of "0" is shown as blank.
                        If y1.Yoryo = "0" Then
                            r.Yoryo = ""
                        End If
                    End If
                    ' Only matched sections give rows, so unmatched sections leave no empty
                    ' rows between filled ones.
                    Rows.Add(r)
                End If
            End If
        Next
        Return Rows
    End Function
End Class
