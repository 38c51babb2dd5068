Imports System.IO

''' <summary>
''' Old Access databases made for a test, as the Jet stand-in (stubs/JetOleDb) reads them: each .mdb
''' is a DataSet XML file of its tables, with their schema.
''' </summary>
Public Module JetTables
    ''' <summary>
    ''' A table; columns are "NAME" (Integer), "NAME:s" (String), "NAME:d" (Date) or "NAME:f" (Double).
    ''' </summary>
    Public Function T(Name As String, Columns As String, ParamArray Rows As IEnumerable()) As DataTable
        Dim dt As New DataTable(Name)
        For Each c As String In Columns.Split(","c)
            Dim p As String() = c.Trim.Split(":"c)
            dt.Columns.Add(p(0), If(p.Length = 1, GetType(Integer), If(p(1) = "s", GetType(String), If(p(1) = "d", GetType(Date), GetType(Double)))))
        Next
        For Each r As IEnumerable In Rows
            dt.Rows.Add(r.Cast(Of Object).ToArray)
        Next
        Return dt
    End Function

    Public Sub Mdb(Folder As String, File As String, ParamArray Tables As DataTable())
        Using ds As New DataSet
            ds.Tables.AddRange(Tables)
            ds.WriteXml(Path.Combine(Folder, File), XmlWriteMode.WriteSchema)
        End Using
    End Sub
End Module
