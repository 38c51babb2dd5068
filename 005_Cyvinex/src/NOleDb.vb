''' <summary>
''' Wraps one OleDb connection, opened by the constructor, which records success in Status instead
''' of throwing. BeginTrans starts a transaction only if none is held; each query and fetch method
''' attaches the held one, and commit, rollback or a failed Query clears it. Fetch methods run SQL
''' text and return a first row, a table or one converted scalar; errors become Nothing or 0, no
''' rows gives Nothing, DBNull gives "" or 0, and a lone space gives "". Dispose closes an open
''' connection once; later calls do nothing.
''' </summary>
Public Class NOleDb
    Implements IDisposable

    ' Flag: Has Dispose already been called? 
    Dim disposed As Boolean = False

    Dim component As System.ComponentModel.Component

    '閉じっぱなしにしていくとコネクション数のせいかエラーがでる
    'O2S.Components.PDF4NET の問題か？
    'なので最後にちゃんと閉じる必要がある
    Private _Cn As System.Data.OleDb.OleDbConnection
    Private _Status As Boolean = False
    Private _Trans As System.Data.OleDb.OleDbTransaction

    Public ReadOnly Property Status() As Boolean
        Get
            Return _Status
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Sets the flag and, when called from Dispose, closes the connection.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)

        If Not Me.disposed Then
            If disposing Then
                CloseConnection()
            End If
            Me.disposed = True
        End If

    End Sub
    Public ReadOnly Property Connection() As System.Data.OleDb.OleDbConnection
        Get
            Return _Cn
        End Get
    End Property

    Public Function BeginTrans() As Boolean
        Try
            'トランザクションがない場合は開始する
            If _Trans Is Nothing Then
                _Trans = _Cn.BeginTransaction()
                Return True
            Else
                Return False
            End If
        Catch e As Exception
            Return False
        End Try

    End Function

    Public Function CommitTrans() As Boolean
        Try
            _Trans.Commit()
            _Trans.Dispose()
            _Trans = Nothing
            Return True
        Catch e As Exception
            Return False
        End Try
    End Function

    Public Function RollbackTrans() As Boolean
        Try
            _Trans.Rollback()
            _Trans.Dispose()
            _Trans = Nothing
            Return True
        Catch e As Exception
            Return False
        End Try
    End Function

    Public Sub New(ByVal ConString As String)

        Me._Cn = New System.Data.OleDb.OleDbConnection(ConString)

        Try
            Me._Cn.Open()
            _Status = True
        Catch ex As Exception
            _Status = False
        End Try

    End Sub

    Public Function Query(ByVal sSql As String) As Boolean
        Try
            Dim cmd As New System.Data.OleDb.OleDbCommand(sSql, Me._Cn)
            If Me._Trans IsNot Nothing Then
                cmd.Transaction = _Trans
            End If
            'Sql実行
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            If Me._Trans IsNot Nothing Then
                _Trans.Rollback()
                _Trans.Dispose()
                _Trans = Nothing
            End If
            '面倒なのできたない作法だけどエラーは握りつぶす
            Return False
        End Try
    End Function

    Public Function GetDataRow(ByVal sSql As String) As DataRow
        Try
            Dim cmd As New System.Data.OleDb.OleDbCommand(sSql, Me._Cn)
            If _Trans IsNot Nothing Then
                cmd.Transaction = _Trans
            End If
            Dim adp As New System.Data.OleDb.OleDbDataAdapter(cmd)
            Dim da As New DataTable
            adp.Fill(da)
            adp.Dispose()
            cmd.Dispose()
            If da.Rows.Count = 0 Then
                Return Nothing
            End If
            Return da.Rows(0)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Function GetDataTable(ByVal sSql As String) As DataTable
        Try
            Dim cmd As New System.Data.OleDb.OleDbCommand(sSql, Me._Cn)
            If _Trans IsNot Nothing Then
                cmd.Transaction = _Trans
            End If
            Dim adp As New System.Data.OleDb.OleDbDataAdapter(cmd)
            Dim da As New DataTable
            adp.Fill(da)
            adp.Dispose()
            cmd.Dispose()
            If da.Rows.Count = 0 Then
                Return Nothing
            End If
            Return da
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetDataString(ByVal sSql As String) As String

        Try

            Dim cmd As New System.Data.OleDb.OleDbCommand(sSql, Me._Cn)
            If _Trans IsNot Nothing Then
                cmd.Transaction = _Trans
            End If
            Dim Retval As Object = cmd.ExecuteScalar
            If TypeOf Retval Is DBNull Then
                Return ""
            End If
            If TypeOf Retval Is String AndAlso CStr(Retval) = " " Then
                Return ""
            End If
            Return CType(Retval, String)
        Catch ex As Exception
            '面倒なのできたない作法だけどエラーは握りつぶす
            Return Nothing
        End Try

    End Function

    Public Function GetDataLong(ByVal sSql As String) As Long
        Try
            Dim cmd As New System.Data.OleDb.OleDbCommand(sSql, Me._Cn)
            If _Trans IsNot Nothing Then
                cmd.Transaction = _Trans
            End If
            Dim Retval As Object = cmd.ExecuteScalar
            If TypeOf Retval Is DBNull Then
                Return 0
            End If
            Return Long.Parse(CType(Retval, String))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function GetDataInteger(ByVal sSql As String) As Integer

        Try
            Dim cmd As New System.Data.OleDb.OleDbCommand(sSql, Me._Cn)
            If _Trans IsNot Nothing Then
                cmd.Transaction = _Trans
            End If
            Dim Retval As Object = cmd.ExecuteScalar
            If TypeOf Retval Is DBNull Then
                Return 0
            End If
            Return Convert.ToInt32(Retval)
        Catch ex As Exception
            Return 0
        End Try

    End Function

    Public Function GetDataSingle(ByVal sSql As String) As Single
        Try
            Dim cmd As New System.Data.OleDb.OleDbCommand(sSql, Me._Cn)
            If _Trans IsNot Nothing Then
                cmd.Transaction = _Trans
            End If
            Dim Retval As Object = cmd.ExecuteScalar
            If TypeOf Retval Is DBNull Then
                Return 0
            End If
            Return Single.Parse(CType(Retval, String))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function GetDataDouble(ByVal sSql As String) As Double
        Try
            Dim cmd As New System.Data.OleDb.OleDbCommand(sSql, Me._Cn)
            If _Trans IsNot Nothing Then
                cmd.Transaction = _Trans
            End If
            Dim Retval As Object = cmd.ExecuteScalar
            If TypeOf Retval Is DBNull Then
                Return 0
            End If
            Return CType(Retval, Double)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Sub CloseConnection()
        If Me._Cn.State = ConnectionState.Open Then
            Me._Cn.Close()
        End If
    End Sub

End Class
