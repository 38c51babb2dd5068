Imports System.Text
Imports System.IO

Public Class NFil
	''' <summary>
	''' Win32 call used only by GetShortPath. Auto picks the character set. It returns the number of
	''' characters written, or 0 on failure.
	''' </summary>
	Private Declare Auto Function GetShortPathName _
		Lib "kernel32.dll" (ByVal lpszLongPath As String, _
			ByVal lpszShortPath As StringBuilder, _
			ByVal cchBuffer As Integer) As Integer

	''' <summary>
	''' フルパスからファイル名だけを取り出す
	''' </summary>
	''' <param name="FullPath"></param>
	''' <returns></returns>
	Public Shared Function GetFileName(FullPath As String) As String
		Return System.IO.Path.GetFileName(FullPath)
	End Function

	''' <summary>
	''' 特殊フォルダーのパスを返す
	''' </summary>
	''' <param name="Key"></param>
	''' <returns></returns>
	Public Shared Function GetSpecialFolder(ByVal Key As Environment.SpecialFolder) As String
		Return Environment.GetFolderPath(Key)
	End Function

	''' <summary>
	''' ファイルの存在チェック
	''' </summary>
	''' <returns></returns>
	Public Shared Function FileExt(ByVal Str As String) As Boolean
		' In VB, Nothing compares equal to "", so a Nothing path also returns False here instead
		' of reaching File.Exists.
		If Str = "" Then Return False
		Return System.IO.File.Exists(Str)
	End Function

	''' <summary>
	''' ファイルの存在チェック
	''' </summary>
	''' <param name="Path"></param>
	''' <param name="FileName"></param>
	''' <returns></returns>
	Public Shared Function FileExt(Path As String, FileName As String) As Boolean
		' If either part is empty or Nothing, the result is False, so Path.Combine is never handed
		' an empty or Nothing segment from here.
		If Path = "" Or FileName = "" Then Return False
		Return System.IO.File.Exists(System.IO.Path.Combine(Path, FileName))
	End Function

	Public Shared Function GetFullPath(folder As String, file As String) As String
		Return System.IO.Path.Combine(folder, file)
	End Function

	''' <summary>
	''' Deletes the nine characters Windows forbids in file names instead of substituting them, so
	''' "a:b?.txt" becomes "ab.txt". Unlike NStr.ReplaceFileName, the result can come out empty.
	''' </summary>
	Public Shared Function GetSafetyFileName(ByVal FileName As String) As String
		Dim StrData As String
		StrData = FileName
		StrData = Replace(StrData, "\", "")
		StrData = Replace(StrData, "/", "")
		StrData = Replace(StrData, ":", "")
		StrData = Replace(StrData, "*", "")
		StrData = Replace(StrData, "?", "")
		StrData = Replace(StrData, """", "")
		StrData = Replace(StrData, "<", "")
		StrData = Replace(StrData, ">", "")
		StrData = Replace(StrData, "|", "")
		Return StrData
	End Function

	''' <summary>
	''' ファイルコピー
	''' </summary>
	''' <returns></returns>
	Public Shared Function FileCopy(ByVal Source As String, ByVal Destination As String, Optional CheckDestFolder As Boolean = False) As Boolean

		'**************************
		'ディレクトリがなければ作成

		If CheckDestFolder Then
			' The folder check runs only when CheckDestFolder is set. A failure to create the
			' folder returns False before any copy is tried.
			If Not Directory.Exists(Path.GetDirectoryName(Destination)) Then
				Try
					Directory.CreateDirectory(Path.GetDirectoryName(Destination))
				Catch ex As Exception
					Return False
				End Try
			End If
		End If

		' A missing source, or an empty or Nothing path, counts as nothing to do and returns True.
		' Callers therefore cannot tell it apart from a completed copy.
		If Not FileExt(Source) Then Return True

		'**************************
		'コピー

		Try
			' Overwrite is on, so an existing destination is replaced. Attributes are reset
			' afterwards so a read-only flag carried over from the source does not block a later
			' overwrite or delete. Any exception returns False.
			System.IO.File.Copy(Source, Destination, True)
			System.IO.File.SetAttributes(Destination, IO.FileAttributes.Normal)
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' ファイル削除
	''' </summary>
	''' <returns></returns>
	Public Shared Function FileDelete(ByVal FileName As String) As Boolean

		' A file that is already absent returns True. Attributes are cleared first because
		' File.Delete refuses read-only files.
		If Not FileExt(FileName) Then Return True

		'**************************
		'ファイル削除
		Try
			System.IO.File.SetAttributes(FileName, IO.FileAttributes.Normal)
			IO.File.Delete(FileName)
			Return True
		Catch ex As Exception
			Return False
		End Try

	End Function
	''' <summary>
	''' Same rules as the single-path overload, with the file name combined onto Path for both the
	''' attribute reset and the delete.
	''' </summary>
	Public Shared Function FileDelete(ByVal Path As String, ByVal FileName As String) As Boolean

		If Not FileExt(Path, FileName) Then Return True

		'**************************
		'ファイル削除
		Try
			System.IO.File.SetAttributes(System.IO.Path.Combine(Path, FileName), IO.FileAttributes.Normal)
			IO.File.Delete(System.IO.Path.Combine(Path, FileName))
			Return True
		Catch ex As Exception
			Return False
		End Try

	End Function

	''' <summary>
	''' 渡されたパスを8.3形式に変換する
	''' </summary>
	''' <param name="path">変換元パス</param>
	''' <returns>変換後のパス（失敗時は空文字列）</returns>
	Public Shared Function GetShortPath(ByVal path As String) As String

		' The builder's capacity is passed as the buffer size. A zero return means the API could
		' not resolve the path, for example because it does not exist, and the caller then gets
		' "".
		Dim shortPath As New StringBuilder(1023)
		Dim length As Integer = GetShortPathName(path, shortPath, shortPath.Capacity)

		If length = 0 Then
			'変換失敗
			Return ""
		End If

		Return shortPath.ToString()
	End Function

	''' <summary>
	''' 二つのパスが同じか（大文字小文字を区別しない）
	''' </summary>
	Public Shared Function PathCompare(ByVal Path1 As String, ByVal Path2 As String) As Boolean
		' Compares the text only, with no path normalization, so "C:\a\..\b" and "C:\b" are
		' unequal. Two Nothing values compare equal.
		Return String.Equals(Path1, Path2, StringComparison.OrdinalIgnoreCase)
	End Function

End Class
