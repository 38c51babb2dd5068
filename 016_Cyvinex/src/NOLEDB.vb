' Wraps one OLE DB connection that is opened at construction and shared by every query helper,
' plus an optional single transaction that each command joins while it is open. Query runs
' statements, and the GetData helpers return a first row, a whole table or a typed scalar. All of
' them swallow exceptions and report failure through False, Nothing or a zero default.
' Transactions run BeginTrans, then Query or reads, then CommitTrans or RollbackTrans, and a
' failed Query rolls back and drops the transaction itself.
Imports System
Imports System.Data.OleDb
Imports System.Data.Common

Public Class NOleDb
    Implements IDisposable
    Private disposed As Boolean = False
    Private component As System.ComponentModel.Component
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Only the connection is released here, and the disposed flag makes any further call do
    ''' nothing.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing AndAlso Not _Cn Is Nothing Then _Cn.Dispose()
            disposed = True
        End If
    End Sub

    Private _Cn As OleDbConnection
    Private _Status As Boolean = False
    Private _Trans As OleDbTransaction
    ''' <summary>
    ''' A failure to open is swallowed and leaves the connection closed, so the caller must check
    ''' Status before issuing any queries.
    ''' </summary>
    Public Sub New(ByVal ConString As String)
        _Cn = New OleDbConnection(ConString)
        Try
            _Cn.Open()
            _Status = True
        Catch ex As Exception
            _Status = False
        End Try

    End Sub 'Constructor
    ''' <summary>
    ''' Returns False on any error, and if a transaction is open it is first rolled back and
    ''' cleared, so every earlier statement in it is undone and a later CommitTrans returns False.
    ''' </summary>
    Public Function Query(ByVal sSql As String) As Boolean
        Try
            Dim comm As New OleDbCommand(sSql, _Cn)
            If Not _Trans Is Nothing Then
                comm.Transaction = _Trans
            End If
            comm.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            If Not _Trans Is Nothing Then
                _Trans.Rollback()
                _Trans.Dispose()
                _Trans = Nothing
            End If
            Return False
        End Try
    End Function
    Public ReadOnly Property Status() As Boolean
        Get
            Return _Status
        End Get
    End Property
    ''' <summary>
    ''' Only the first row of the result is returned, and an empty result and an error both give
    ''' Nothing, so callers cannot tell them apart.
    ''' </summary>
    Public Function GetDataRow(ByVal sSql As String) As DataRow
        Try
            Dim comm As New OleDbCommand(sSql, _Cn)
            If Not _Trans Is Nothing Then
                comm.Transaction = _Trans
            End If
            Dim da As New OleDbDataAdapter(comm)
            Dim dt As New DataTable
            da.Fill(dt)
            da.Dispose()
            comm.Dispose()
            If dt.Rows.Count = 0 Then
                Return Nothing
            Else
                Return dt.Rows(0)
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetDataTable(ByVal sSql As String) As DataTable
        Try
            Dim comm As New OleDbCommand(sSql, _Cn)
            If Not _Trans Is Nothing Then
                comm.Transaction = _Trans
            End If
            Dim da As New OleDbDataAdapter(comm)
            Dim dt As New DataTable
            da.Fill(dt)
            da.Dispose()
            comm.Dispose()
            ' An empty result returns Nothing rather than an empty table, so callers must check
            ' for Nothing before reading Rows.
            If dt.Rows.Count = 0 Then
                Return Nothing
            Else
                Return dt
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' DBNull and a single space both give an empty string, while an error gives Nothing. When the
    ''' query returns no rows, ExecuteScalar yields Nothing and CStr turns that into an empty string
    ''' as well.
    ''' </summary>
    Public Function GetDataString(ByVal sSql As String) As String
        Try
            Dim comm As New OleDbCommand(sSql, _Cn)
            If Not _Trans Is Nothing Then
                comm.Transaction = _Trans
            End If
            Dim data = comm.ExecuteScalar()
            If TypeOf data Is DBNull Then
                Return ""
            Else
                If CStr(data) = " " Then
                    Return ""
                End If
                Return CStr(data)
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Function GetDataLong(ByVal sSql As String) As Long
        Try
            Dim comm As New OleDbCommand(sSql, _Cn)
            If Not _Trans Is Nothing Then
                comm.Transaction = _Trans
            End If
            Dim data = comm.ExecuteScalar()
            If TypeOf data Is DBNull Then
                Return 0
            Else
                Return Long.Parse(data)
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Function GetDataInteger(ByVal sSql As String) As Integer
        Try
            Dim comm As New OleDbCommand(sSql, _Cn)
            If Not _Trans Is Nothing Then
                comm.Transaction = _Trans
            End If
            Dim data = comm.ExecuteScalar()
            If TypeOf data Is DBNull Then
                Return 0
            Else
                ' Convert.ToInt32 returns 0 when ExecuteScalar gives Nothing for an empty result,
                ' and it rounds fractions to the nearest even number, so 7.5 becomes 8.
                Return Convert.ToInt32(data)
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Function GetDataSingle(ByVal sSql As String) As Single
        Try
            Dim comm As New OleDbCommand(sSql, _Cn)
            If Not _Trans Is Nothing Then
                comm.Transaction = _Trans
            End If
            Dim data = comm.ExecuteScalar()
            If TypeOf data Is DBNull Then
                Return 0
            Else
                ' Single.Parse converts the value through its string form, so that text must be a
                ' valid number in the current culture, or the method returns 0.
                Return Single.Parse(data)
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Function GetDataDouble(ByVal sSql As String) As Double
        Try
            Dim comm As New OleDbCommand(sSql, _Cn)
            If Not _Trans Is Nothing Then
                comm.Transaction = _Trans
            End If
            Dim data = comm.ExecuteScalar()
            If TypeOf data Is DBNull Then
                Return 0
            Else
                Return CDbl(data)
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Only one transaction can be open at a time: a second call while one is open returns False
    ''' and leaves the first one untouched.
    ''' </summary>
    Public Function BeginTrans() As Boolean
        Try
            If _Trans Is Nothing Then
                _Trans = _Cn.BeginTransaction()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function CommitTrans() As Boolean
        Try
            ' With no open transaction _Trans is Nothing, so this call throws, the exception is
            ' caught and the method returns False.
            _Trans.Commit()
            _Trans.Dispose()
            _Trans = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function RollbackTrans() As Boolean
        Try
            _Trans.Rollback()
            _Trans.Dispose()
            _Trans = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public ReadOnly Property Connection() As OleDbConnection
        Get
            Return _Cn
        End Get
    End Property
    ''' <summary>
    ''' Closes the connection without disposing it, so the object can still be disposed later, and
    ''' no method here reopens it.
    ''' </summary>
    Public Sub CloseConnection()
        If _Cn.State = ConnectionState.Open Then
            _Cn.Close()
        End If
    End Sub
End Class
