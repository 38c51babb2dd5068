Imports System.IO
Imports System.Text

''' <summary>
''' Small picture files as cameras write them.
''' </summary>
Public Module Pictures
    ''' <summary>
    ''' A 40×30 picture, a JPEG unless Format says otherwise. With Text, a JPEG's EXIF segment holds
    ''' it as the text tag Tag: in the first directory, or, with InExif, in the EXIF directory that
    ''' the first one points to (tag 8769).
    ''' </summary>
    Public Sub SavePicture(FileName As String, Optional Format As Imaging.ImageFormat = Nothing, Optional Tag As Short = 0, Optional Text As String = Nothing, Optional InExif As Boolean = False)
        Using bmp As New Bitmap(40, 30), ms As New MemoryStream
            bmp.Save(ms, If(Format, Imaging.ImageFormat.Jpeg))
            Dim b = ms.ToArray()
            If Text IsNot Nothing Then
                Dim value = Encoding.ASCII.GetBytes(Text & vbNullChar)
                ' TIFF header; one directory entry at 8 (and the EXIF directory at 26); the text after.
                Dim seg As New MemoryStream, w As New BinaryWriter(seg)
                w.Write(Encoding.ASCII.GetBytes("Exif" & vbNullChar & vbNullChar & "II*" & vbNullChar))
                w.Write(8) : w.Write(1S)
                If InExif Then w.Write(&H8769S) : w.Write(4S) : w.Write(1) : w.Write(26) : w.Write(0) : w.Write(1S)
                w.Write(Tag) : w.Write(2S) : w.Write(value.Length) : w.Write(If(InExif, 44, 26)) : w.Write(0) : w.Write(value)
                Dim app1 = seg.ToArray()
                b = b.Take(2).Concat({&HFF, &HE1, CByte((app1.Length + 2) >> 8), CByte((app1.Length + 2) And 255)}).Concat(app1).Concat(b.Skip(2)).ToArray()
            End If
            File.WriteAllBytes(FileName, b)
        End Using
    End Sub
End Module
