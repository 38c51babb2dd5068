Imports System.IO

''' <summary>
''' The treatment plans of a patient, each in Clinical\CHIRYO_KEIKAKU plus yyyyMMdd.xml of the
''' patient folder: reading them, the tooth slots of their rows, and saving one.
''' </summary>
Public Class CKFile
    Public Shared Function FileName(gr As GlobalRegistry, KNo As String, d As Date) As String
        Return NFil.GetFullPath(gr.GetPatientFolder(KNo), "Clinical\" + "CHIRYO_KEIKAKU" + d.ToString("yyyyMMdd") + ".xml")
    End Function

    ''' <summary>Every readable plan of patient KNo, in the order of the files.</summary>
    Public Shared Function Load(gr As GlobalRegistry, KNo As String) As List(Of CKItem)
        Dim CKLst As New List(Of CKItem)
        Dim di As New DirectoryInfo(Path.Combine(gr.GetPatientFolder(KNo), "Clinical"))
        If di.Exists = True Then
            ' Loads that return Nothing are skipped, so one unreadable plan does not block the
            ' others.
            For Each fi In di.GetFiles("CHIRYO_KEIKAKU*.xml")
                Dim ch1 As CKItem = GlobalRegistry.NXmlClass.LoadXmlClass(fi.FullName, GetType(CKItem))
                If ch1 IsNot Nothing Then
                    CKLst.Add(ch1)
                End If
            Next
        End If
        Return CKLst
    End Function

    ''' <summary>Sets S(1) to S(50) of every row of the plan from the digits of its Shishiki.</summary>
    Public Shared Sub ReadShishiki(CKI As CKItem)
        Dim i As Integer = 1
        Do
            If CKI.KokuSubItem IsNot Nothing Then
                For j As Integer = 0 To CKI.KokuSubItem.Count - 1
                    ' Shishiki holds one digit per slot for slots 1 to 50, so slot i is character
                    ' i-1. A string shorter than 50 or holding a non-digit throws here, and only
                    ' the constructor's call is wrapped in Try.
                    CKI.KokuSubItem(j).S(i) = CInt(CKI.KokuSubItem(j).Shishiki.Substring(i - 1, 1))
                Next
            End If
            If CKI.CSubItem IsNot Nothing Then
                For j As Integer = 0 To CKI.CSubItem.Count - 1
                    CKI.CSubItem(j).S(i) = CInt(CKI.CSubItem(j).Shishiki.Substring(i - 1, 1))
                Next
            End If
            If CKI.PSubItem IsNot Nothing Then
                For j As Integer = 0 To CKI.PSubItem.Count - 1
                    CKI.PSubItem(j).S(i) = CInt(CKI.PSubItem(j).Shishiki.Substring(i - 1, 1))
                Next
            End If
            i += 1
        Loop Until i > 50
    End Sub

    ''' <summary>
    ''' Writes the plan under its Sakuseibi. After a date change (OldDate set) the file of the old
    ''' date is deleted once the new one is written, so a failed save leaves the plan under its
    ''' previous date.
    ''' </summary>
    Public Shared Function Save(gr As GlobalRegistry, KNo As String, CKI As CKItem, OldDate As Date) As Boolean
        If GlobalRegistry.NXmlClass.SaveXmlClass(FileName(gr, KNo, CKI.Sakuseibi), CKI, GetType(CKItem), False) Then
            If OldDate <> Nothing Then
                NFil.FileDelete(FileName(gr, KNo, OldDate))
            End If
            Return True
        End If
        Return False
    End Function
End Class
