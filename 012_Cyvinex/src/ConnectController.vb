Imports System.Web.Http
Imports System.Net.Http
Imports Cyvinex.ModelClass

''' <summary>
''' Reports whether the stored API license matches a code derived from the clinic information. The
''' GET and POST actions run the same check and ignore any request content.
''' </summary>
Public Class ConnectController
    Inherits ApiController


    <HttpGet()>
	Public Function GetValue() As Cyvinex.ModelClass.ReturnData

		Dim GA As Cyvinex.ModelClass.ReturnData = New Cyvinex.ModelClass.ReturnData
		Dim G As GlobalRegistry = New GlobalRegistry(False, True, True, False)
		Dim IInfo As IINInfo
		IInfo = G.GetIinInfo

		' GetTouchPid returns "" when the information is absent or unusable. The length test
		' rejects those cases before GetApiCode runs, because GetApiCode reads positions 0 through
		' 11 and needs exactly twelve characters.
		Dim PID As String = GetTouchPid(IInfo)
		If PID.Length <> 12 Then
			GA.ReturnBool = False
		Else
			Dim Lic As String
			' A missing registry value defaults to "", which never equals the 16-character code,
			' so the result is False.
			Lic = G.regkey.GetValue("API_LICENSE", "")

			Dim Apic As String
			Apic = GetApiCode(PID)

			If Apic = Lic Then
				GA.ReturnBool = True
			Else
				GA.ReturnBool = False
			End If

		End If

		Return GA

	End Function

	Public Function PostParm(<FromBody()> ByVal ld As Cyvinex.ModelClass.RequesutData) As Cyvinex.ModelClass.ReturnData

		Dim GA As Cyvinex.ModelClass.ReturnData = New Cyvinex.ModelClass.ReturnData
		Dim G As GlobalRegistry = New GlobalRegistry(False, True, True, False)
		Dim IInfo As IINInfo
		IInfo = G.GetIinInfo

		Dim PID As String = GetTouchPid(IInfo)
		If PID.Length <> 12 Then
			GA.ReturnBool = False
		Else
			Dim Lic As String
			Lic = G.regkey.GetValue("API_LICENSE", "")

			Dim Apic As String
			Apic = GetApiCode(PID)

			If Apic = Lic Then
				GA.ReturnBool = True
			Else
				GA.ReturnBool = False
			End If

		End If

		Return GA

	End Function

	''' <summary>
	''' Builds 16 values from single digits of the 12-character PID, so every position must be a
	''' digit. Each value is folded into the range 0 to 15 and written as one hex digit, giving a
	''' 16-character string.
	''' </summary>
	Private Function GetApiCode(ByVal PID As String) As String


		Dim N(15) As Integer

		N(0) = CType(PID.Substring(5, 1), Integer) + CType(PID.Substring(10, 1), Integer)
		N(1) = CType(PID.Substring(2, 1), Integer) + CType(PID.Substring(11, 1), Integer)

		For i = 2 To 11
			Dim Kuri As Integer
			' This gives a per-position offset from 0 to 7. For example, i=2 gives 35 Mod 8 = 3,
			' and i=5 gives 56 Mod 8 = 0.
			Kuri = ((i + 3) * 7) Mod 8
			N(i) = CType(PID.Substring(i, 1), Integer) + Kuri
		Next

		N(12) = CType(PID.Substring(2, 1), Integer) + CType(PID.Substring(9, 1), Integer)
		N(13) = CType(PID.Substring(3, 1), Integer) + CType(PID.Substring(8, 1), Integer)
		N(14) = CType(PID.Substring(4, 1), Integer) + CType(PID.Substring(7, 1), Integer)
		N(15) = CType(PID.Substring(5, 1), Integer) + CType(PID.Substring(6, 1), Integer)


		For i = 0 To 15
			' Lowers a value until it fits one hex digit. For example, 17 Mod 3 = 2 gives 16, then
			' 16 Mod 3 = 1 gives 14; 18 gives 15. Inputs top out at 18, so the loop ends within
			' two passes.
			Do While N(i) >= 16
				Dim Kuri As Integer
				Kuri = N(i) Mod 3
				Select Case Kuri
					Case 0
						N(i) = N(i) - 3
					Case 1
						N(i) = N(i) - 2
					Case 2
						N(i) = N(i) - 1
				End Select
			Loop
		Next

		Dim Ret As String = ""
		For i = 0 To 15
			Ret = Ret & N(i).ToString("X")
		Next

		Ret = Ret.ToUpper()

		Return Ret


	End Function
	''' <summary>
	''' For light entries the PID comes from the phone number: full-width characters are narrowed,
	''' hyphens and parentheses are stripped, the result must be at least six plain digits, and it
	''' is padded to twelve by prefixing its own tail. Other entries use the stored PID unchanged.
	''' </summary>
	Private Function GetTouchPid(ByVal IInfo As IINInfo) As String
		Dim On_TEL As String = ""
		If IInfo Is Nothing Then Return ""

		If IInfo.LightFlg = True Then
			Dim TEL As String
			TEL = IInfo.TEL
			If String.IsNullOrEmpty(TEL) = True Then Return ""

			TEL = StrConv(TEL, vbNarrow)
			TEL = TEL.Replace("-", "")
			TEL = TEL.Replace("(", "")
			TEL = TEL.Replace(")", "")

			If NumberCheck(TEL) = False Then Return ""
			If TEL.Length < 6 Then Return ""

			' For example, "1234567890" (10 digits) gets its last two digits, "90", prefixed,
			' giving "901234567890". Six digits are doubled, and twelve or more are cut to the
			' first twelve.
			Select Case TEL.Length
				Case 6
					On_TEL = TEL & TEL
				Case 7
					On_TEL = Microsoft.VisualBasic.Right(TEL, 5) & TEL
				Case 8
					On_TEL = Microsoft.VisualBasic.Right(TEL, 4) & TEL
				Case 9
					On_TEL = Microsoft.VisualBasic.Right(TEL, 3) & TEL
				Case 10
					On_TEL = Microsoft.VisualBasic.Right(TEL, 2) & TEL
				Case 11
					On_TEL = Microsoft.VisualBasic.Right(TEL, 1) & TEL
				Case Else
					On_TEL = TEL.Substring(0, 12)
			End Select
		Else
			On_TEL = IInfo.PID
		End If


		Return On_TEL


	End Function
	''' <summary>
	''' Rejects empty text and any character that takes more than one byte in code page 932. It then
	''' accepts only ASCII 0 to 9, scanning with 1-based Mid.
	''' </summary>
	Private Function NumberCheck(ByVal Data As String) As Boolean
		If Data = "" Then Return False
		If Data.Length <> LenMbcs(Data) Then Return False

		For i = 1 To Data.Length
			Dim Stw As String
			Stw = Microsoft.VisualBasic.Mid(Data, i, 1)
			Select Case Stw
				Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "0"
				Case Else
					Return False
			End Select
		Next
		Return True
	End Function

	Private Function LenMbcs(ByVal Str As String) As Long
		If Str = "" Then Return 0

		Return System.Text.Encoding.GetEncoding(932).GetByteCount(Str)
	End Function

End Class
