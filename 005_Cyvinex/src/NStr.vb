Imports System.Text
Imports Microsoft.Win32

Public Class NStr

    ''' <summary>
    ''' GetLastDay builds the first of the month as text "yyyy/MM/01", adds one month and steps back
    ''' one day, so month length and leap years come from DateAdd. For example, a February date in a
    ''' leap year goes to February 1, then March 1, then February 29. Year and Month are used only
    ''' when Kijyunbi is left at the default Date value.
    ''' </summary>
    Public Shared Function GetLastDay(Optional ByVal Kijyunbi As Date = Nothing, Optional ByVal Year As Integer = Nothing, Optional ByVal Month As Integer = Nothing) As Date
        If Kijyunbi <> Nothing Then
            GetLastDay = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, CDate(Format(Kijyunbi, "yyyy") & "/" & Format(Kijyunbi, "MM") & "/01")))
        Else
        GetLastDay = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, CDate(CStr(Year) & "/" & CStr(Month) & "/01")))
        End If
    End Function

    ''' <summary>
    ''' Each of the nine characters that Windows forbids in file names becomes its full-width form.
    ''' The text is kept readable and the character count stays the same, so the result can serve as
    ''' a file name.
    ''' </summary>
    Public Shared Function ReplaceFileName(ByVal Str As String) As String
        Dim WGyo As String

            WGyo = Replace(Str, "\", "￥")
            WGyo = Replace(WGyo, "/", "／")
            WGyo = Replace(WGyo, "*", "＊")
            WGyo = Replace(WGyo, ":", "：")
            WGyo = Replace(WGyo, "?", "？")
            WGyo = Replace(WGyo, "|", "｜")
            WGyo = Replace(WGyo, "<", "＜")
            WGyo = Replace(WGyo, ">", "＞")
            WGyo = Replace(WGyo, """", ChrW(&HFF02))

            ReplaceFileName = WGyo

    End Function

    ''' <summary>
    ''' DateDiff by year counts only calendar year boundaries crossed, so one is subtracted while
    ''' this year's birthday is still ahead. For example, someone born in October, measured in March
    ''' thirty years later, gets DateDiff 30 and returns 29. The default Date value returns 0.
    ''' </summary>
    Public Shared Function GetAge(ByVal Birth As Date) As Long
     If Birth <> Nothing Then
       If Birth.Month = Today.Month Then
         If Today.Day >= Birth.Day Then
           GetAge = DateDiff(DateInterval.Year, Birth, Today)
         Else
           GetAge = DateDiff(DateInterval.Year, Birth, Today) - 1
         End If
       ElseIf Today.Month > Birth.Month Then
           GetAge = DateDiff(DateInterval.Year, Birth, Today)
       Else
           GetAge = DateDiff(DateInterval.Year, Birth, Today) - 1
       End If
     Else
       GetAge = 0
     End If
    End Function

    ''' <summary>
    ''' Same rule as GetAge, but the age is measured on Kijyunbi instead of today; only Birth is
    ''' checked for the default value.
    ''' </summary>
    Public Shared Function GetAge2(ByVal Birth As Date, ByVal Kijyunbi As Date) As Long
        If Birth <> Nothing Then
            If Birth.Month = Kijyunbi.Month Then
                If Kijyunbi.Day >= Birth.Day Then
                    GetAge2 = DateDiff(DateInterval.Year, Birth, Kijyunbi)
                Else
                    GetAge2 = DateDiff(DateInterval.Year, Birth, Kijyunbi) - 1
                End If
            ElseIf Kijyunbi.Month > Birth.Month Then
                GetAge2 = DateDiff(DateInterval.Year, Birth, Kijyunbi)
            Else
                GetAge2 = DateDiff(DateInterval.Year, Birth, Kijyunbi) - 1
            End If
        Else
            GetAge2 = 0
        End If
    End Function

    'バイト数を返す
    Public Shared Function LenMbcs(ByVal str As String) As Long
        ' Returns the byte length in code page 932 (Shift_JIS). Half-width characters count 1 and
        ' full-width characters count 2, so "ab" gives 2 and "ａｂ" gives 4. Because VB treats
        ' Nothing as equal to "", a null string also returns 0.
        If str = "" Then
            LenMbcs = 0
        Else
            LenMbcs = System.Text.Encoding.GetEncoding(932).GetByteCount(str)
        End If

    End Function

    ''' <summary>
    ''' After narrowing and removing hyphens, only 3 to 7 half-width digits are accepted, and the
    ''' result is shaped as "NNN-NNNN" with zero padding. For example, "12345" gives "123-4500",
    ''' while four or six digits keep only the first three, as in "123-0000". Any other input gives
    ''' "".
    ''' </summary>
    Public Shared Function CheckYubin(ByVal StrData As String) As String
        Dim Str As String
        Str = StrData
        Str = StrConv(Str, vbNarrow)
        Str = Replace(Str, "-", "")

        ' A byte count that differs from the character count means a double-byte character
        ' survived the narrowing.
        If Str = "" Or LenMbcs(Str) <> Len(Str) Or LenMbcs(Str) > 7 Then
            Return ""
        End If
        If NumberCheck(Str) Then
            ' One or two digits are rejected, like non-digits.
            If Len(Str) > 2 Then
                Select Case Len(Str)
                    Case 3
                        Str = Str + "-" & "0000"
                    Case 4
                        Str = Mid(Str, 1, 3) & "-" & "0000"
                    Case 5
                        Str = Mid(Str, 1, 3) & "-" & Mid(Str, 4, 2) & "00"
                    Case 6
                        Str = Mid(Str, 1, 3) & "-" & "0000"
                    Case 7
                        Str = Mid(Str, 1, 3) & "-" & Mid(Str, 4, 4)
                End Select

                Return Str
            Else
                Return ""
            End If
        Else
            Return ""
        End If


    End Function

    Public Shared Function CutZero(ByVal Data As String) As String

        ' Leading "0" characters are removed one at a time, so "0012" gives "12" and "000" gives
        ' "". Mid on an empty string returns "", which ends the loop.
        While Mid(Data, 1, 1) = "0"
            Data = Mid(Data, 2, Data.Length - 1)
        End While

        Return Data

    End Function

    Public Shared Function NumberCheck(ByVal Data As String) As Boolean
        Dim i As Integer
        Dim Str As String

        If Data = "" Then
            Return False
        End If

        ' Rejects any character that takes two bytes in code page 932, such as full-width digits,
        ' before the per-character test.
        If Data.Length <> LenMbcs(Data) Then
            Return False
        End If

        ' Only the ASCII digits 0 to 9 pass; any other character returns False at once.
        For i = 1 To Data.Length
            Str = Mid(Data, i, 1)
            Select Case Str
                Case "1"
                    Continue For
                Case "2"
                    Continue For
                Case "3"
                    Continue For
                Case "4"
                    Continue For
                Case "5"
                    Continue For
                Case "6"
                    Continue For
                Case "7"
                    Continue For
                Case "8"
                    Continue For
                Case "9"
                    Continue For
                Case "0"
                    Continue For
                Case Else
                    Return False
            End Select
        Next
        Return True
    End Function

	Public Shared Function SizeChange(ByVal StrData As String, ByVal cSize As Integer) As String
        Dim Wsize As Integer
        Dim Buf As String
        'バイト数を求める
        Wsize = 1
        ' Grows the prefix until it exceeds cSize bytes, then steps back one character, so a
        ' double-byte character is never split. For example, "あいう" with cSize 3 stops at a 4-byte
        ' prefix and keeps "あ". With cSize 0 the result is "".
        If LenMbcs(StrData) > cSize Then
            While LenMbcs(Mid(StrData, 1, Wsize)) <= cSize
                Wsize = Wsize + 1
            End While

            Wsize = Wsize - 1
            Buf = Mid(StrData, 1, Wsize)
        Else
            Buf = StrData
        End If

        SizeChange = Buf
    End Function

    Public Shared Function SizeChangeByMoji(ByVal StrData As String, ByVal cSize As Integer) As String
        Dim Wsize As Integer
        Dim Buf As String
        'バイト数を求める
        Wsize = 1
        ' Same byte-based truncation as SizeChange: the limit is counted in code page 932 bytes,
        ' not characters.
        If LenMbcs(StrData) > cSize Then
            While LenMbcs(Mid(StrData, 1, Wsize)) <= cSize
                Wsize = Wsize + 1
            End While

            Wsize = Wsize - 1
            Buf = Mid(StrData, 1, Wsize)
        Else
            Buf = StrData
        End If

        SizeChangeByMoji = Buf
    End Function
    Public Shared Function SpaceCut(ByVal StrData As String) As String
        ' Removes half-width and full-width spaces anywhere in the string, not just at the ends.
        StrData = Replace(StrData, " ", "")
        StrData = Replace(StrData, "　", "")

        SpaceCut = StrData

    End Function

    Public Shared Function StrSetCrlf(ByVal Str As String, ByVal ByteCount As Integer) As String
        Dim Ary() As String
        Dim Buf As String
        Dim Buf2 As String
        Dim OutBuf As String
        Dim BufCount As Integer
        Dim i As String

        If Str = "" Then
            StrSetCrlf = Str
            Exit Function
        End If

        ' Text that already fits is returned untouched, so any stray CR or LF inside it is kept.
        If LenMbcs(Str) <= ByteCount Then
            StrSetCrlf = Str
            Exit Function
        End If

        ' Each CRLF-separated line is wrapped on its own. An overlong line is cut at the longest
        ' prefix that fits ByteCount bytes, and the rest is wrapped recursively. For example,
        ' "あいうえ" with ByteCount 4 becomes "あい", CRLF, "うえ".
        Ary = Split(Str, vbCrLf)
        Buf = ""
        Buf2 = ""
        OutBuf = ""
        BufCount = 0

        '.............垢取る
        For Each i In Ary
            ' Removes lone CR or LF characters left inside a line after splitting on CRLF.
            i = Replace(i, vbCr, "")
            i = Replace(i, vbLf, "")

            Buf = ""
            Buf2 = ""
            If LenMbcs(i) > ByteCount Then
                BufCount = 1
                While LenMbcs(Mid(i, 1, BufCount)) <= ByteCount
                    BufCount = BufCount + 1
                End While
                BufCount = BufCount - 1
                Buf = Mid(i, 1, BufCount)
                Buf2 = Mid(i, BufCount + 1)
                Buf2 = StrSetCrlf(Buf2, ByteCount)
            Else
                Buf = i
            End If
            If Buf2 <> "" Then
                OutBuf = OutBuf & Buf & vbCrLf & Buf2 & vbCrLf

            Else
                OutBuf = OutBuf & Buf & vbCrLf
            End If
        Next
        ' Split returns at least one element, so OutBuf ends with CRLF here; removing the last two
        ' characters drops that trailing CRLF.
        StrSetCrlf = Mid(OutBuf, 1, OutBuf.Length - 2)

    End Function

    ''' <summary>
    ''' Returns the text before the Count-th CRLF. For example, "a", CRLF, "b", CRLF, "c" with Count
    ''' 2 finds CRLFs at positions 2 and 5 and returns "a", CRLF, "b". With fewer CRLFs the input
    ''' comes back whole, and Count 0 returns "".
    ''' </summary>
    Public Shared Function StrCutByCrlf(ByVal Str As String, ByVal Count As Integer) As String

        Dim Buf As Integer
        Dim i As Integer

        If Str = "" Then
            StrCutByCrlf = Str
            Exit Function
        End If

        Buf = 0
        For i = 1 To Count
            ' Each search starts one character past the previous match.
            Buf = InStr(Buf + 1, Str, vbCrLf, CompareMethod.Text)
            If Buf <= 0 Then
                StrCutByCrlf = Str
                Exit Function
            End If
        Next

        StrCutByCrlf = Mid(Str, 1, Math.Max(Buf - 1, 0))

    End Function

End Class
