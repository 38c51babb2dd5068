Imports Microsoft.VisualBasic

Public Class NStr

	Public Shared Function GetLastDay(Optional Kijyunbi As System.DateTime = #12:00:00 AM#, Optional ByVal Year As Integer = 0, Optional ByVal Month As Integer = 0) As DateTime

		' The default #12:00:00 AM# equals Nothing, meaning DateTime.MinValue. That value, or an
		' explicit 0001/01/01, selects the Year/Month branch, and Year and Month must then be
		' supplied.
		If Kijyunbi <> Nothing Then
			' Builds the first of the month, adds one month and steps back one day. For example,
			' 2024/02/15 gives 2024/02/01, then 2024/03/01, then 2024/02/29.
			Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, CDate(Format(Kijyunbi, "yyyy") & "/" & Format(Kijyunbi, "MM") & "/01")))
		Else
			Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, CDate(Year & "/" & Month & "/01")))
		End If
	End Function


	''' <summary>
	''' Swaps each forbidden character for a full-width counterpart rather than deleting it, so the
	''' text stays readable. For example, "a/b:c" becomes "a／b：c".
	''' </summary>
	Public Shared Function ReplaceFileName(ByVal Str As String) As String

		Str = Replace(Str, "\", "￥") 'ファイル名に使えない
		Str = Replace(Str, "/", "／") 'ファイル名に使えない
		Str = Replace(Str, "*", "＊") 'ファイル名に使えない
		Str = Replace(Str, ":", "：") 'ファイル名に使えない
		Str = Replace(Str, "?", "？") 'ファイル名に使えない
		Str = Replace(Str, "|", "｜") 'ファイル名に使えない
		Str = Replace(Str, "<", "＜") 'ファイル名に使えない
		Str = Replace(Str, ">", "＞") 'ファイル名に使えない
		Str = Replace(Str, """", ChrW(&HFF02)) 'ファイル名に使えない

		Return Str

	End Function

	''' <summary>
	''' 誕生日を渡して 今 何歳かを返します
	''' </summary>
	''' <param name="Birth">誕生日</param>
	''' <returns></returns>
	Public Shared Function GetAge(ByVal Birth As Date) As Long
		' Nothing returns 0 as Long. DateDiff by year counts only calendar-year boundaries, so one
		' is subtracted until the birthday has been reached. For example, a birth date of
		' 2000/05/20 checked on 2024/05/19 gives 24 - 1 = 23.
		If Birth = Nothing Then Return Nothing
		If Birth.Month = Today.Month Then
			If Today.Day >= Birth.Day Then
				Return DateDiff(DateInterval.Year, Birth, Today)
			Else
				Return DateDiff(DateInterval.Year, Birth, Today) - 1
			End If
		ElseIf Today.Month > Birth.Month Then
			Return DateDiff(DateInterval.Year, Birth, Today)
		Else
			Return DateDiff(DateInterval.Year, Birth, Today) - 1
		End If
	End Function

	''' <summary>
	''' 3種類のダッシュ記号を半角ハイフンに置き換える
	''' </summary>
	''' <param name="Str"></param>
	''' <returns></returns>
	Public Shared Function ReplaceHyphen(ByVal Str As String) As String

		Dim bytDataH(2) As Byte
		bytDataH(0) = &HE2
		bytDataH(1) = &H88
		bytDataH(2) = &H92

		Dim bytDataH2(2) As Byte
		bytDataH2(0) = &HE2
		bytDataH2(1) = &H80
		bytDataH2(2) = &H93

		Dim bytDataH3(2) As Byte
		bytDataH3(0) = &HE2
		bytDataH3(1) = &H80
		bytDataH3(2) = &H94


		' Each three-byte array is decoded as UTF-8 to produce the single search string passed to
		' Replace.
		Dim strH As String = System.Text.Encoding.UTF8.GetString(bytDataH)
		Dim strH2 As String = System.Text.Encoding.UTF8.GetString(bytDataH2)
		Dim strH3 As String = System.Text.Encoding.UTF8.GetString(bytDataH3)

		' Each Replace is guarded so that a Nothing input never reaches a String method.
		If Not String.IsNullOrEmpty(Str) Then Str = Str.Replace(strH, "-")
		If Not String.IsNullOrEmpty(Str) Then Str = Str.Replace(strH2, "-")
		If Not String.IsNullOrEmpty(Str) Then Str = Str.Replace(strH3, "-")

		' Both Nothing and empty come back as "", so callers never receive Nothing.
		If String.IsNullOrEmpty(Str) Then Str = ""

		Return Str
	End Function

	''' <summary>
	''' 生年月日から年齢を返す
	''' </summary>
	''' <param name="Birth">生年月日</param>
	''' <param name="Kijyunbi">基準日</param>
	''' <returns></returns>
	Public Shared Function GetAge2(ByVal Birth As Date, ByVal Kijyunbi As Date) As Long
		' Same rule as GetAge, measured against Kijyunbi instead of today. For example, a birth
		' date of 1990/12/01 checked against 2024/06/30 gives month 6 < 12, so 34 - 1 = 33.
		If Birth = Nothing Then Return Nothing
		If Birth.Month = Kijyunbi.Month Then
			If Kijyunbi.Day >= Birth.Day Then
				Return DateDiff(DateInterval.Year, Birth, Kijyunbi)
			Else
				Return DateDiff(DateInterval.Year, Birth, Kijyunbi) - 1
			End If
		ElseIf Kijyunbi.Month > Birth.Month Then
			Return DateDiff(DateInterval.Year, Birth, Kijyunbi)
		Else
			Return DateDiff(DateInterval.Year, Birth, Kijyunbi) - 1
		End If
	End Function

	''' <summary>
	''' 渡された値をバイト数にして返す
	''' </summary>
	''' <param name="Str">対象文字列</param>
	''' <returns></returns>
	Public Shared Function LenMbcs(ByVal Str As String) As Long
		' Counts bytes in code page 932, where half-width characters take one byte and full-width
		' ones two. NumberCheck and CheckYubin compare this count with the character count to
		' detect full-width characters.
		If Str = "" Then Return 0
		Return System.Text.Encoding.GetEncoding(932).GetByteCount(Str)
	End Function

	''' <summary>
	''' Full-width characters are narrowed and hyphens dropped first. The input is rejected with ""
	''' if it is empty, still contains any double-byte character, or exceeds 7 bytes.
	''' </summary>
	Public Shared Function CheckYubin(ByVal StrData As String) As String

		StrData = StrConv(StrData, vbNarrow)
		StrData = Replace(StrData, "-", "")

		If StrData = "" Or Not (LenMbcs(StrData) = Len(StrData)) Or LenMbcs(StrData) > 7 Then Return ""

		' Needs at least 3 digits. The cases give these results: 5 digits "12345" becomes
		' "123-4500", 7 digits "1234567" becomes "123-4567", and 4 or 6 digits keep only the first
		' three.
		If NumberCheck(StrData) And Len(StrData) > 2 Then
			Select Case Len(StrData)
				Case 3
					StrData = StrData & "-0000"
				Case 4
					StrData = Mid(StrData, 1, 3) & "-0000"
				Case 5
					StrData = Mid(StrData, 1, 3) & "-" & Mid(StrData, 4, 2) & "00"
				Case 6
					StrData = Mid(StrData, 1, 3) & "-0000"
				Case 7
					StrData = Mid(StrData, 1, 3) & "-" & Mid(StrData, 4, 4)
			End Select

			Return StrData
		Else
			Return ""
		End If

	End Function

	''' <summary>
	''' 文字列の頭の0をカットする
	''' </summary>
	''' <param name="Data"></param>
	''' <returns></returns>
	Public Shared Function CutZero(ByVal Data As String) As String

		'頭が０かどうか
		'カット
		Do
			' Strips one leading "0" per pass. Mid of an empty string returns "", which ends the
			' loop, so "0012" becomes "12" and "000" becomes "".
			If Mid(Data, 1, 1) = "0" Then
				Data = Mid(Data, 2, Data.Length - 1)
			Else
				Exit Do
			End If
		Loop

		Return Data

	End Function

	''' <summary>
	''' 数字かどうか
	''' </summary>
	''' <param name="Data"></param>
	''' <returns></returns>
	Public Shared Function NumberCheck(ByVal Data As String) As Boolean

		If Data = "" Then Return False

		'--------------------------------------------------------------------------
		'数字かどうか
		If Not (Data.Length = LenMbcs(Data)) Then
			Return False
		End If

		'--------------------------------------------------------------------------
		'1ケタづつチェック
		Dim i As Integer
		For i = 1 To Data.Length
			' Only ASCII 0 to 9 pass, so "-1", "1.5" and "12a" all return False.
			Select Case Mid(Data, i, 1)
				Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "0"
				Case Else
					Return False
			End Select
		Next

		Return True

	End Function

	''' <summary>
	''' Grows the prefix one character at a time until its byte count exceeds cSize, then backs off
	''' one, so a double-byte character is never split. For example, "ABあい" with cSize 4 gives
	''' "ABあ".
	''' </summary>
	Public Shared Function SizeChange(ByVal StrData As String, ByVal cSize As Integer) As String
		Dim i As Integer = 1
		If LenMbcs(StrData) > cSize Then
			Do
				If LenMbcs(Mid(StrData, 1, i)) > cSize Then
					i = i - 1
					Exit Do
				End If
				i = i + 1
			Loop
			Return Mid(StrData, 1, i)
		Else
			Return StrData
		End If
	End Function


	''' <summary>
	''' Byte-based truncation identical to SizeChange, step for step.
	''' </summary>
	Public Shared Function SizeChangeByMoji(ByVal StrData As String, ByVal cSize As Integer) As String
		Dim i As Integer = 1
		If LenMbcs(StrData) > cSize Then
			Do
				If LenMbcs(Mid(StrData, 1, i)) > cSize Then
					i = i - 1
					Exit Do
				End If
				i = i + 1
			Loop
			Return Mid(StrData, 1, i)
		Else
			Return StrData
		End If

	End Function

	''' <summary>
	''' Removes both half-width spaces and full-width spaces. Tabs and line breaks are kept.
	''' </summary>
	Public Shared Function SpaceCut(ByVal StrData As String) As String

		StrData = Replace(StrData, " ", "")
		StrData = Replace(StrData, "　", "")

		Return StrData

	End Function

	''' <summary>
	''' 渡された文字列にCrlfを挿入する
	''' </summary>
	''' <param name="Str"></param>
	''' <param name="ByteCount"></param>
	''' <returns></returns>
	Public Shared Function StrSetCrlf(ByVal Str As String, ByVal ByteCount As Integer) As String
		' Text that is empty or already within ByteCount comes back untouched. Otherwise each
		' existing CRLF line is wrapped separately.
		If Str = "" Then Return Str
		If LenMbcs(Str) <= ByteCount Then Return Str

		'すでに改行が入っているか
		Dim StrSplit As String()
		StrSplit = Split(Str, vbCrLf)

		Dim StringData As String = ""
		Dim StringData2 As String = ""
		Dim StringDataL As String = ""
		Dim LnLen As Integer = 0

		For Each s As String In StrSplit

			s = Replace(s, vbCr, "")
			s = Replace(s, vbLf, "")

			StringData = ""
			StringData2 = ""

			If LenMbcs(s) > ByteCount Then

				LnLen = 1
				Do
					If LenMbcs(Mid(s, 1, LnLen)) > ByteCount Then
						LnLen = LnLen - 1
						Exit Do
					Else
						LnLen = LnLen + 1
					End If
				Loop

				'---------------------------
				'一行分のデータをくり抜く

				StringData = Mid(s, 1, LnLen)
				StringData2 = Mid(s, LnLen + 1)

				' The remainder is wrapped recursively. That result has no trailing CRLF, so one
				' is appended below along with the first chunk. For example, "ABCDEF" with
				' ByteCount 4 becomes "ABCD", CRLF, "EF".
				StringData2 = StrSetCrlf(StringData2, ByteCount)

			Else

				StringData = s

			End If

			If StringData2 <> "" Then
				StringDataL = StringDataL & StringData & vbCrLf & StringData2 & vbCrLf
			Else
				StringDataL = StringDataL & StringData & vbCrLf
			End If

		Next

		' Drops the CRLF appended after the last line.
		Return Mid(StringDataL, 1, StringDataL.Length - 2)

	End Function

	Public Shared Function StrCutByCrlf(ByVal Str As String, ByVal Count As Integer) As String

		If Str = "" Then Return Str

		Dim i As Integer = 0

		Dim i2 As Integer = Count
		Dim n As Integer
		For n = 1 To i2
			' Finds the Count-th CRLF. If there are fewer breaks, the whole string is returned.
			i = InStr(i + 1, Str, vbCrLf, CompareMethod.Text)
			If i <= 0 Then Return Str
		Next

		' Keeps the text before that break. For example, "a", CRLF, "b", CRLF, "c" with Count 2
		' finds breaks at 2 and 5 and returns "a", CRLF, "b". A Count of 0 returns "".
		Return Mid(Str, 1, Math.Max(i - 1, 0))

	End Function

End Class
