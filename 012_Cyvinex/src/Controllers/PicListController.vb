Imports System.Web.Http
Imports System.Net.Http
Imports Cyvinex.ModelClass
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Drawing2D
Namespace Controllers
''' <summary>
''' Returns base64 JPEG thumbnails for a patient's still images. Missing thumbnails are created on
''' the fly, and the result is sorted newest first.
''' </summary>
Public Class PicListController
	Inherits ApiController
	Public Function PostParm(<FromBody()> ByVal ld As Cyvinex.ModelClass.RequesutData) As Cyvinex.ModelClass.ReturnData
        Dim N As GlobalRegistry = New GlobalRegistry(False, True, True, False)
        Dim BS As BaseSettingInfo = N.BS    '基本情報


        Dim BL As List(Of BikoMasterItem) = Nothing


        Dim GA As Cyvinex.ModelClass.ReturnData = New Cyvinex.ModelClass.ReturnData

		GA.PicList = New List(Of ImageClassItem)

		Dim SorceList As List(Of ImageClassItem) = New List(Of ImageClassItem)

		' Without a patient number no folder can be located, so the reply is False with an empty
		' list.
		If String.IsNullOrEmpty(ld.PatientNo) = True Then
			GA.ReturnBool = False
			Return GA
		End If

		Dim FN As String
		' PL.xml lists the patient's images. If it is absent or empty, the reply is an empty list
		' with ReturnBool left at its default.
		FN = Path.Combine(N.GetPatientFolder(ld.PatientNo), "PL.xml")
		If File.Exists(FN) = True Then
			Dim L As List(Of ImageInfomation)
			L = CType(GlobalRegistry.NXmlClass.LoadXmlClass(FN, GetType(List(Of ImageInfomation))), List(Of ImageInfomation))

			If L IsNot Nothing Then
				For Each TT In L
					' FMS, video and PDF entries have no JPEG to thumbnail, so they are skipped.
					If TT.ImageType = ImageTypeEnum.FMS OrElse TT.ImageType = ImageTypeEnum.Video Then Continue For
					If TT.ExeID = ExeIDEnum.PDF Then Continue For

					Dim XFile As String
					XFile = Path.Combine(N.GetBaseFolder, TT.RelativeXMLFileName)
					' The image is expected beside its XML record, with the same base name and a
					' .jpg extension.
					Dim JFile As String = Path.Combine(Path.GetDirectoryName(XFile), Path.GetFileNameWithoutExtension(XFile) & ".jpg")


					Dim ThumFile As String
					ThumFile = GetThumFileName(JFile)

					' An existing thumbnail is reused as is. If one cannot be built, that image is
					' dropped from the reply instead of failing the request.
					If File.Exists(ThumFile) = False Then
						If GetThumImage(JFile, ThumFile) = False Then
							Continue For
						End If
					End If
                    Dim B() As Byte
                    Using fs As FileStream = New FileStream(ThumFile, FileMode.Open, FileAccess.Read)
                        ReDim B(fs.Length - 1)
                        Dim nSize As Long = fs.Read(B, 0, fs.Length)
                        fs.Close()
                    End Using

					Dim sb As ImageClassItem
					sb = New ImageClassItem
					sb.BASE64 = Convert.ToBase64String(B)
					Array.Clear(B, 0, B.Length - 1)
					sb.BaseJPG = JFile
					sb.BaseXML = XFile
					sb.ImageDate = TT.ImageDate
					SorceList.Add(sb)
					' Items go into both lists, but PicList is replaced below by the sorted copy
					' of SorceList.
					GA.PicList.Add(sb)
				Next
			End If
		End If

        If SorceList.Count > 0 Then
            ' Sorts by newest ImageDate first. Images sharing a date are ordered by JPEG file name
            ' descending, so the timestamp names written by setimage2 put the latest first.
            GA.PicList = (From c In SorceList Order By c.ImageDate Descending, Path.GetFileName(c.BaseJPG) Descending).ToList
        Else
            GA.PicList = New List(Of ImageClassItem)
        End If

        Return GA

	End Function

	''' <summary>
	''' Writes a JPEG thumbnail at most 200 pixels tall. Returns False on any failure, such as an
	''' unreadable or non-image source.
	''' </summary>
	Private Function GetThumImage(ByVal ImgFile As String, ByVal TargetFile As String) As Boolean

		Dim imgSource As Image = Nothing
		Dim R As Bitmap = Nothing
		Dim F As FileStream = Nothing
		Try
            F = New FileStream(ImgFile, FileMode.Open, FileAccess.Read)
            ' The stream stays open until Finally because an Image created by FromStream needs its
            ' source stream for its whole lifetime.
            imgSource = Image.FromStream(F)

			If imgSource Is Nothing Then
				Return False
			End If


			' Images under 200 pixels tall are redrawn at their original size, not enlarged.
			If imgSource.Height < 200 = True Then
				'サムネイル画像の幅(200)がオリジナルより大きい場合、小さい方に合わせて縮小率を決定
				R = New Bitmap(imgSource.Width, imgSource.Height)
                Using Ng As Graphics = Graphics.FromImage(R)
                    Ng.InterpolationMode = InterpolationMode.Bicubic
                    Ng.DrawImage(imgSource, 0, 0, R.Width, R.Height)
                End Using

            Else
				'サムネイル画像の幅に合わせて、縮小率を決定
				R = New Bitmap(CInt(200 / imgSource.Height * imgSource.Width), 200)
                Using Ng As Graphics = Graphics.FromImage(R)
                    Ng.InterpolationMode = InterpolationMode.Bicubic
                    Ng.DrawImage(imgSource, 0, 0, R.Width, R.Height)
                End Using
            End If


			imgSource.Dispose()
			imgSource = Nothing

			If R IsNot Nothing Then

                Dim tf As String = Path.GetDirectoryName(TargetFile)
                If Directory.Exists(tf) = False Then
                    ' A failure to create the Thumbnail folder is ignored here. The Save below
                    ' then throws, and the method returns False.
                    Try
                        Directory.CreateDirectory(tf)
                    Catch ex As Exception

                    End Try
                End If
                R.Save(TargetFile, Imaging.ImageFormat.Jpeg)


                R.Dispose()
                R = Nothing

            End If
			Return True
		Catch ex As Exception
			Return False
		Finally
			' This cleanup runs on every exit path. The earlier disposals set their variables to
			' Nothing, so nothing is disposed twice.
			If imgSource IsNot Nothing Then imgSource.Dispose()
			If R IsNot Nothing Then R.Dispose()
			If F IsNot Nothing Then F.Dispose()
		End Try



    End Function

    ''' <summary>
    ''' Places the thumbnail in a Thumbnail subfolder beside the image, under the same file name.
    ''' For example, X\a.jpg maps to X\Thumbnail\a.jpg.
    ''' </summary>
    Private Function GetThumFileName(ByVal fname As String) As String
        Dim P As String
        P = Path.GetDirectoryName(fname)
        Dim fn As String
        fn = Path.GetFileName(fname)

        Dim TF As String
        TF = Path.Combine(P, "Thumbnail", fn)
        Return TF
    End Function

End Class
End Namespace
