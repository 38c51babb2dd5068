Imports System.Runtime.CompilerServices

''' <summary>
''' ClsPP reads a row of the record classes' *Save arrays (PlaqueSave, PocketSave, SyuketsuSave,
''' HainoSave; row n at index n) as a list item: Save.Item(n).
''' </summary>
Module SaveRows
    <Extension()>
    Public Function Item(Rows As String(), Index As Integer) As String
        Return Rows(Index)
    End Function
End Module
