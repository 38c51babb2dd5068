Imports System.Drawing
Imports System.Web.Http
Imports Cyvinex.ModelClass

Namespace Controllers
Public Class setimageController
    Inherits ApiController

    ''' <summary>
    ''' Draws posted strokes and text onto a copy of an existing image. It loads the BaseXML
    ''' metadata, picks the first free numbered name beside BaseJPG, draws LineList and TextList
    ''' onto the decoded image, and saves it. A matching metadata XML follows, then a TPMobile
    ''' pointer file. BASE64 is only checked for being non-empty. The source image is never
    ''' overwritten.
    ''' </summary>
    Function PostParm(<FromBody> ld As RequesutData) As ReturnData
        Dim g As New GlobalRegistry(, True, True)
        Dim returnValue As New ReturnData
        ' All three strings must be non-empty and both paths must pass
        ' getimageController.IsUnderFolder against the base folder. Otherwise nothing is read or
        ' written and False is returned.
        If (Not String.IsNullOrEmpty(ld.BaseJPG) AndAlso Not String.IsNullOrEmpty(ld.BASE64)) AndAlso Not String.IsNullOrEmpty(ld.BaseXML) AndAlso
            getimageController.IsUnderFolder(g.GetBaseFolder, ld.BaseJPG) AndAlso getimageController.IsUnderFolder(g.GetBaseFolder, ld.BaseXML) Then
            Dim img As ImageInfomation = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(ld.BaseXML, GetType(ImageInfomation)), ImageInfomation)
            ' If LoadXmlClass yields Nothing, no image is produced and the result is False.
            If img IsNot Nothing Then
                Dim savePath As String = ""
                Dim baseFN As String = IO.Path.GetFileNameWithoutExtension(ld.BaseJPG)
                Dim baseDir As String = IO.Path.GetDirectoryName(ld.BaseJPG)
                Dim cnt As Integer = 1
                ' Tries suffixes -1, -2, … until a name is free. Example: with …\IMG.jpg and
                ' IMG-1.jpg already present, savePath becomes IMG-2.jpg. The loop has no upper
                ' bound.
                While True
                    Dim tempPath As String = IO.Path.Combine(baseDir, baseFN & "-" & cnt & IO.Path.GetExtension(ld.BaseJPG))
                    If Not IO.File.Exists(tempPath) Then
                        savePath = tempPath
                        Exit While
                    End If
                    cnt += 1
                End While
                ' The copy gets its own ID (for example "IMG-2") when the metadata ID was empty or
                ' equal to the source's base name. Any other ID is carried over unchanged.
                If baseFN = img.ID OrElse String.IsNullOrEmpty(img.ID) Then
                    img.ID = IO.Path.GetFileNameWithoutExtension(savePath)
                End If
                Dim xmlPath As String = IO.Path.Combine(baseDir, IO.Path.GetFileNameWithoutExtension(savePath) & ".xml")
                ' The source is opened read-only and is only decoded from. The stream stays open
                ' for the whole drawing, because an image created from a stream needs that stream
                ' while it is in use.
                Using fs As New System.IO.FileStream(ld.BaseJPG, IO.FileMode.Open, IO.FileAccess.Read)
                    Dim bmp As Bitmap = Nothing
                    Dim gr As Graphics = Nothing
                    Try
                        bmp = Image.FromStream(fs)
                        ' Graphics.FromImage throws for some pixel formats, such as indexed ones.
                        ' The fallback copies the decoded image onto a new Bitmap of the same size
                        ' in the default format, which gives a surface that can be drawn on.
                        Try
                            gr = Graphics.FromImage(bmp)
                        Catch ex As Exception
                            Dim SkipBoxBitMap As Bitmap = DirectCast(bmp.Clone, Bitmap)
                            bmp.Dispose()
                            bmp = New Bitmap(SkipBoxBitMap.Width, SkipBoxBitMap.Height)
                            gr = Graphics.FromImage(bmp)
                            gr.DrawImage(SkipBoxBitMap, 0, 0, bmp.Width, bmp.Height)
                            SkipBoxBitMap.Dispose()
                        End Try
                        Dim prevPoint As New PointF
                        ' hasPrev is reset after each line, so separate strokes are never joined.
                        ' A stroke with a single point draws nothing.
                        Dim hasPrev As Boolean = False
                        If ld.LineList IsNot Nothing Then
                            For Each l In ld.LineList
                                Using p As New Pen(Color.FromArgb(l.A, l.R, l.G, l.B), l.StrokeWidth),
                                    myBrush As New SolidBrush(Color.FromArgb(l.A, l.R, l.G, l.B))
                                    For Each lp In l.LinePointItem
                                        If hasPrev Then
                                            gr.DrawLine(p, prevPoint, lp)
                                            ' A filled circle the pen's width across is drawn at
                                            ' each segment end to round off the joints. Example:
                                            ' width 4 at (10,10) fills a 4×4 box from (8,8). The
                                            ' first point of a stroke gets no dot.
                                            Dim rct As New Rectangle(lp.X - p.Width / 2, lp.Y - p.Width / 2, p.Width, p.Width)
                                            gr.FillEllipse(myBrush, rct)
                                        End If
                                        prevPoint = lp
                                        hasPrev = True
                                    Next
                                    hasPrev = False
                                End Using
                            Next
                        End If
                        If ld.TextList IsNot Nothing Then
                            For Each t In ld.TextList
                                ' Each text item gets its own font at t.Size and its own brush,
                                ' and both are disposed after drawing.
                                Using font = New Font("YuGothic", t.Size),
                                    myBrush As New SolidBrush(Color.FromArgb(t.A, t.R, t.G, t.B))
                                    ' DrawString places the top-left corner at the given point.
                                    ' Subtracting font.Size lifts the text by one font size, so
                                    ' t.Y lies near the bottom of the drawn line.
                                    gr.DrawString(t.text, font, myBrush, t.X, t.Y - font.Size)
                                End Using
                            Next
                        End If
                        ' Save errors are logged separately from drawing errors and return False.
                        ' In both cases Finally still disposes the bitmap and the Graphics.
                        Try
                            bmp.Save(savePath)
                        Catch ex As Exception
                            g.SetLog("TPMobile - SetImage", ld.PatientNo, , "画像保存エラー" & ex.ToString)
                            returnValue.ReturnBool = False
                            Return returnValue
                        End Try
                    Catch ex As Exception
                        g.SetLog("TPMobile - SetImage", ld.PatientNo, , "画像作成エラー" & ex.ToString)
                        returnValue.ReturnBool = False
                        Return returnValue
                    Finally
                        If bmp IsNot Nothing Then bmp.Dispose()
                        If gr IsNot Nothing Then gr.Dispose()
                    End Try
                    fs.Close()
                End Using
                ' The metadata is written only after the image file exists. If this save fails,
                ' the new image stays on disk without its XML and False is returned.
                If Not GlobalRegistry.NXmlClass.SaveXmlClass(xmlPath, img, GetType(ImageInfomation), False, g) Then
                    returnValue.ReturnBool = False
                    Return returnValue
                End If
                Try
                    Dim printDir As String = IO.Path.Combine(g.GetBaseFolder(), "TPMobile")
                    If Not IO.Directory.Exists(printDir) Then
                        IO.Directory.CreateDirectory(printDir)
                    End If
                    ' The name carries a millisecond timestamp plus the last segment of PatientNo,
                    ' so each call normally gets a fresh file. It holds savePath and, with
                    ' PrintFlg, a second line "Print".
                    Using sw As New IO.StreamWriter(IO.Path.Combine(printDir, "Pic" & Now.ToString("yyyyMMddHHmmssfff") & "_" & IO.Path.GetFileName(ld.PatientNo) & ".txt"))
                        sw.Write(savePath)
                        If ld.PrintFlg Then
                            sw.Write(vbNewLine & "Print")
                            g.SetLog("TPMobile - SetImage", ld.PatientNo, , savePath & "印刷指示を出しました。")
                        End If
                        sw.Flush()
                        sw.Close()
                    End Using
                Catch ex As Exception

                End Try
                g.SetLog("TPMobile - SetImage", ld.PatientNo, , savePath & "保存しました。")
                ' A non-empty LocalId only adds a second log entry. It does not change how the
                ' image is saved.
                If Not String.IsNullOrEmpty(ld.LocalId) Then
                    g.SetLog("TPMobile - SetImage", ld.PatientNo, , savePath & "ローカルから取り込まれた画像です。")
                End If

                returnValue.ReturnBool = True

            Else
                returnValue.ReturnBool = False
            End If
        Else
            returnValue.ReturnBool = False
        End If

        Return returnValue
    End Function
End Class
End Namespace
