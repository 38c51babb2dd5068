Imports System.Text
Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Shared DES helpers for files and for Base64 strings. Every method derives both Key and IV from
''' the same key string through ResizeBytesArray, so data encrypted by one method decrypts with its
''' partner only when the key string is the same.
''' </summary>
Public Class Ncrypt

    '--------------------------------------------------------------------
    'ファイルの暗号化
    '--------------------------------------------------------------------
    Public Shared Function EncryptFile( _
            ByVal InputFileName As String, _
            ByVal OutputFileName As String, _
            ByVal key As String, _
            ByVal DeleteFlg As Boolean) As Boolean

        ' The whole input file is read into memory, encrypted with the provider's defaults (CBC
        ' mode, PKCS7 padding) and written to the output file. Any exception returns False instead
        ' of propagating.
        Try
            '入力ファイルを開く
            Dim inStream As FileStream = New FileStream(InputFileName, FileMode.Open, FileAccess.Read)
            '入力ファイルの内容をすべて読み込む
            Dim data As Byte() = New Byte(inStream.Length - 1) {}
            inStream.Read(data, 0, data.Length)
            inStream.Close()
            'DESCryptoServiceProviderオブジェクトの作成
            Dim des As New DESCryptoServiceProvider()
            '「鍵」として適切なバイト配列に変換
            Dim keyStr As Byte() = Encoding.UTF8.GetBytes(key)
            ' The UTF-8 key bytes are fitted to the 8-byte DES Key and IV lengths.
            des.Key = ResizeBytesArray(keyStr, des.Key.Length)
            des.IV = ResizeBytesArray(keyStr, des.IV.Length)
            '出力ストリームを作成
            Using outStream As FileStream = New FileStream(OutputFileName, FileMode.Create, FileAccess.Write)
            'ICryptoTransformオブジェクト
            Dim encryptor As ICryptoTransform = des.CreateEncryptor()
            'CryptoStreamオブジェクトの作成
            Dim cs As CryptoStream = New CryptoStream(outStream, encryptor, CryptoStreamMode.Write)
            '書き込む
            cs.Write(data, 0, data.Length)
            ' Closing the CryptoStream writes the final padded block and also closes outStream, so
            ' the later Close and the Using disposal have nothing left to do.
            cs.Close()
            outStream.Close()
            End Using
            ' And does not short-circuit, so NFil.FileExt runs even when DeleteFlg is False. The
            ' input is deleted only when both are True.
            If NFil.FileExt(OutputFileName) And DeleteFlg Then
                File.Delete(InputFileName)
            End If
            EncryptFile = True
        Catch ex As Exception
            EncryptFile = False
        End Try
    End Function

    '--------------------------------------------------------------------
    'ファイルの複号化
    '--------------------------------------------------------------------
    Public Shared Function DecryptFile( _
            ByVal CryptoFileName As String, _
            ByVal OutputFileName As String, _
            ByVal key As String) As Boolean

        ' Reverses EncryptFile for the same key string, streaming in 256-byte chunks. A wrong key
        ' or corrupt data usually throws at the final padding check, which is caught and returns
        ' False.
        Try
            'DESCryptoServiceProviderオブジェクトの作成
            Dim des As New DESCryptoServiceProvider()
            '「鍵」として適切なバイト配列に変換
            Dim keyStr As Byte() = Encoding.UTF8.GetBytes(key)
            des.Key = ResizeBytesArray(keyStr, des.Key.Length)
            des.IV = ResizeBytesArray(keyStr, des.IV.Length)
            '入力ストリームを開く
            Using inStream As FileStream = New FileStream(CryptoFileName, FileMode.Open, FileAccess.Read)
            'ICryptoTransformオブジェクト
            Dim decryptor As ICryptoTransform = des.CreateDecryptor()
            'CryptoStreamオブジェクトの作成
            Dim cs As CryptoStream = New CryptoStream(inStream, decryptor, CryptoStreamMode.Read)
            Dim data As Byte()
            Dim readSize As Integer
            '出力するファイルを開く
            Using outStream As FileStream = New FileStream(OutputFileName, FileMode.Create, FileAccess.Write)
            '複号化されたデータをすべて読み込み、書き込む
            Dim sr As StreamReader = New StreamReader(cs)
            data = New Byte(255) {}
            ' Read returns 0 at the end of the decrypted data, which ends the loop.
            Do
                'データの読み込み
                readSize = cs.Read(data, 0, data.Length)
                'CryptoStreamから読み込めた時は書き込む
                If readSize > 0 Then
                    outStream.Write(data, 0, readSize)
                End If
            Loop While readSize > 0
            '閉じる
            sr.Close()
            outStream.Close()
            End Using
            cs.Close()
            inStream.Close()
            End Using
            DecryptFile = True
        Catch ex As Exception
            DecryptFile = False
        End Try
    End Function

    '--------------------------------------------------------------------
    '同じバイト配列を指定された長さに変換する
    '--------------------------------------------------------------------
    Private Shared Function ResizeBytesArray(ByVal bytes As Byte(), ByVal newSize As Integer) As Byte()
        ' A shorter input is copied in and the remaining bytes stay zero. A longer input is folded
        ' in by XOR, wrapping around. For example, 10 bytes into 8 places bytes 0 to 7, then XORs
        ' bytes 8 and 9 into positions 0 and 1.
        Dim newBytes As Byte() = New Byte(newSize - 1) {}
        Dim i As Integer, j As Integer, pos As Integer
        '配列のコピー
        If bytes.Length <= newSize Then
            For i = 0 To bytes.Length - 1
                newBytes(i) = bytes(i)
            Next i
        Else
            pos = 0
            For j = 0 To bytes.Length - 1
                newBytes(pos) = CByte(newBytes(pos) Xor bytes(j))
                pos = pos + 1
                If pos >= newBytes.Length Then
                    pos = 0
                End If
            Next j
        End If
        Return newBytes
    End Function

    '--------------------------------------------------------------------
    'DESを使用して複号化する
    '--------------------------------------------------------------------
    Public Shared Function DecryptStream( _
            ByVal Str As String, _
            ByVal key As String) As String

        ' Inverse of EncryptStream: Base64 decode, DES decrypt, then read the result as UTF-8
        ' text. Unlike the file methods, it has no Try, so bad Base64 or a wrong key throws to the
        ' caller.
        Dim des As New DESCryptoServiceProvider()
        '「鍵」として適切なバイト配列に変換
        Dim keyStr As Byte() = Encoding.UTF8.GetBytes(key)
        des.Key = ResizeBytesArray(keyStr, des.Key.Length)
        des.IV = ResizeBytesArray(keyStr, des.IV.Length)

        '暗号文をbyte型配列に変換
        Dim baseStr As Byte() = Convert.FromBase64String(Str)

        'ICryptoTransformオブジェクトを作成
        Dim decryptor As ICryptoTransform = des.CreateDecryptor()

        'MemoryStreamの作成
        Dim ms As MemoryStream = New MemoryStream(baseStr)

        'CryptoStreamオブジェクトの作成
        Dim cs As CryptoStream = _
           New CryptoStream(ms, decryptor, CryptoStreamMode.Read)

        'Readerを作成し、複号化されたデータをすべて読み込む
        Dim sr As StreamReader = _
            New StreamReader(cs, System.Text.Encoding.UTF8)
        Dim result_ As String = sr.ReadToEnd()

        '閉じる
        sr.Close()
        cs.Close()
        ms.Close()
        Return result_
    End Function

    '--------------------------------------------------------------------
    'DESを使用して暗号化する
    '--------------------------------------------------------------------
    Public Shared Function EncryptStream( _
        ByVal Str As String, _
        ByVal key As String) As String

        ' The text is encoded as UTF-8, encrypted with DES, and returned as Base64.
        Dim inData As Byte() = Encoding.UTF8.GetBytes(Str)

        Dim des As New DESCryptoServiceProvider()
        '「鍵」として適切なバイト配列に変換
        Dim keyStr As Byte() = Encoding.UTF8.GetBytes(key)
        des.Key = ResizeBytesArray(keyStr, des.Key.Length)
        des.IV = ResizeBytesArray(keyStr, des.IV.Length)
        'ICryptoTransformオブジェクト
        Dim encryptor As ICryptoTransform = des.CreateEncryptor()
        'メモリストリームオブジェクト
        Dim ms As MemoryStream = New MemoryStream
        'CryptoStreamオブジェクトの作成
        Dim cs As CryptoStream = New CryptoStream(ms, encryptor, CryptoStreamMode.Write)
        '書き込む（暗号化データの取得）
        cs.Write(inData, 0, inData.Length)
        ' FlushFinalBlock writes the last padded block before ms.ToArray; without it the final
        ' block would be missing. An empty string still yields one 8-byte padding block, which is
        ' 12 Base64 characters.
        cs.FlushFinalBlock()
        '暗号化されたデータを取得
        Dim encData As Byte() = ms.ToArray()
        '閉じる
        cs.Close()
        ms.Close()
        ' データの書き込み
        Return Convert.ToBase64String(encData)
    End Function

End Class
