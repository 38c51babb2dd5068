''' <summary>
''' Utility string and date functions, each Shared and independent of the others, except that
''' several build on LenMbcs, which measures text in Shift_JIS bytes. CheckYubin calls NumberCheck
''' and LenMbcs, and SizeChange, SizeChangeByMoji and StrSetCrlf find the longest prefix that fits a
''' byte limit by growing it one character at a time. The date functions work on calendar fields
''' rather than elapsed time. The class keeps no state, so the functions can be called in any order.
''' </summary>
Public Class NStr

	''' <summary>
	''' i月の最終日を返します
	''' </summary>
	Public Shared Function GetLastDay(Optional ByVal Kijyunbi As Date = Nothing, Optional ByVal Year As Integer = Nothing, Optional ByVal Month As Integer = Nothing) As Date
		' A Date left at its default counts as Nothing, so the Year and Month arguments are used
		' only when no base date is passed.
		If Kijyunbi <> Nothing Then
			' The date is moved to the first of its month, one month is added, and one day is
			' taken away. A mid-February date in a leap year gives the 1st of March, then February
			' 29.
			Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, CDate(Format(Kijyunbi, "yyyy") & "/" & Format(Kijyunbi, "MM") & "/01")))
		Else
			Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, CDate(Year & "/" & Month & "/01")))
		End If
	End Function

	''' <summary>
	'''ファイル名には使用できない(Windowsの場合)記号を全角文字に変えます
	''' </summary>
	Public Shared Function ReplaceFileName(ByVal Str As String) As String
		' Each reserved Windows filename symbol is swapped for its full-width form, so the length
		' in characters stays the same and only the byte size grows.
		Str = Replace(Str, "\", "￥")
		Str = Replace(Str, "/", "／")
		Str = Replace(Str, "*", "＊")
		Str = Replace(Str, ":", "：")
		Str = Replace(Str, "?", "？")
		Str = Replace(Str, "|", "｜")
		Str = Replace(Str, "<", "＜")
		Str = Replace(Str, ">", "＞")
		Str = Replace(Str, """", ChrW(&HFF02))
		Return Str
	End Function

	''' <summary>
	''' 誕生日と今日を比較して年齢を求める
	''' </summary>
	''' <param name="Birth">Date 誕生日</param>
	''' <returns>Long 年齢</returns>
	Public Shared Function GetAge(ByVal Birth As Date) As Long
		' An unset Date counts as Nothing and gives an age of 0.
		If Birth <> Nothing Then
			' DateDiff by year counts only calendar year boundaries, so one is taken off when this
			' year's birthday is still ahead. For example, a birthday on 5/20 checked on 5/19
			' takes the -1 branch.
			If Birth.Month = Today.Month Then
				If Today.Day >= Birth.Day Then
					Return DateDiff(DateInterval.Year, Birth, Today)
				Else
					Return (DateDiff(DateInterval.Year, Birth, Today) - 1)
				End If
			ElseIf Today.Month > Birth.Month Then
				Return DateDiff(DateInterval.Year, Birth, Today)
			Else
				Return (DateDiff(DateInterval.Year, Birth, Today) - 1)
			End If
		Else
			Return 0
		End If
	End Function

	''' <summary>
	''' 全角のハイフン類を半角のハイフンに変える
	''' </summary>
	Public Shared Function ReplaceHyphen(ByVal Str As String) As String
		' These three UTF-8 byte sequences are decoded into strings below, and each one found is
		' then replaced with an ASCII hyphen.
		Dim Hy1() As Byte = {&HE2, &H88, &H92} '全角のハイフン
		Dim Hy2() As Byte = {&HE2, &H80, &H93} '全角のハイフン
		Dim Hy3() As Byte = {&HE2, &H80, &H94} '全角のハイフン

		Dim s1 As String = System.Text.Encoding.UTF8.GetString(Hy1)
		Dim S2 As String = System.Text.Encoding.UTF8.GetString(Hy2)
		Dim S3 As String = System.Text.Encoding.UTF8.GetString(Hy3)

		If String.IsNullOrEmpty(Str) = False Then
			Str = Str.Replace(s1, "-")
		End If
		If String.IsNullOrEmpty(Str) = False Then
			Str = Str.Replace(S2, "-")
		End If
		If String.IsNullOrEmpty(Str) = False Then
			Str = Str.Replace(S3, "-")
		End If
		' Null input, or input that ends up empty, is returned as "" rather than Nothing.
		If String.IsNullOrEmpty(Str) Then
			Str = ""
		End If

		Return Str
	End Function

	''' <summary>
	''' 誕生日と基準日を比較して年齢を求める
	''' </summary>
	''' <param name="Birth">Date 誕生日</param>
	''' <returns>Long 年齢</returns>
	Public Shared Function GetAge2(ByVal Birth As Date, ByVal Kijyunbi As Date) As Long
		' The same month and day comparison as GetAge, but measured against Kijyunbi instead of
		' today.
		If Birth <> Nothing Then
			If Birth.Month = Kijyunbi.Month Then
				If Kijyunbi.Day >= Birth.Day Then
					Return DateDiff(DateInterval.Year, Birth, Kijyunbi)
				Else
					Return (DateDiff(DateInterval.Year, Birth, Kijyunbi) - 1)
				End If
			ElseIf Kijyunbi.Month > Birth.Month Then
				Return DateDiff(DateInterval.Year, Birth, Kijyunbi)
			Else
				Return (DateDiff(DateInterval.Year, Birth, Kijyunbi) - 1)
			End If
		Else
			Return 0
		End If
	End Function

	''' <summary>
	''' 文字列の長さをバイト単位(Shift_JIS)で返す
	''' </summary>
	''' <param name="Str">String </param>
	''' <returns>Long </returns>
	Public Shared Function LenMbcs(ByVal Str As String) As Long

		If Str = "" Then Return 0

		' Code page 932 is Shift_JIS, so ASCII counts one byte and double-byte characters count
		' two. For example, "A" plus one kanji gives 3.
		Dim MbLen As Long = System.Text.Encoding.GetEncoding(932).GetByteCount(Str)
		Return MbLen
	End Function

	''' <summary>
	''' 郵便番号のフォーマットをチェックする
	''' </summary>
	''' <param name="StrData">String 郵便番号</param>
	''' <returns>String 正常な郵便番号|''クリア</returns>
	Public Shared Function CheckYubin(ByVal StrData As String) As String
		' Full-width digits and hyphens are narrowed first, so a full-width postal code is treated
		' the same as its ASCII form.
		StrData = StrConv(StrData, VbStrConv.Narrow)
		StrData = Replace(StrData, "-", "")
		' The code is rejected if it is empty, if any character is still multi-byte (its byte
		' count differs from its length), or if it is longer than 7 bytes.
		If StrData = "" Or Not (LenMbcs(StrData) = Len(StrData)) Or LenMbcs(StrData) > 7 Then
			CheckYubin = ""
			Exit Function
		End If

		If NumberCheck(StrData) And Len(StrData) > 2 Then

			' Short codes are padded to the NNN-NNNN form. For example, "12345" becomes
			' "123-4500", while "1234" and "123456" both keep only "123-0000".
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
			CheckYubin = StrData
		Else
			CheckYubin = ""
		End If

	End Function

	''' <summary>
	''' 0を切る
	''' </summary>
	''' <param name="Data">StringI</param>
	''' <returns>String 0の無い文字列</returns>
	Public Shared Function CutZero(ByVal Data As String) As String
		' Leading "0" characters are dropped one at a time, so "0012" returns "12" and "000"
		' returns "".
		Do Until Mid(Data, 1, 1) <> "0"
			Data = Mid(Data, 2, Data.Length - 1)
		Loop
		Return Data
	End Function

	''' <summary>
	''' 渡されたデータが全て数値であればTrueそうでなければFalseを返す
	''' </summary>
	''' <param name="Data">String</param>
	''' <returns>Boolean(True|False)</returns>
	Public Shared Function NumberCheck(ByVal Data As String) As Boolean
		Dim i As Integer
		Dim ms As String

		If Data = "" Then Return False

		' Rejecting multi-byte text first means full-width digits return False.
		If Data.Length <> LenMbcs(Data) Then Return False

		For i = 1 To Data.Length
			ms = Mid(Data, i, 1)
			Select Case ms
				Case "1"
				Case "2"
				Case "3"
				Case "4"
				Case "5"
				Case "6"
				Case "7"
				Case "8"
				Case "9"
				Case "0"
				Case Else
					Return False
			End Select
		Next i

		Return True
	End Function

	''' <summary>
	''' 文字列を指定されたサイズ（バイト単位）にして返す
	''' </summary>
	''' <param name="StrData">String もとの文字列</param>
	''' <param name="cSize">Integer サイズ</param>
	''' <returns>String 変換した文字列</returns>
	Public Shared Function SizeChange(ByVal StrData As String, ByVal cSize As Integer) As String
		Dim buf As String
		Dim n As Integer = 1

		' A double-byte character that would cross the limit is dropped whole. For example, three
		' kanji with cSize 3 keep only the first one, since two of them already take 4 bytes.
		If LenMbcs(StrData) > cSize Then
			' n stops at the first prefix length whose Shift_JIS size exceeds cSize, then drops by
			' one, so "ABCDE" with cSize 3 gives "ABC".
			Do Until LenMbcs(Mid(StrData, 1, n)) > cSize
				n = n + 1
			Loop
			n = n - 1
			buf = Mid(StrData, 1, n)
		Else
			buf = StrData
		End If
		Return buf
	End Function


	''' <summary>
	''' 文字列を指定されたサイズ（バイト単位）にして返す
	''' </summary>
	''' <param name="StrData">String もとの文字列</param>
	''' <param name="cSize">Integer サイズ</param>
	''' <returns>String 変換した文字列</returns>
	Public Shared Function SizeChangeByMoji(ByVal StrData As String, ByVal cSize As Integer) As String
		Dim buf As String
		Dim n As Integer = 1

		If LenMbcs(StrData) > cSize Then
			' Same loop as SizeChange, so "ABCDE" with cSize 3 returns "ABC". Input that already
			' fits is returned as is.
			Do Until LenMbcs(Mid(StrData, 1, n)) > cSize
				n = n + 1
			Loop
			n = n - 1
			buf = Mid(StrData, 1, n)
		Else
			buf = StrData
		End If
		Return buf
	End Function

	''' <summary>
	''' 文字列の半角・全角スペースを除く
	''' </summary>
	Public Shared Function SpaceCut(ByVal StrData As String) As String
		' All spaces are removed, both half-width and full-width, inside the text as well as at
		' its ends.
		StrData = Replace(StrData, " ", "")
		StrData = Replace(StrData, "　", "")
		Return StrData
	End Function

	''' <summary>
	''' 引数で指定されたByteサイズで文字列を改行（改行文字を挿入）したデータを返す
	''' </summary>
	''' <param name="Str">テキスト</param>
	''' <param name="ByteCount">切る文字数</param>
	Public Shared Function StrSetCrlf(ByVal Str As String, ByVal ByteCount As Integer) As String
		If Str = "" Then Return Str
		' Text that already fits is returned unchanged. This is also how the recursive call below
		' stops.
		If NStr.LenMbcs(Str) <= ByteCount Then Return Str

		Dim RecAr() As String = Split(Str, vbCrLf) : Dim RecStr As String
		Dim iBuf As Integer, tmp1, tmp2, tmp3 As String

		tmp3 = "" : tmp1 = "" : tmp2 = "" : iBuf = 0
		For Each RecStr In RecAr

			' Stray CR or LF characters left after splitting on CRLF are removed, so they don't
			' count toward the byte limit.
			RecStr = Replace(RecStr, vbCr, "") : RecStr = Replace(RecStr, vbLf, "")
			tmp1 = "" : tmp2 = ""
			If NStr.LenMbcs(RecStr) > ByteCount Then
				iBuf = 1
				Do
					' iBuf ends at the longest prefix that fits in ByteCount bytes.
					If NStr.LenMbcs(Mid(RecStr, 1, iBuf)) > ByteCount Then iBuf = iBuf - 1 : Exit Do
					iBuf = iBuf + 1
				Loop

				tmp1 = Mid(RecStr, 1, iBuf)
				tmp2 = Mid(RecStr, iBuf + 1)
				' The rest of the line is wrapped by calling this function again, so "ABCDE" with
				' ByteCount 2 becomes "AB", CRLF, "CD", CRLF, "E".
				tmp2 = NStr.StrSetCrlf(tmp2, ByteCount)

			Else
				tmp1 = RecStr
			End If

			If tmp2 <> "" Then
				tmp3 = tmp3 & tmp1 & vbCrLf & tmp2 & vbCrLf
			Else
				tmp3 = tmp3 & tmp1 & vbCrLf
			End If
		Next
		' Every piece was followed by a CRLF, so the last two characters are cut to remove the
		' final one.
		Return Mid$(tmp3, 1, tmp3.Length - 2)
	End Function

	''' <summary>
	''' 指定した数の改行コードを切る
	''' </summary>
	''' <param name="Str">元の文字列</param>
	''' <param name="Count">切る数</param>
	''' <returns>切った文字列</returns>
	Public Shared Function StrCutByCrlf(ByVal Str As String, ByVal Count As Integer) As String
		If Str = "" Then Return Str

		Dim s As Integer = 0
		For i As Integer = 1 To Count
			' InStr starts just past the previous match. In "A" CRLF "B" CRLF "C" with Count 2,
			' the matches are at 2 and then 5, and the function returns the first 4 characters.
			s = InStr(s + 1, Str, vbCrLf, CompareMethod.Text)
			' Text with fewer than Count line breaks is returned whole.
			If s <= 0 Then Return Str
		Next i

		' When Count is 0 the loop never runs, s stays 0, and the result is "".
		Return Mid$(Str, 1, Math.Max(s - 1, 0))
	End Function

End Class
