' Stand-in for the Jet 4.0 OLE DB provider ("provider=microsoft.jet.oledb.4.0") through which
' NOleDb reads the old system's Access .mdb files: Linux has no Jet, and Mono's System.Data.OleDb
' does not work. The classes carry the names NOleDb uses and sit in its namespace Cyvinex, so its
' OleDbConnection, OleDbCommand, OleDbDataAdapter and OleDbTransaction are these ones.
' The "data source" file holds the database's tables as an ADO.NET DataSet XML file (one element
' per row, named after its table, best with the inline schema that DataSet.WriteXml writes), made
' for the run from the Access tables. Only reading is stood in for: SELECT <*|COUNT(*)|columns>
' FROM <table> [WHERE <condition>] [ORDER BY <columns>], the condition and order given to a
' DataView. The database password of the connection string is not checked.
Imports System.Data
Imports System.Text.RegularExpressions

Public Class OleDbConnection
    Implements IDisposable

    Private ReadOnly File As String
    Friend ReadOnly Tables As New DataSet

    Public Property State As ConnectionState = ConnectionState.Closed

    Public Sub New(ConString As String)
        File = Regex.Match(ConString, "data source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim
    End Sub

    ''' <summary>
    ''' Reads all tables of the file; a missing or unreadable file throws, as Jet does.
    ''' </summary>
    Public Sub Open()
        Tables.ReadXml(File)
        State = ConnectionState.Open
    End Sub

    Public Function BeginTransaction() As OleDbTransaction
        Return New OleDbTransaction
    End Function

    Public Sub Close()
        State = ConnectionState.Closed
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub
End Class

''' <summary>
''' The tables are only read, so there is nothing to commit or roll back.
''' </summary>
Public Class OleDbTransaction
    Implements IDisposable

    Public Sub Commit()
    End Sub

    Public Sub Rollback()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class OleDbCommand
    Implements IDisposable

    Private Shared ReadOnly SelectSql As New Regex("^\s*SELECT\s+(?<cols>.+?)\s+FROM\s+(?<table>\w+)(\s+WHERE\s+(?<where>.+?))?(\s+ORDER\s+BY\s+(?<order>.+?))?\s*$",
                                                   RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private ReadOnly Sql As String
    Private ReadOnly Connection As OleDbConnection

    Public Property Transaction As OleDbTransaction

    Public Sub New(Sql As String, Connection As OleDbConnection)
        Me.Sql = Sql
        Me.Connection = Connection
    End Sub

    ''' <summary>
    ''' The rows that the SELECT picks, in its order, as a table of the selected columns.
    ''' </summary>
    Friend Function Execute() As DataTable
        Dim m As Match = SelectSql.Match(Sql)
        If Not m.Success Then Throw New NotSupportedException("Only SELECT is read from the old data: " & Sql)
        If Connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("The connection is not open.")
        Dim Table As DataTable = Connection.Tables.Tables(m.Groups("table").Value)
        If Table Is Nothing Then Throw New ArgumentException("No table " & m.Groups("table").Value & " in the database.")
        Dim Rows As New DataView(Table, m.Groups("where").Value, m.Groups("order").Value, DataViewRowState.CurrentRows)
        Dim Cols As String = m.Groups("cols").Value.Trim
        If Cols = "*" Then Return Rows.ToTable()
        If Cols.ToUpperInvariant.Replace(" ", "") = "COUNT(*)" Then
            Dim Count As New DataTable
            Count.Columns.Add("Expr1000", GetType(Integer))
            Count.Rows.Add(Rows.Count)
            Return Count
        End If
        Return Rows.ToTable(False, Cols.Split(","c).Select(Function(c) c.Trim).ToArray)
    End Function

    ''' <summary>
    ''' The first column of the first row, Nothing when no row is picked.
    ''' </summary>
    Public Function ExecuteScalar() As Object
        Dim t As DataTable = Execute()
        If t.Rows.Count = 0 Then Return Nothing
        Return t.Rows(0)(0)
    End Function

    Public Function ExecuteNonQuery() As Integer
        Throw New NotSupportedException("The old data is only read: " & Sql)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class OleDbDataAdapter
    Implements IDisposable

    Private ReadOnly Command As OleDbCommand

    Public Sub New(Command As OleDbCommand)
        Me.Command = Command
    End Sub

    Public Function Fill(Table As DataTable) As Integer
        Using Reader As DataTableReader = Command.Execute().CreateDataReader
            Table.Load(Reader)
        End Using
        Return Table.Rows.Count
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
