' Wraps one OleDbConnection, opened in the constructor, plus at most one transaction that every
' command built here joins while it is open. Callers check Status after construction, then run
' Query for statements and the GetData methods for a row, a table or a single value. BeginTrans,
' CommitTrans and RollbackTrans bracket this work, and a failed Query rolls back and drops the
' transaction itself. The query and transaction methods never throw: each catches the error,
' prints it to the debug output and returns False, Nothing or zero. Dispose releases any open
' transaction and then the connection.
Imports System.Data.OleDb


Public Class NOleDb
    Implements IDisposable

    ''' <summary>
    ''' Set after the first Dispose, so any later Dispose call returns at once.
    ''' </summary>
    Private disposed As Boolean = False
    Private component As System.ComponentModel.Component

    Private _Cn As OleDbConnection
    ''' <summary>
    ''' True only when Open succeeded in the constructor. Neither CloseConnection nor Dispose
    ''' changes it.
    ''' </summary>
    Private _Status As Boolean = False
    ''' <summary>
    ''' Nothing when no transaction is open. CommitTrans, RollbackTrans and a failing Query set it
    ''' back to Nothing, which lets BeginTrans start a new one.
    ''' </summary>
    Private _Trans As OleDbTransaction

#Region "   Interface"
    ''' <summary>
    ''' DBの使用可否
    ''' </summary>
    Public ReadOnly Property Status() As Boolean
        Get
            Return _Status
        End Get
    End Property


    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' この型のファイナライザを呼び出さないようにする
        GC.SuppressFinalize(Me)
    End Sub

    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        ' まだ破棄されていない場合のみ実行
        If disposed Then Return

        ' Disposeメソッドにより、明示的な解放呼び出しであればfalseになる
        If (disposing) Then
            'マネージリソースの解放
            If Not _Trans Is Nothing Then
                ' Disposing an uncommitted transaction rolls its work back before the connection
                ' goes away.
                _Trans.Dispose()
                _Trans = Nothing
            End If
            _Cn.Dispose()
        End If
        'アンマネージリソースの解放

        disposed = True
    End Sub
#End Region

    ''' <summary>
    ''' OleDbConnectionの参照
    ''' </summary>
    Public ReadOnly Property Connection() As OleDbConnection
        Get
            ' Gives out the raw connection. A command that a caller builds on it is not given the
            ' open transaction unless the caller sets it.
            Return _Cn
        End Get
    End Property

    Public Function BeginTrans() As Boolean
        Try
            ' Only one transaction at a time: a second call while one is open returns False and
            ' leaves the current one alone.
            If _Trans Is Nothing Then
                _Trans = _Cn.BeginTransaction
                BeginTrans = True
            Else
                BeginTrans = False
            End If
        Catch ex As Exception
            ' Reached, for example, when the connection never opened. _Trans stays Nothing, so a
            ' later BeginTrans can try again.
            Debug.Print(ex.Message.ToString)
            BeginTrans = False
        End Try
    End Function


    Public Function CommitTrans() As Boolean
        Try
            ' With no open transaction _Trans is Nothing and this line throws. The error is caught
            ' below, so CommitTrans returns False.
            _Trans.Commit()
            _Trans.Dispose()
            _Trans = Nothing
            CommitTrans = True
        Catch ex As Exception
            Debug.Print(ex.Message.ToString)
            CommitTrans = False
        End Try
    End Function


    Public Function RollbackTrans() As Boolean
        Try
            ' As in CommitTrans, calling this without an open transaction returns False.
            _Trans.Rollback()
            _Trans.Dispose()
            _Trans = Nothing
            RollbackTrans = True
        Catch ex As Exception
            Debug.Print(ex.Message.ToString)
            RollbackTrans = False
        End Try
    End Function

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="ConString">OleDbConnectionの接続文字列</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ConString As String)
        '接続文字列でOleDbConnectionオブジェクトを作成する
        _Cn = New OleDbConnection(ConString)

        ' A failed Open is swallowed, so the object is still built. Callers must read Status
        ' before running queries, or every method will return its failure value.
        Try
            'データーベースを開く
            _Cn.Open()
            _Status = True
        Catch ex As Exception
            _Status = False
        End Try

    End Sub

    ''' <summary>
    ''' 汎用クエリプロシージャー
    ''' </summary>
    ''' <param name="sSql">実行するSQL文</param>
    ''' <returns>成功=TRUE,失敗=FALSE</returns>
    ''' <remarks>失敗した場合トランザクションをロールバックしFALSEを返す</remarks>
    Public Function Query(ByVal sSql As String) As Boolean
        Try
            Dim Cmd As New OleDbCommand(sSql, _Cn)

            ' OleDb refuses to run a command on a connection with a pending transaction unless the
            ' command carries that transaction.
            If Not _Trans Is Nothing Then Cmd.Transaction = _Trans
            Cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            ' Any failure ends the whole open transaction, which undoes the earlier statements in
            ' it as well. The caller must call BeginTrans again, and a CommitTrans before that
            ' returns False.
            If Not _Trans Is Nothing Then
                _Trans.Rollback()
                _Trans.Dispose()
                _Trans = Nothing
            End If
            Debug.Print(ex.Message.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' DataRowを返します(Fillの必要なし)
    ''' </summary>
    ''' <param name="sSql">実行するSQL文</param>
    ''' <returns>成功=DataRow,失敗=Nothing</returns>
    ''' <remarks>
    ''' 該当レコードがない場合戻り値はNothingとなる
    ''' </remarks>
    Public Function GetDataRow(ByVal sSql As String) As DataRow
        Dim tbl As DataTable

        Try
            Dim Cmd As New OleDbCommand(sSql, _Cn)
            If Not _Trans Is Nothing Then Cmd.Transaction = _Trans
            Dim da As New OleDbDataAdapter(Cmd)
            tbl = New DataTable
            da.Fill(tbl)
            da.Dispose()
            Cmd.Dispose()

            ' Fill loads every row but only the first is returned. No rows and an error both give
            ' Nothing, so callers cannot tell the two apart.
            If tbl.Rows.Count = 0 Then Return Nothing

            Return tbl.Rows(0)
        Catch ex As Exception
            Debug.Print(ex.Message.ToString)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' DataTableを返します(Fillの必要なし)
    ''' </summary>
    ''' <param name="sSql">実行するSQL文</param>
    ''' <returns>成功=DataTable,失敗=Nothing</returns>
    ''' <remarks>
    ''' 該当レコードがない場合戻り値はNothingとなる
    ''' </remarks>
    Public Function GetDataTable(ByVal sSql As String) As DataTable
        Dim tbl As DataTable

        Try
            Dim Cmd As New OleDbCommand(sSql, _Cn)
            If Not _Trans Is Nothing Then Cmd.Transaction = _Trans
            Dim da As New OleDbDataAdapter(Cmd)
            tbl = New DataTable
            da.Fill(tbl)
            da.Dispose()
            Cmd.Dispose()

            ' An empty result gives Nothing, not an empty table, so callers must test for Nothing
            ' rather than Rows.Count.
            If tbl.Rows.Count = 0 Then Return Nothing

            Return tbl
        Catch ex As Exception
            Debug.Print(ex.Message.ToString)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Stringオブジェクトの戻り値を返します
    ''' </summary>
    ''' <param name="sSql">実行するSQL文</param>
    ''' <returns>成功=String,失敗=Nothing</returns>
    ''' <remarks>該当レコードがない場合戻り値はNothingとなる</remarks>
    Public Function GetDataString(ByVal sSql As String) As String
        Dim Val As Object

        Try
            Dim Cmd As New OleDbCommand(sSql, _Cn)
            If Not _Trans Is Nothing Then Cmd.Transaction = _Trans
            Val = Cmd.ExecuteScalar()

            ' A DBNull and a string holding one space both come back as the empty string.
            If TypeOf Val Is DBNull Then
                Return ""
            End If
            If TypeOf Val Is String AndAlso CStr(Val) = " " Then
                Return ""
            End If
            ' With no row ExecuteScalar returns Nothing, and that converts to Nothing here. A
            ' non-string value is converted, so a number 42 becomes "42".
            Return CType(Val, String)
        Catch ex As Exception
            Debug.Print(ex.Message.ToString)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Longオブジェクトの戻り値を返します
    ''' </summary>
    ''' <param name="sSql">実行するSQL文</param>
    ''' <returns>成功=Long,失敗=0</returns>
    ''' <remarks>該当レコードがない場合戻り値は0となる</remarks>
    Public Function GetDataLong(ByVal sSql As String) As Long
        Dim Val As Object

        Try
            Dim Cmd As New OleDbCommand(sSql, _Cn)
            If Not _Trans Is Nothing Then Cmd.Transaction = _Trans
            Val = Cmd.ExecuteScalar()

            If TypeOf Val Is DBNull Then
                Return 0
            Else
                ' The value goes through text: an integer 12 becomes "12" and then 12. A value of
                ' 12.5 fails to parse, and no row gives Nothing; both return 0 through the catch.
                Return Long.Parse(CType(Val, String))
            End If
        Catch ex As Exception
            Debug.Print(ex.Message.ToString)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Integerオブジェクトの戻り値を返します
    ''' </summary>
    ''' <param name="sSql">実行するSQL文</param>
    ''' <returns>成功=Integer,失敗=0</returns>
    ''' <remarks>該当レコードがない場合戻り値は0となる</remarks>
    Public Function GetDataInteger(ByVal sSql As String) As Integer
        Dim Val As Object

        Try
            Dim Cmd As New OleDbCommand(sSql, _Cn)
            If Not _Trans Is Nothing Then Cmd.Transaction = _Trans
            Val = Cmd.ExecuteScalar()

            If TypeOf Val Is DBNull Then
                Return 0
            Else
                ' Convert.ToInt32 rounds half to even, so 2.5 gives 2 and 3.5 gives 4. When there
                ' is no row, Nothing gives 0.
                Return Convert.ToInt32(Val)
            End If
        Catch ex As Exception
            Debug.Print(ex.Message.ToString)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Singleオブジェクトの戻り値を返します
    ''' </summary>
    ''' <param name="sSql">実行するSQL文</param>
    ''' <returns>成功=Single,失敗=0</returns>
    ''' <remarks>該当レコードがない場合戻り値は0.0!となる</remarks>
    Public Function GetDataSingle(ByVal sSql As String) As Single
        Dim Val As Object

        Try
            Dim Cmd As New OleDbCommand(sSql, _Cn)
            If Not _Trans Is Nothing Then Cmd.Transaction = _Trans
            Val = Cmd.ExecuteScalar()

            If TypeOf Val Is DBNull Then
                Return 0.0!
            Else
                ' Parsing uses the current culture, so the decimal separator in the text must
                ' match it. A failed parse or no row returns 0.0.
                Return Single.Parse(CType(Val, String))
            End If
        Catch ex As Exception
            Debug.Print(ex.Message.ToString)
            Return 0.0!
        End Try
    End Function

    ''' <summary>
    ''' Doubleオブジェクトの戻り値を返します
    ''' </summary>
    ''' <param name="sSql">実行するSQL文</param>
    ''' <returns>成功=Double,失敗=0</returns>
    ''' <remarks>該当レコードがない場合戻り値は0となる</remarks>
    Public Function GetDataDouble(ByVal sSql As String) As Double
        Dim Val As Object

        Try
            Dim Cmd As New OleDbCommand(sSql, _Cn)
            If Not _Trans Is Nothing Then Cmd.Transaction = _Trans
            Val = Cmd.ExecuteScalar()

            If TypeOf Val Is DBNull Then
                Return 0
            Else
                ' When there is no row, Nothing converts to 0.
                Return CType(Val, Double)
            End If
        Catch ex As Exception
            Debug.Print(ex.Message.ToString)
            Return 0
        End Try
    End Function


    Public Sub CloseConnection()
        ' Status is not reset and nothing here reopens the connection, so later queries return
        ' their failure values.
        If _Cn.State = ConnectionState.Open Then
            _Cn.Close()
        End If
    End Sub

End Class
