Imports System
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO

''' <summary>
''' Triple DES暗号化クラス
''' </summary>
Public Class Ncrypt


	Public Shared Function EncryptFile(InputFileName As String, OutputFileName As String, key As Byte(), IV As Byte(), DeleteFlg As Boolean) As Boolean
		Try

			Dim fs0 As New System.IO.FileStream(InputFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
			' The whole input is buffered in memory. An empty file gives a zero-length array,
			' which still encrypts to one padding block.
			Dim bs0(CInt(fs0.Length - 1)) As Byte
			fs0.Read(bs0, 0, bs0.Length)
			fs0.Close()
			fs0.Dispose()

			Dim cvp As New TripleDESCryptoServiceProvider()
			' The key and IV must be exactly the ones later passed to DecryptFile. Values from
			' GetKey and GetIV fit this provider.
			cvp.Key = key
			cvp.IV = IV

			'出力ストリーム
			Using fs As New System.IO.FileStream(OutputFileName, System.IO.FileMode.Create, System.IO.FileAccess.Write)

			'暗号化するためのオブジェクト作成
			Dim ict As ICryptoTransform = cvp.CreateEncryptor()

			'暗号化する
			Dim cs0 As New System.Security.Cryptography.CryptoStream(fs, ict, System.Security.Cryptography.CryptoStreamMode.Write)
			cs0.Write(bs0, 0, bs0.Length)
			' Closing the CryptoStream writes the final padded block. Without it the output would
			' be truncated.
			cs0.Close()

			'終了処理
			fs.Close()
			End Using


			' The source is deleted only when DeleteFlg is set and the output file exists. Any
			' exception earlier returns False and leaves the source in place.
			If File.Exists(OutputFileName) And DeleteFlg Then
				File.Delete(InputFileName)
			End If

			Return True

		Catch ex As Exception

			Return False

		End Try

	End Function

	Public Shared Function GetKey() As Byte()
		' Setting KeySize to 192 means reading Key yields a new random 24-byte key on every call,
		' so the result must be stored for decryption.
		Using cvp As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider()
			cvp.KeySize = 192
			Return cvp.Key
		End Using

	End Function
	Public Shared Function GetIV() As Byte()
		' Each call yields a new random IV, unrelated to any key from GetKey. Key and IV must be
		' stored together.
		Using cvp As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider()
			cvp.KeySize = 192
			Return cvp.IV
		End Using

	End Function
	''' <summary>
	''' ファイルの復号化
	''' </summary>
	''' <param name="CryptoFileName">暗号化されたファイル名</param>
	''' <param name="OutputFileName">復号化するファイル名</param>
	''' <param name="Key">暗号化、復号化に共通の鍵</param>
	''' <param name="IV">暗号化、復号化に共通の初期化ベクタ</param>
	''' <returns></returns>
	Public Shared Function DecryptFile(CryptoFileName As String, OutputFileName As String,
		Key As Byte(), IV As Byte()) As Boolean
		Try
			' A wrong key or IV usually fails at the final padding check, which returns False. The
			' output file may by then hold partial data.
			Using cvp As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider()
				'共有鍵と初期化ベクタを設定
				'秘密鍵となるキーとIVは、必ず暗号化するときのものと同じものを指定しなければならない
				cvp.Key = Key
				cvp.IV = IV

				'入力ストリーム
				Using fs As New System.IO.FileStream(CryptoFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
				'復号化するためのオブジェクト作成
				Dim ict As ICryptoTransform = cvp.CreateDecryptor()
				'復号化する
				Dim cs As New System.Security.Cryptography.CryptoStream(fs, ict, System.Security.Cryptography.CryptoStreamMode.Read)
				'出力ストリーム
				Using fsOut As New System.IO.FileStream(OutputFileName, System.IO.FileMode.Create, System.IO.FileAccess.Write)

				'終了処理
				Dim sr As New System.IO.StreamReader(cs)
				Dim buff As Byte() = New Byte(255) {}
				Dim len As Integer
				Do
					' Copies the plaintext in 256-byte chunks until Read returns 0.
					len = cs.Read(buff, 0, buff.Length)
					If len > 0 Then
						fsOut.Write(buff, 0, len)
					End If
				Loop While len > 0

				sr.Close()
				fsOut.Close()
				cs.Close()
				fs.Close()

				Return True

				End Using
				End Using
			End Using

		Catch ex As Exception
			Return False
		End Try

	End Function

	''' <summary>
	''' 鍵をstr分の長さに再調整するプライベート関数
	''' 鍵の長さは、DESなら64ビット、3DESなら128〜192ビット、AESなら128、192、256ビットでなければならない
	''' </summary>
	Private Shared Function ResizeBytesArray(bytes As Byte(), newSize As Integer) As Byte()
		' A shorter input is zero-padded. A longer input is folded in by XOR, cycling positions,
		' so with 10 bytes and newSize 8, bytes 8 and 9 are XORed into positions 0 and 1.
		Dim newBytes As Byte() = New Byte(newSize - 1) {}
		If bytes.Length <= newSize Then
			For i As Integer = 0 To bytes.Length - 1
				newBytes(i) = bytes(i)
			Next
		Else
			Dim j As Integer = 0
			For i As Integer = 0 To bytes.Length - 1
				newBytes(j) = CByte(newBytes(j) Xor bytes(i))
				j += 1
				If newBytes.Length <= j Then
					j = 0
				End If
			Next
		End If
		Return newBytes
	End Function

	''' <summary>
	''' 文字列を復号化する
	''' </summary>
	''' <param name="key">暗号化に使用した鍵</param>
	''' <returns>復号化された文字列</returns>
	Public Shared Function DecryptStream(Str As String, key As String) As String

		'DESCryptoServiceProviderオブジェクトの作成
		Dim des As New DESCryptoServiceProvider()
		'共有鍵と初期化ベクタを設定
		'秘密鍵となるキーとIVは、必ず暗号化するときのものと同じものを指定しなければならない
		Dim keyByte As Byte() = Encoding.UTF8.GetBytes(key)
		' The key and IV are both derived from the same UTF-8 bytes of the key string, so with
		' DES's 8-byte key and 8-byte IV they come out identical.
		des.Key = ResizeBytesArray(keyByte, des.Key.Length)
		des.IV = ResizeBytesArray(keyByte, des.IV.Length)

		'復号化するデータ
		Dim cipherText As Byte() = Convert.FromBase64String(Str)

		'復号化するストリームを作成する
		Dim msDecrypt As New MemoryStream(cipherText)
		'復号化されたデータを取得するためのストリーム
		Dim decStream As CryptoStream = New CryptoStream(
			msDecrypt,
			des.CreateDecryptor(),
			CryptoStreamMode.Read)

		'復号化されたデータを取り出す
		Dim sr As New StreamReader(
			decStream,
			System.Text.Encoding.UTF8)
		' There is no Try here, unlike the file methods. Bad Base64, a wrong key or corrupt data
		' throw to the caller.
		Dim decText As String = sr.ReadToEnd()

		'閉じる
		sr.Close()
		decStream.Close()
		msDecrypt.Close()

		Return decText

	End Function

	''' <summary>
	''' 文字列を暗号化する
	''' </summary>
	''' <returns></returns>
	Public Shared Function EncryptStream(Str As String, key As String) As String
		'暗号化する文字列
		Dim originalText As Byte() = Encoding.UTF8.GetBytes(Str)

		'DESCryptoServiceProviderオブジェクトの作成
		Dim des As New DESCryptoServiceProvider()
		'共有鍵と初期化ベクタを設定
		Dim keyByte As Byte() = Encoding.UTF8.GetBytes(key)
		' Derives the key and IV the same way DecryptStream does, so only the same key string
		' reverses the result.
		des.Key = ResizeBytesArray(keyByte, des.Key.Length)
		des.IV = ResizeBytesArray(keyByte, des.IV.Length)

		'暗号化するためのストリームを作成
		Dim msEncrypt As New MemoryStream()
		Dim encStream As CryptoStream = New CryptoStream(
			msEncrypt,
			des.CreateEncryptor(),
			CryptoStreamMode.Write)
		'暗号化する
		encStream.Write(originalText, 0, originalText.Length)
		' The final padded block must be flushed before ToArray. For example, a 5-byte string pads
		' to one 8-byte block and yields 12 Base64 characters.
		encStream.FlushFinalBlock()
		Dim encBytes As Byte() = msEncrypt.ToArray()

		'閉じる
		encStream.Close()
		msEncrypt.Close()

		Return Convert.ToBase64String(encBytes)
	End Function

End Class
