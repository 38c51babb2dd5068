''' <summary>A search hit: its line in the result list and the page, text or picture it points at.</summary>
Public Class KNSearchResultItem
    Public Property Txt As String
    Public Property kni As KNItem
    Public Property kti As KNTextItem
    Public Property kii As KNImageItem
End Class

''' <summary>A time stamp on the open page and its top, where a search hit scrolls the page to.</summary>
Public Class KNSearchTextItem
    Public Property tb As TextBox
    Public Property y As Integer
End Class

''' <summary>
''' The search over all pages of a patient (CmdSearchRun): texts that hold Text, and tooth-chart
''' pictures whose tooth code has a tooth of SS(1) to SS(4), one box per quadrant, in that state.
''' </summary>
Public Class KNSearch
    Public Shared Function Search(KL As List(Of KNItem), Text As String, SS As String()) As List(Of KNSearchResultItem)
        Dim h As New List(Of KNSearchResultItem)

        ' Free text goes the other way, to narrow and lowercase. Note text is converted the same
        ' way, so width, case and katakana/hiragana differences are ignored.
        Dim sstt As String = StrConv(StrConv(StrConv(Text, VbStrConv.Hiragana), VbStrConv.Narrow), VbStrConv.Lowercase)
        For Each kni As KNItem In KL
            If Not String.IsNullOrEmpty(Text)
                For Each kti As KNTextItem In kni.TextCollection
                    ' The converted text is cached on the item at the first search and reused on
                    ' later ones.
                    If String.IsNullOrEmpty(kti.SearchText) Then
                        kti.SearchText = StrConv(StrConv(StrConv(kti.Text, VbStrConv.Hiragana), VbStrConv.Narrow), VbStrConv.Lowercase)
                    End If
                    If kti.SearchText.IndexOf(sstt) > -1
                        Dim ni As New KNSearchResultItem
                        ' Text of 17 characters or more is cut to its first 15. Text of 16
                        ' characters or fewer is shown whole.
                        If kti.Text.Length > 16 Then
                            ni.Txt = "(" & kni.Name & ")" & vbCrLf & kti.Text.Substring(0, 15)
                        Else
                            ni.Txt = "(" & kni.Name & ")" & vbCrLf & kti.Text
                        End If
                        ni.kni = kni
                        ni.kti = kti
                        h.Add(ni)
                    End If
                Next
            End If
            Dim SendFlg As Boolean = False
            For Each kii As KNImageItem In kni.ImageCollection
                ' The flag is reset for each image, so every image of an entry can still give its
                ' own result.
                SendFlg = False
                If kii.ShishikiArray Is Nothing Then
                    ' The array has 51 slots and slot 0 is never used. Slot p holds the status of
                    ' tooth position p, where p is the quadrant times 10 plus the tooth, so
                    ' positions run from 11 to 48. If Shishiki is not exactly 50 characters, every
                    ' slot stays 0 and no tooth code can match.
                    kii.ShishikiArray = New Integer(50) {}
                    If kii.Shishiki.Length = 50 Then
                        For i As Integer = 1 To 50
                            kii.ShishikiArray(i) = CInt(kii.Shishiki.Substring(i - 1, 1))
                        Next
                    End If
                End If
                For idx As Integer = 1 To 4
                    ' A box left empty keeps SS(idx) as Nothing, which VB treats as equal to "",
                    ' so that quadrant is skipped.
                    If SS(idx) <> "" Then
                        For j As Integer = 0 To SS(idx).Length - 1
                            Dim p As Integer = 0
                            Dim q As Integer = 0
                            ' q is the status value that must be stored at p. Plain digits 1 to 8
                            ' mean 1, circled digits mean 2, and letters A to E mean 3, which
                            ' covers teeth 1 to 5 only. For example, "③" in quadrant 2 gives p =
                            ' 23 and q = 2.
                            Select Case SS(idx).Substring(j, 1)
                                Case "１"
                                    p = idx * 10 + 1
                                    q = 1
                                Case "２"
                                    p = idx * 10 + 2
                                    q = 1
                                Case "３"
                                    p = idx * 10 + 3
                                    q = 1
                                Case "４"
                                    p = idx * 10 + 4
                                    q = 1
                                Case "５"
                                    p = idx * 10 + 5
                                    q = 1
                                Case "６"
                                    p = idx * 10 + 6
                                    q = 1
                                Case "７"
                                    p = idx * 10 + 7
                                    q = 1
                                Case "８"
                                    p = idx * 10 + 8
                                    q = 1
                                Case "①"
                                    p = idx * 10 + 1
                                    q = 2
                                Case "②"
                                    p = idx * 10 + 2
                                    q = 2
                                Case "③"
                                    p = idx * 10 + 3
                                    q = 2
                                Case "④"
                                    p = idx * 10 + 4
                                    q = 2
                                Case "⑤"
                                    p = idx * 10 + 5
                                    q = 2
                                Case "⑥"
                                    p = idx * 10 + 6
                                    q = 2
                                Case "⑦"
                                    p = idx * 10 + 7
                                    q = 2
                                Case "⑧"
                                    p = idx * 10 + 8
                                    q = 2
                                Case "Ａ"
                                    p = idx * 10 + 1
                                    q = 3
                                Case "Ｂ"
                                    p = idx * 10 + 2
                                    q = 3
                                Case "Ｃ"
                                    p = idx * 10 + 3
                                    q = 3
                                Case "Ｄ"
                                    p = idx * 10 + 4
                                    q = 3
                                Case "Ｅ"
                                    p = idx * 10 + 5
                                    q = 3
                            End Select
                            ' Characters outside the table leave p and q at 0 and are ignored. An
                            ' entry like "1x" searches tooth 1 only.
                            If p > 0 And q > 0 Then
                                If kii.ShishikiArray(p) = q Then
                                    Dim nsri As New KNSearchResultItem
                                    Dim sss As String = ""
                                    Select Case idx
                                        Case 1
                                            sss = "右上顎"
                                        Case 2
                                            sss = "左上顎"
                                        Case 3
                                            sss = "左下顎"
                                        Case 4
                                            sss = "右下顎"
                                    End Select
                                    sss = sss & SS(idx).Substring(j, 1)
                                    nsri.Txt = "(" & kni.Name & ")" & sss
                                    nsri.kni = kni
                                    nsri.kii = kii
                                    h.Add(nsri)
                                    SendFlg = True
                                    ' Only one result is taken per image. The first matching code
                                    ' ends this quadrant, and the check below skips the remaining
                                    ' quadrants.
                                    Exit For
                                End If

                            End If
                        Next
                    End If
                    If SendFlg = True Then
                        Exit For
                    End If
                Next
            Next
        Next
        Return h
    End Function
End Class
