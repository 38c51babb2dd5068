' Defines the XML-serializable settings classes for staff entries, pocket examination records and
' print layouts, together with a helper class for TripleDES and DES encryption. The settings
' classes only hold data. Public fields marked XmlAttribute or XmlElement are what XmlSerializer
' writes and reads back, while XmlIgnore members exist only at run time. Ncrypt works separately
' on files or strings: a caller gets a key and IV from GetKey and GetIV, encrypts with
' EncryptFile, and must keep the same pair to run DecryptFile later. The string pair EncryptStream
' and DecryptStream instead derive both key and IV from one password string.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' One staff entry; each field is written as an attribute, and the enum field is stored by its
''' member name, as XmlSerializer does for enums.
''' </summary>
Public Class TantosyaItem
    <XmlAttribute()>
    Public Meisyo As String
    <XmlAttribute()>
    Public Kbn As TantosyaEnum
    <XmlAttribute()>
    Public Muko As Boolean
End Class

''' <summary>
''' Shared-only crypto helpers; the file methods report errors as a Boolean, while the string
''' methods let exceptions reach the caller.
''' </summary>
Public Class Ncrypt
    ''' <summary>
    ''' ファイルの暗号化・複号化
    ''' </summary>
    ''' <param name="InputFileName"></param>
    ''' <param name="OutputFileName"></param>
    ''' <param name="key"></param>
    ''' <param name="IV"></param>
    ''' <param name="DeleteFlg"></param>
    ''' <returns></returns>
    Public Shared Function EncryptFile(ByVal InputFileName As String,
        ByVal OutputFileName As String,
        ByVal key() As Byte, ByVal IV() As Byte, ByVal DeleteFlg As Boolean) As Boolean
        ' The whole input is read into memory in one call and then encrypted in one write, so file
        ' size is limited by available memory; an empty file gives a zero-length array and still
        ' produces one padded block.
        Try
            '暗号化したいファイルを読み込むFileStreamの作成
            Dim inFs As New FileStream(InputFileName, FileMode.Open, FileAccess.Read)
            'ファイルを読み込むバイト型配列を作成
            Dim data(CInt(inFs.Length - 1)) As Byte
            '一括して読み込む
            inFs.Read(data, 0, data.Length)
            '閉じる
            inFs.Close()
            inFs.Dispose()
            'TripleDESCryptoServiceProviderオブジェクトの作成
            Dim des As New TripleDESCryptoServiceProvider
            ' Key and IV must be the exact arrays later given to DecryptFile, or decryption fails
            ' at the final block.
            des.Key = key   '共有キーと初期化ベクタを設定
            '追加
            des.IV = IV
            '暗号化されたファイルを書き込むためのFileStream作成
            Using outFs As New FileStream(OutputFileName, FileMode.Create, FileAccess.Write)
            '対称暗号化オブジェクトの作成
            Dim encStream As ICryptoTransform = des.CreateEncryptor
            'CryptoStreamの作成
            Dim cs As New CryptoStream(outFs, encStream, CryptoStreamMode.Write)
            '書き込む
            cs.Write(data, 0, data.Length)
            '閉じる
            cs.Close()
            ' cs.Close must come first because closing the CryptoStream writes the final padded
            ' block; a 10-byte input therefore becomes 16 bytes on disk, rounded up to the 8-byte
            ' TripleDES block.
            outFs.Close()
            End Using
            ' The source is removed only when DeleteFlg is True and the encrypted file exists, so
            ' a failure before this point leaves the original in place.
            If File.Exists(OutputFileName) And DeleteFlg Then
                File.Delete(InputFileName)
            End If
            Return True
        Catch ex As Exception
            ' Any error, such as a missing input, a locked output or a key of the wrong length,
            ' returns False and is not reported further.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' キーの取得
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetKey() As Byte()
        ' Each call returns a new random 24-byte key, so a caller that does not store the result
        ' cannot decrypt what it encrypted.
        Using des As New TripleDESCryptoServiceProvider()
            ' Setting KeySize makes the provider drop its current key, so reading Key afterwards
            ' creates one of that size.
            des.KeySize = 192
            Return des.Key
        End Using
    End Function
    ''' <summary>
    ''' 初期化ベクタの取得
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetIV() As Byte()
        ' The IV comes from a separate provider instance, so it is random and not tied to any key
        ' returned by GetKey; both must be stored as a pair.
        Using des As New TripleDESCryptoServiceProvider()
            des.KeySize = 192
            Return des.IV
        End Using
    End Function
    ''' <summary>
    ''' ファイルの複号化
    ''' </summary>
    ''' <param name="CryptoFileName"></param>
    ''' <param name="OutputFileName"></param>
    ''' <param name="Key"></param>
    ''' <returns></returns>
    Public Shared Function DecryptFile(ByVal CryptoFileName As String, ByVal OutputFileName As String, ByVal Key() As Byte, ByVal IV() As Byte) As Boolean
        ' Streams the encrypted file through a decrypting CryptoStream into the output in 256-byte
        ' chunks, so memory use does not grow with file size, unlike EncryptFile.
        Try
            ' The files are closed on every way out, a wrong key too, so the crypto file can be replaced.
            Using des As New TripleDESCryptoServiceProvider(), inFs As New FileStream(CryptoFileName, FileMode.Open, FileAccess.Read), outFs As New FileStream(OutputFileName, FileMode.Create, FileAccess.Write)
                '共有キーと初期化ベクタを設定
                des.Key = Key
                des.IV = IV

                '対称暗号化オブジェクトの作成
                Dim decStream As ICryptoTransform = des.CreateDecryptor
                '読み込み用CryptoStreamの作成
                Dim cs As New CryptoStream(inFs, decStream, CryptoStreamMode.Read)
                Dim sr As New StreamReader(cs)

                'データを読み込む
                Dim data(255) As Byte
                ' rs holds how many decrypted bytes the last Read returned; it can be smaller than
                ' the buffer, so only that many bytes are written.
                Dim rs As Integer

                Do
                    ' Read returns 0 only at the end of the data; the padding is stripped from the
                    ' last block, and a wrong key or IV usually throws here, leaving a partly
                    ' written output file.
                    rs = cs.Read(data, 0, data.Length)
                    '書き込む
                    If (rs > 0) Then
                        outFs.Write(data, 0, rs)
                    End If
                Loop While rs > 0

                '閉じる
                sr.Close()
                outFs.Close()
                cs.Close()
                inFs.Close()

                ' Returning inside the Using block still disposes des, inFs and outFs before
                ' control leaves.
                Return True
            End Using
        Catch ex As Exception
            ' A False result can follow an output file that has already been created or truncated,
            ' because outFs is opened before any decryption.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fits bytes into exactly newSize bytes: shorter input is zero-padded, and longer input is
    ''' folded in by XOR, wrapping around the start.
    ''' </summary>
    Private Shared Function ResizeBytesArray(ByVal bytes() As Byte, ByVal newSize As Integer) _
    As Byte()
        'newSizeのサイズの配列を用意する
        Dim newBytes(newSize - 1) As Byte
        If bytes.Length <= newSize Then
            'もとの配列のほうが小さいか同じ時は、そのままコピー
            For i As Integer = 0 To bytes.Length - 1
                newBytes(i) = bytes(i)
            Next
        Else
            'もとの配列のほうが大きい時は、ついかする
            Dim j As Integer = 0
            For i As Integer = 0 To bytes.Length - 1
                ' Example with 10 input bytes and newSize 8: bytes 0 to 7 fill positions 0 to 7,
                ' then byte 8 is XORed into position 0 and byte 9 into position 1.
                newBytes(j) = newBytes(j) Xor bytes(i)
                j += 1
                ' Resets the write position to the start so that extra bytes keep folding in a
                ' cycle.
                If newBytes.Length <= j Then
                    j = 0
                End If
            Next
        End If

        Return newBytes
    End Function
    ''' <summary>
    ''' Reverses EncryptStream: Base64 text is decoded, decrypted with DES and read back as UTF-8;
    ''' the same key string must be used on both sides.
    ''' </summary>
    Public Shared Function DecryptStream(ByVal Str As String, ByVal key As String) As String
        'DESCryptoServiceProviderオブジェクトの作成
        Dim des As New DESCryptoServiceProvider()

        ' Key and IV are both built from the same password bytes, cut or padded to the 8-byte DES
        ' key and IV sizes by ResizeBytesArray, so they are identical arrays.
        Dim bs As Byte() = Encoding.UTF8.GetBytes(key)
        '秘密鍵を指定する
        des.Key = ResizeBytesArray(bs, des.Key.Length)
        'IVを指定する
        des.IV = ResizeBytesArray(bs, des.IV.Length)

        '文字配列にする
        Dim encData() As Byte = Convert.FromBase64String(Str)

        '読み込むためのMemoryStreamを作成
        Dim ms As MemoryStream = New MemoryStream(encData)
        '複号化オブジェクトの作成
        Dim decStream As ICryptoTransform = des.CreateDecryptor
        '読み込み用CryptoStreamの作成
        Dim cs As CryptoStream = _
        New CryptoStream(ms, decStream, CryptoStreamMode.Read)
        '複号化するためのStreamReaderを作成
        Dim sr As StreamReader = New StreamReader(cs, Encoding.UTF8)
        '複号化
        Dim result As String = sr.ReadToEnd()

        '閉じる
        sr.Close()
        ' No Try is used here, so bad Base64 raises FormatException and a wrong key or damaged
        ' data raises a cryptographic exception to the caller.
        cs.Close()
        ms.Close()

        Return result
    End Function

    ''' <summary>
    ''' Encrypts a string with DES using a key and IV derived from the password and returns Base64;
    ''' for example "abc" is 3 UTF-8 bytes, padded to 8 encrypted bytes, which give 12 Base64
    ''' characters.
    ''' </summary>
    Public Shared Function EncryptStream(ByVal Str As String, ByVal key As String) _
                     As String
        '文字列をバイト型配列にする
        Dim inData() As Byte = Encoding.UTF8.GetBytes(Str)

        'DESCryptoServiceProviderオブジェクトの作成
        Dim des As New DESCryptoServiceProvider()

        ' Derivation matches DecryptStream, which is what lets the same password decrypt the
        ' result.
        Dim bs As Byte() = Encoding.UTF8.GetBytes(key)
        '秘密鍵を指定する
        des.Key = ResizeBytesArray(bs, des.Key.Length)
        'IVを指定する
        des.IV = ResizeBytesArray(bs, des.IV.Length)

        '暗号化したデータを書き込むためのMemoryStreamを作成
        Dim msEnc As MemoryStream = New MemoryStream()
        '暗号化オブジェクトの作成
        Dim encStream As ICryptoTransform = des.CreateEncryptor
        '書き込み用CryptoStreamの作成（暗号化する）
        Dim cs As CryptoStream = _
        New CryptoStream(msEnc, encStream, CryptoStreamMode.Write)

        '文字列を暗号化
        cs.Write(inData, 0, inData.Length)
        ' Flushing before ToArray is needed: without it the padded last block would not yet be in
        ' msEnc and the result could not be decrypted.
        cs.FlushFinalBlock()

        '暗号化されたデータを取得
        Dim encData() As Byte = msEnc.ToArray()

        '閉じる
        cs.Close()
        msEnc.Close()
        ' The same input and password always give the same output, because the IV comes from the
        ' password and not from random data.
        Return Convert.ToBase64String(encData)

    End Function

End Class

''' <summary>
''' One pocket examination record; the numeric grids are working data, and the attribute and element
''' fields are what a serialized record holds.
''' </summary>
Public Class PocketItem
    ''' <summary>
    ''' A VB bound of (6, 50) means indices 0 to 6 and 0 to 50, so 7 by 51 values; XmlSerializer
    ''' cannot write two-dimensional arrays, so these grids are excluded.
    ''' </summary>
    <XmlIgnore()>
    Public Pocket(6, 50) As Int32
    <XmlIgnore()>
    Public Syuketsu(6, 50) As Int32
    <XmlIgnore()>
    Public Haino(6, 50) As Int32
    <XmlIgnore()>
    Public Furcation(6, 50) As Int32
    <XmlIgnore()>
    Public GBI(6, 50) As Int32
    ''' <summary>
    ''' A bound of 50 gives 51 elements, indices 0 to 50; it is excluded from XML like the grids.
    ''' </summary>
    <XmlIgnore()>
    Public Taisyuku(50) As Int32
    <XmlIgnore()>
    Public Doyo(50) As Int32
    <XmlIgnore()>
    Public Fuchaku(50) As Int32
    <XmlIgnore()>
    Public AL(6, 50) As Int32
    <XmlIgnore()>
    Public Kensashi(50) As Int32
    <XmlIgnore()>
    Public Implant(50) As Int32

    ' Pocketに保存されている場合は False
    <XmlIgnore()>
    Public NewFlg As Boolean = False

    ''' <summary>
    ''' Summary figures are stored as attributes; fields with initializers keep those values when a
    ''' record is read from XML without the attribute.
    ''' </summary>
    <XmlAttribute()>
    Public KNo As String = ""
    <XmlAttribute()>
    Public PMode As PocketModeEnum
    <XmlAttribute()>
    Public BMode As PocketBloodModeEnum
    <XmlAttribute()>
    Public OnlyB As Boolean = False
    <XmlAttribute()>
    Public BOP As Int32 = 0
    <XmlAttribute()>
    Public PI4 As Int32 = 0
    <XmlAttribute()>
    Public PI6 As Int32 = 0
    <XmlAttribute()>
    Public PI4ha As Int32 = 0
    <XmlAttribute()>
    Public PI6ha As Int32 = 0
    <XmlAttribute()>
    Public PISA As Double = 0
    <XmlAttribute()>
    Public Count4 As Int32 = 0
    <XmlAttribute()>
    Public Count6 As Int32 = 0
    <XmlAttribute()>
    Public Count4ha As Int32 = 0
    <XmlAttribute()>
    Public Count6ha As Int32 = 0
    ''' <summary>Share (%) and count of the sites deeper than 6 mm, as the old data converter counts them.</summary>
    <XmlAttribute()>
    Public PI7 As Int32 = 0
    <XmlAttribute()>
    Public Count7 As Int32 = 0
    <XmlAttribute()>
    Public Countb As Int32 = 0
    <XmlAttribute()>
    Public PDAve As Single = 0
    <XmlAttribute()>
    Public AllCount As Int32 = 0
    <XmlAttribute()>
    Public ToothCount As Int32 = 0

    ''' <summary>
    ''' Serialized in XML dateTime form; if the attribute is missing it stays at Date's default
    ''' value.
    ''' </summary>
    <XmlAttribute()>
    Public Kensabi As Date

    ''' <summary>
    ''' Arrays of bound 6 hold 7 strings, one for each first-dimension row of the matching grid;
    ''' with XmlElement each string is written as a repeated element with no wrapper.
    ''' </summary>
    <XmlElement()>
    Public PocketSave(6) As String
    <XmlElement()>
    Public SyuketsuSave(6) As String
    <XmlElement()>
    Public GBISave(6) As String
    <XmlElement()>
    Public HainoSave(6) As String
    <XmlElement()>
    Public FurcationSave(6) As String
    <XmlElement()>
    Public FuchakuSave As String
    <XmlElement()>
    Public AlSave(6) As String
    <XmlElement()>
    Public ImplantSave As String
    <XmlElement()>
    Public DoyoSave As String = ""
    <XmlElement()>
    Public TaisyukuSave As String = ""
    <XmlElement()>
    Public KensashiSave As String = ""
    <XmlElement()>
    Public TantoIshi As String = ""
    <XmlElement()>
    Public TantoEiseishi As String = ""
    <XmlElement()>
    Public Biko As String = ""
End Class
''' <summary>
''' Because Item is marked XmlElement, every entry appears as a repeated Item element directly under
''' the root; the list stays Nothing until it is assigned or deserialized.
''' </summary>
Public Class PocketSokuteijyunInfo
    <XmlElement()>
    Public Item As List(Of PocketSokuteijyunItem)
End Class


''' <summary>
''' One named measurement order; Mode1, Mode4 and Mode6 are child elements, and Mode is a number
''' stored as an attribute.
''' </summary>
Public Class PocketSokuteijyunItem
    <XmlAttribute()>
    Public Meisyo As String = ""

    <XmlAttribute()>
    Public Mode As Int32 = 0

    <XmlElement()>
    Public Mode1 As String = ""
    <XmlElement()>
    Public Mode4 As String = ""
    <XmlElement()>
    Public Mode6 As String = ""
End Class

''' <summary>
''' Print layout definition; the lists are written as repeated elements, and the XmlIgnore file
''' paths are set at run time and never persisted.
''' </summary>
Public Class MedicinePrint
    <XmlAttribute()>
    Public GroupMei As String = ""
    <XmlAttribute()>
    Public Meisyo As String
    <XmlAttribute()>
    Public SortNo As Int32 = 0
    <XmlAttribute()>
    Public Count As Int32
    <XmlElement()>
    Public ContentsY As List(Of Int32)
    <XmlElement()>
    Public Contents As List(Of BikoPositionItem)
    <XmlElement()>
    Public Others As List(Of BikoPositionItem)
    <XmlElement()>
    Public Rectanges As List(Of PrintRectanges)
    <XmlElement()>
    Public Lines As List(Of PrintLine)
    ''' <summary>
    ''' Members marked XmlIgnore here and below exist only at run time and are empty after
    ''' deserialization.
    ''' </summary>
    <XmlIgnore()>
    Public Property FileName As String
    <XmlIgnore()>
    Public Property JpegName As String
    <XmlIgnore()>
    Public PDFPath As String
    <XmlIgnore()>
    Public Property PPXMLFile As String = ""
End Class
''' <summary>
''' Layout header that shares the group, name and sort fields and the run-time path members with the
''' other print classes.
''' </summary>
Public Class EuroPrint
    <XmlAttribute()>
    Public GroupMei As String = ""
    <XmlAttribute()>
    Public Meisyo As String
    <XmlAttribute()>
    Public ImageType As Int32
    <XmlAttribute()>
    Public SortNo As Int32 = 0
    <XmlIgnore()>
    Public Property FileName As String
    <XmlIgnore()>
    Public Property JpegName As String
    <XmlIgnore()>
    Public PDFPath As String
    <XmlIgnore()>
    Public Property PPXMLFile As String = ""
End Class
''' <summary>
''' Layout with page geometry attributes plus separate PrintItem groups for pages, content footer,
''' footer and header.
''' </summary>
Public Class KQPrint
    <XmlAttribute()>
    Public GroupMei As String = ""
    <XmlAttribute()>
    Public Meisyo As String
    <XmlAttribute()>
    Public SortNo As Int32 = 0
    <XmlAttribute()>
    Public PageStartY As Int32
    <XmlAttribute()>
    Public FooterY As Int32
    <XmlAttribute()>
    Public FooterHeight As Int32
    <XmlAttribute()>
    Public ContentFooterHeight As Int32
    <XmlAttribute()>
    Public HeaderHeight As Int32

    ''' <summary>
    ''' Each PrintItem becomes one child element holding its own Others, Rectanges and Lines lists.
    ''' </summary>
    <XmlElement()>
    Public Pages As PrintItem
    <XmlElement()>
    Public ContentFooter As PrintItem
    <XmlElement()>
    Public Footer As PrintItem
    <XmlElement()>
    Public Header As PrintItem

    <XmlAttribute()>
    Public BikoWidth As Int32
    <XmlAttribute()>
    Public YMargin As Int32
    ''' <summary>
    ''' FixPicturePosition is a property, not a field; XmlSerializer still serializes it because it
    ''' is public and can be read and written.
    ''' </summary>
    <XmlElement()> Public Property FixPicturePosition As List(Of PicturePositionItem)
    ''' <summary>
    ''' The FlowPicture attributes form one group of settings; only FlowPictureFlg has an explicit
    ''' default, False.
    ''' </summary>
    <XmlAttribute()> Public FlowPictureFlg As Boolean = False
    <XmlAttribute()> Public FlowPictureHeight As Int32
    <XmlAttribute()> Public FlowPictureYMargin As Int32
    <XmlAttribute()> Public FlowPictureXMargin As Int32
    <XmlAttribute()> Public FlowPictureXSpace As Int32
    <XmlAttribute()> Public FlowPictureYSpace As Int32
    <XmlAttribute()> Public FlowPictureMaxX As Int32

    <XmlElement()> Public CPK As BikoPositionItem
    <XmlElement()> Public Byomei As List(Of BikoPositionItem)
    <XmlElement()> Public ShiretsuImage As PictureRectange
    <XmlElement()> Public BateiImage As PictureRectange

    <XmlAttribute()> Public PrintMeisai As Boolean
    <XmlAttribute()> Public MinContentH As Int32 = 0
    <XmlAttribute()> Public ContentHLock As Boolean = False
    <XmlAttribute()> Public BikoStartY As Int32
    <XmlAttribute()> Public BigShishikiFlg As Boolean = False
    <XmlAttribute()> Public SmallShishikiFlg As Boolean = False

    <XmlAttribute()> Public MaxContentCount As Int32 = 0

    <XmlElement()> Public QuotationContents As PrintItem
    <XmlElement()> Public RCSyosai As List(Of BikoPositionItem)
    <XmlElement()> Public Chart As PictureRectange
    <XmlElement()> Public Hantei As PictureRectange


    <XmlIgnore()>
    Public Property FileName As String
    <XmlIgnore()>
    Public Property JpegName As String
    <XmlIgnore()>
    Public PDFPath As String
    <XmlIgnore()>
    Public Property PPXMLFile As String = ""

End Class

''' <summary>
''' A reusable group of three lists; any list can be Nothing if its elements are missing from the
''' XML.
''' </summary>
Public Class PrintItem
    <XmlElement()> Public Others As List(Of BikoPositionItem)
    <XmlElement()> Public Rectanges As List(Of PrintRectanges)
    <XmlElement()> Public Lines As List(Of PrintLine)

End Class
''' <summary>
''' Print layout with picture areas and display options; defaults set here survive deserialization
''' when an attribute is absent.
''' </summary>
Public Class PPPrint
    <XmlAttribute()>
    Public GroupMei As String = ""
    <XmlAttribute()>
    Public SortNo As Int32 = 0
    <XmlAttribute()>
    Public PlaqueType As Int32 = 0
    <XmlAttribute()>
    Public PocketType As Int32 = 0
    <XmlAttribute()>
    Public DiagType As Int32 = 0
    <XmlAttribute()>
    Public Meisyo As String = ""
    <XmlAttribute()>
    Public KensaType As Int32 '0=その他　1=初診　2=再診　3=継続　4=中止　5=指導　6=カルテ　7=問診票　8=他院 9=再検
    <XmlAttribute()>
    Public PocketKarteColor As Int32 = 0
    <XmlAttribute()>
    Public PocketKarteSyosaiText As Int32 = 0
    ''' <summary>
    ''' An omitted attribute leaves A4 as the paper size.
    ''' </summary>
    <XmlAttribute()>
    Public KartePageSize As PrintPaperSize = PrintPaperSize.A4
    <XmlAttribute()>
    Public KensaTypeMeisyo As String
    <XmlAttribute()>
    Public PocketMaxMode As Boolean = False

    <XmlAttribute()>
    Public MonshinFlg As Boolean = False
    <XmlAttribute()>
    Public ShikanBurashiMode As Boolean = False
    ''' <summary>
    ''' Each PictureRectange field becomes one child element named after the field.
    ''' </summary>
    <XmlElement()>
    Public Plaque1 As PictureRectange
    <XmlElement()>
    Public Plaque2 As PictureRectange
    <XmlElement()>
    Public Plaque3 As PictureRectange
    <XmlElement()>
    Public Plaque4 As PictureRectange
    <XmlElement()>
    Public Pocket1 As PictureRectange
    <XmlElement()>
    Public Pocket2 As PictureRectange
    <XmlElement()>
    Public Diag1 As PictureRectange
    <XmlElement()>
    Public Others As List(Of BikoPositionItem)
    <XmlElement()>
    Public Rectanges As List(Of PrintRectanges)
    <XmlElement()>
    Public Lines As List(Of PrintLine)
    <XmlElement()>
    Public Picture As List(Of PictureRectange)
    ''' <summary>
    ''' Runtime-only paths, shared in shape with the other print classes.
    ''' </summary>
    <XmlIgnore()>
    Public Property FileName As String
    <XmlIgnore()>
    Public Property JpegName As String
    <XmlIgnore()>
    Public PDFPath As String
    <XmlIgnore()>
    Public Property PPXMLFile As String = ""
End Class


''' <summary>
''' Extends PPPrint, so a serialized CKPrint carries all PPPrint attributes and elements along with
''' the ones added here.
''' </summary>
Public Class CKPrint
    Inherits PPPrint
    <XmlElement()>
    Public ShiretsuImage As PictureRectange
    <XmlElement()>
    Public BateiImage As PictureRectange
    <XmlElement()> Public RC As PictureRectange
    ''' <summary>
    ''' The default of 100 applies whenever the XML omits these attributes, because field
    ''' initializers run before the serializer fills fields in.
    ''' </summary>
    <XmlAttribute()> Public RCStartY As Int32 = 100
    <XmlAttribute()> Public RCYMargin As Int32 = 100
    <XmlAttribute()> Public RCBikoWidth As Int32 = 100
    <XmlElement()> Public RCSyosai As List(Of BikoPositionItem)
    <XmlElement()> Public Property Picture1 As PictureRectange
    <XmlElement()> Public Property Picture2 As PictureRectange
    <XmlElement()> Public Property KSubItem As CKISubItemPrint
    <XmlElement()> Public Property CSubItem As CKISubItemPrint
    <XmlElement()> Public Property PSubItem As CKISubItemPrint
    ''' <summary>
    ''' Text style settings; an omitted attribute falls back to size 10, Meiryo and black, written
    ''' as the hex string #000000.
    ''' </summary>
    <XmlAttribute()> Public SFontSize As Int32 = 10
    <XmlAttribute()> Public SFontFamily As String = "Meiryo"
    <XmlAttribute()> Public SFontColor As String = "#000000"

    <XmlAttribute()> Public VFontSize As Int32 = 10
    <XmlAttribute()> Public VFontFamily As String = "Meiryo"
    <XmlAttribute()> Public VFontColor As String = "#000000"

End Class
''' <summary>
''' Adds integer attributes to PictureRectange: four S X/Y pairs, two margins and a V pair, all 0
''' unless set in XML.
''' </summary>
Public Class CKISubItemPrint
    Inherits PictureRectange
    <XmlAttribute()> Public S1X As Int32 = 0
    <XmlAttribute()> Public S1Y As Int32 = 0
    <XmlAttribute()> Public S2X As Int32 = 0
    <XmlAttribute()> Public S2Y As Int32 = 0
    <XmlAttribute()> Public S3X As Int32 = 0
    <XmlAttribute()> Public S3Y As Int32 = 0
    <XmlAttribute()> Public S4X As Int32 = 0
    <XmlAttribute()> Public S4Y As Int32 = 0
    <XmlAttribute()> Public SMarginX As Int32 = 0
    <XmlAttribute()> Public MarginY As Int32 = 0
    <XmlAttribute()> Public VX As Int32 = 0
    <XmlAttribute()> Public VY As Int32 = 0

End Class
