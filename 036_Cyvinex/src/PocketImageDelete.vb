' Deletes the image and XML files kept under a patient folder for one date. Each path is the
' folder from gr.GetPatientFolder plus a CP-relative name built from a prefix (POCKET, FURC or
' AL), the date as eight digits and an optional numbered suffix. Every call deletes the numbered
' POCKET, FURC and AL images. AllFlg adds the three XML/JPG groups, each with its Thumbnail and
' Thumbnail500 copies.
Imports System.IO

Public Class PocketImageDelete

    Public Shared Function Delete(ByVal gr As GlobalRegistry, ByVal KNo As String, ByVal D As Date, Optional ByVal AllFlg As Boolean = False) As Boolean
        ' The yyyyMMdd format gives year, two-digit month and two-digit day, so the fifth day of
        ' March gives names like CP\POCKET followed by the year, 0305 and _1.jpg.
        Dim fname As String = D.ToString("yyyyMMdd")
        Dim img As String = gr.GetPatientFolder(KNo)

        ' Only when AllFlg is set are the unsuffixed, _4 and _13 sets removed: the XML file, the
        ' full image and both thumbnail sizes for each. With the default False these files stay.
        If AllFlg Then
            ' 相談
            NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & ".xml"))
            NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & ".jpg"))
            NFil.FileDelete(Path.Combine(img, "CP\Thumbnail\POCKET" & fname & ".jpg"))
            NFil.FileDelete(Path.Combine(img, "CP\Thumbnail500\POCKET" & fname & ".jpg"))

            ' 診察
            NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & "_4.xml"))
            NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & "_4.jpg"))
            NFil.FileDelete(Path.Combine(img, "CP\Thumbnail\POCKET" & fname & "_4.jpg"))
            NFil.FileDelete(Path.Combine(img, "CP\Thumbnail500\POCKET" & fname & "_4.jpg"))

            ' 予防
            NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & "_13.xml"))
            NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & "_13.jpg"))
            NFil.FileDelete(Path.Combine(img, "CP\Thumbnail\POCKET" & fname & "_13.jpg"))
            NFil.FileDelete(Path.Combine(img, "CP\Thumbnail500\POCKET" & fname & "_13.jpg"))
        End If

        ' エックス線
        NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & "_1.jpg"))
        NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & "_2.jpg"))
        NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & "_3.jpg"))

        ' 歯科技工物
        NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & "_5.jpg"))
        NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & "_6.jpg"))

        ' スキャナー・デジカメ
        NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & "_7.jpg"))
        NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & "_8.jpg"))
        NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & "_9.jpg"))
        NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & "_10.jpg"))
        NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & "_11.jpg"))
        NFil.FileDelete(Path.Combine(img, "CP\POCKET" & fname & "_12.jpg"))

        ' 口腔内カメラ
        NFil.FileDelete(Path.Combine(img, "CP\FURC" & fname & "_1.jpg"))
        NFil.FileDelete(Path.Combine(img, "CP\FURC" & fname & "_2.jpg"))

        NFil.FileDelete(Path.Combine(img, "CP\FURC" & fname & "_5.jpg"))
        NFil.FileDelete(Path.Combine(img, "CP\FURC" & fname & "_6.jpg"))

        ' アナログ動画
        NFil.FileDelete(Path.Combine(img, "CP\AL" & fname & "_1.jpg"))
        NFil.FileDelete(Path.Combine(img, "CP\AL" & fname & "_2.jpg"))

        NFil.FileDelete(Path.Combine(img, "CP\AL" & fname & "_5.jpg"))
        NFil.FileDelete(Path.Combine(img, "CP\AL" & fname & "_6.jpg"))
        NFil.FileDelete(Path.Combine(img, "CP\AL" & fname & "_7.jpg"))
        NFil.FileDelete(Path.Combine(img, "CP\AL" & fname & "_8.jpg"))

        ' The result is True on every path, whatever the individual FileDelete calls did, so
        ' callers learn nothing about which files existed or were removed.
        Return True
    End Function

End Class
