' Reads facts about the local machine and environment: screen work area, DPI, machine and user
' names, system-drive serial, workgroup, memory, CPU, OS edition and version, and maker and model.
' It also writes to the event log. Most of the WMI helpers share one pattern: list the instances
' of a class, keep the value from the last instance seen, then dispose the collection and the
' class. Most functions catch any exception and return "", 0 or False in its place.
Imports System.Runtime.InteropServices
Imports System.Diagnostics
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Management
Imports System.Windows.Forms

''' <summary>
''' All members are Shared and no state is kept, so the functions don't depend on each other or on
''' call order.
''' </summary>
Public Class NSys

	''' <summary>
	''' 作業領域のサイズを取得します
	''' </summary>
	Public Shared Function GetScreenSize() As Drawing.Rectangle
		Return System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
	End Function

	''' <summary>
	''' ミリセカンド単位でプロセスを休止状態にする
	''' </summary>
	Public Shared Function Sleep(ByVal mSec As Integer) As Long
		' The return value is always 1, whatever the delay.
		System.Threading.Thread.Sleep(mSec) : Return 1
	End Function

	''' <summary>
	''' イベントログを書き込みます
	''' </summary>
	Public Shared Function SetEventLog(ByVal Svce As String, ByVal Msg As String) As Boolean
		Try
			Dim typ As EventLogEntryType = EventLogEntryType.Information
			' The entry is written under the source name given in Svce. Any exception makes the
			' function return False.
			EventLog.WriteEntry(Svce, Msg, typ)
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' 現在のパソコンの名前を取得します
	''' </summary>
	Public Shared Function GetPcName() As String
		Return System.Environment.MachineName
	End Function

	''' <summary>
	''' フォントサイズの一覧ポイントを取得します
	''' </summary>
	Public Shared Function GetScreenFontSize() As Long
		Try
			' A Form is created here but never shown. It is used only to get a Graphics object,
			' and the function returns its horizontal DPI truncated to Long.
			Dim wForm As New Form()
			Dim grap As Drawing.Graphics = wForm.CreateGraphics()
			Dim li As Long = CLng(grap.DpiX)
			'後始末
			grap.Dispose() : grap = Nothing
			wForm.Close() : wForm.Dispose() : wForm = Nothing
			Return li
		Catch ex As Exception
			Return 0
		End Try
	End Function

	''' <summary>
	''' OS上のユーザー名を所得します
	''' </summary>
	Public Shared Function GetUserName() As String
		Try
			If TypeOf My.User.CurrentPrincipal Is WindowsPrincipal Then
				Dim li As String() = Split(My.User.Name, "\")
				Dim str As String = li(1)
				Return str
			Else
				Return My.User.Name
			End If
		Catch ex As Exception
			Return ""
		End Try
	End Function

	''' <summary>
	''' シリアル番号を取得する
	''' </summary>
	Public Shared Function GetCDriveSerial() As String
		Try
			Dim searcher As New ManagementObjectSearcher()
			Dim rtn As String = ""
			'QueryStringプロパティでクエリを設定する
			searcher.Query.QueryString = "SELECT * FROM Win32_LogicalDisk WHERE DeviceID = """ & Mid(Environment.GetFolderPath(Environment.SpecialFolder.System), 1, 1) & ":"""
			Dim csc As ManagementObjectCollection = searcher.Get()
			'コレクションを列挙するためのオブジェクトを取得する
			Dim c As ManagementObject
			For Each c In csc
				' A missing serial gives "", and if more than one instance matches, the last one
				' wins.
				If IsNothing(c.Properties("VolumeSerialNumber").Value) Then
					rtn = ""
				Else
					rtn = c.Properties("VolumeSerialNumber").Value.ToString
				End If
			Next
			'後始末
			c = Nothing
			csc.Dispose() : csc = Nothing
			searcher.Dispose() : searcher = Nothing
			Return rtn
		Catch ex As Exception
			Return ""
		End Try
	End Function

	''' <summary>
	''' PCのワークグループ名を所得します
	''' </summary>
	Public Shared Function GetWorkGroupName() As String
		Try
			Dim queryObj As New ManagementClass("Win32_ComputerSystem")
			Dim queryCol As ManagementObjectCollection = queryObj.GetInstances()
			Dim str As String = ""

			'列挙
			Dim MO As ManagementObject
			For Each MO In queryCol
				' The value comes from the Domain property of the last instance.
				str = MO("Domain").ToString()
			Next
			'後始末
			MO = Nothing
			queryCol.Dispose() : queryCol = Nothing
			queryObj.Dispose() : queryObj = Nothing
			Return str
		Catch ex As Exception
			Return ""
		End Try
	End Function



	''' <summary>
	''' OSビット数を取得します。64bit ならTrue/32bit ならFalse
	''' </summary>
	Public Shared Function GetOSArchitecture64() As Boolean
		Try
			Dim queryObj As New ManagementClass("Win32_OperatingSystem")
			Dim queryCol As ManagementObjectCollection = queryObj.GetInstances()

			'列挙
			Dim str As String = ""
			Dim MO As ManagementObject
			For Each MO In queryCol
				str = CStr(MO("OSArchitecture"))
			Next
			MO = Nothing
			queryCol.Dispose() : queryCol = Nothing
			queryObj.Dispose() : queryObj = Nothing
			' Only an architecture string starting with "32" gives False; any other text,
			' including an empty one, gives True.
			If Mid(str, 1, 2) = "32" Then
				Return False
			Else
				Return True
			End If
		Catch ex As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' PCのメモリ容量を所得します
	''' </summary>
	Public Shared Function GetMemoryStatus() As String
		Try
			Dim queryObj As New ManagementClass("Win32_OperatingSystem")
			Dim queryCol As ManagementObjectCollection = queryObj.GetInstances()

			Dim mem As Long
			Dim str As String = ""
			Dim MO As ManagementObject
			For Each MO In queryCol
				mem = CLng(MO("TotalVisibleMemorySize"))
			Next
			' Dividing by 1000 rather than 1024 gives decimal megabytes, so 8,000,000 KB is shown
			' as "8000MB".
			mem = mem \ 1000  'KB→MBに変換
			str = CStr(mem) & "MB"

			MO = Nothing
			queryCol.Dispose() : queryCol = Nothing
			queryObj.Dispose() : queryObj = Nothing
			Return str
		Catch ex As Exception
			Return ""
		End Try
	End Function

	''' <summary>
	''' プロセッサ情報を所得します
	''' </summary>
	Public Shared Function GetCpuName() As String
		Try
			Dim queryObj As New ManagementClass("Win32_Processor")
			Dim queryCol As ManagementObjectCollection = queryObj.GetInstances()
			Dim str As String = ""

			'列挙
			Dim MO As ManagementObject
			For Each MO In queryCol
				str = MO("Name").ToString()
			Next
			MO = Nothing
			queryCol.Dispose() : queryCol = Nothing
			queryObj.Dispose() : queryObj = Nothing

			'スペースを半角一個にする
			Dim ic As Integer
			' Each pass halves a run of spaces, so a run of 8 spaces shrinks to 4, 2 and then 1.
			' Eleven passes collapse runs of up to 2048 spaces.
			For ic = 0 To 10
				str = Replace(str, "  ", " ")
			Next
			Return str
		Catch ex As Exception
			Return ""
		End Try
	End Function

	''' <summary>
	''' OSのエディション情報を所得します(Win7 OEM 32bitなど)
	''' </summary>
	Public Shared Function GetOS() As String
		Try
			Dim queryObj As New ManagementClass("Win32_OperatingSystem")
			Dim queryCol As ManagementObjectCollection = queryObj.GetInstances()
			Dim str1 As String = "", str2 As String = ""

			'列挙
			Dim MO As ManagementObject
			For Each MO In queryCol
				If MO("caption") IsNot Nothing Then
					str1 = MO("caption").ToString()
				End If
				If MO("CSDVersion") IsNot Nothing Then
					str2 = MO("CSDVersion").ToString()
				End If
			Next
			MO = Nothing
			queryCol.Dispose() : queryCol = Nothing
			queryObj.Dispose() : queryObj = Nothing
			' The caption and service pack are joined with a space, so when CSDVersion is missing
			' the result ends in a trailing space.
			Return str1 & " " & str2
		Catch ex As Exception
			Return ""
		End Try
	End Function

	''' <summary>
	''' 使用しているWindowsのバージョンを返します
	''' </summary>
	Public Shared Function GetOSSingle() As Single
		'OSの情報を所得
		Dim os As OperatingSystem = Environment.OSVersion

		'次にOSの情報をIFで比較
		Select Case os.Platform
			' Platform and version numbers map to a Single. For example, NT 6.1 gives 6.1, and NT
			' 6 with any minor version from 2 up gives 6.2.
			Case PlatformID.Win32Windows 'Windows9x系の場合
				If os.Version.Major >= 4 Then
					Select Case os.Version.Minor
						Case 0
							Return 4
						Case 10
							Return 4.1F
						Case 90
							Return 4.9F
					End Select
				End If
			Case PlatformID.Win32NT 'Windows NT系の場合
				Select Case os.Version.Major
					Case 3
						Select Case os.Version.Minor
							Case 0
								Return 3
							Case 1
								Return 3.1F
							Case 5
								Return 3.5F
							Case 51
								Return 3.51F
						End Select
					Case 4
						Return 4
					Case 5
						Select Case os.Version.Minor
							Case 0
								Return 5
							Case 1
								Return 5.1F
							Case 2
								Return 5.2F
						End Select
					Case 6
						Select Case os.Version.Minor
							Case 0
								Return 6
							Case 1
								Return 6.1F
							Case Else
								Return 6.2F
						End Select
					Case 7
						Return 7
					Case 8
						Return 8
				End Select
		End Select
		' Any combination not listed, such as NT 3 with another minor version, falls through to 0.
		Return 0
	End Function

	''' <summary>
	''' パソコンのメーカーや型番を返します
	''' </summary>
	Public Shared Function GetComputerInfo() As String
		Try
			Dim queryObj As New ManagementClass("Win32_ComputerSystem")
			Dim queryCol As ManagementObjectCollection = queryObj.GetInstances()
			Dim str As String = "", strMaker As String = "", strModel As String = ""

			'列挙
			Dim MO As ManagementObject
			For Each MO In queryCol
				If MO("Manufacturer") IsNot Nothing Then
					strMaker = MO("Manufacturer").ToString
				End If
				If MO("Model") IsNot Nothing Then
					strModel = MO("Model").ToString
				End If
			Next
			MO = Nothing
			queryCol.Dispose() : queryCol = Nothing
			queryObj.Dispose() : queryObj = Nothing
			' Maker and model are joined with a space, and runs of spaces are then collapsed as in
			' GetCpuName.
			str = strMaker & " " & strModel

			'スペースを半角一個にする
			Dim ic As Integer
			For ic = 0 To 10
				str = Replace(str, "  ", " ")
			Next
			Return str
		Catch ex As Exception
			Return ""
		End Try
	End Function

	''' <summary>
	''' Null文字以降を切り捨て、前後の空白を除いた文字列を返します
	''' </summary>
	Public Shared Function fNullCut(ByVal myString As String) As String
		Dim li As Long

		' InStr is 1-based, so for "AB", then a null character, then "CD", li is 3 and Left keeps
		' "AB".
		li = InStr(myString, ControlChars.NullChar)
		If li > 0 Then
			fNullCut = Trim(Left(myString, CInt(li - 1)))
		Else
			fNullCut = Trim(myString)
		End If
	End Function

End Class
