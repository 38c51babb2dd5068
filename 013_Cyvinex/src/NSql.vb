' Wraps one SQL Server connection and runs SQL through it in two ways: passing a SQL string
' straight to Query or a GetData* method, or preparing a command with PrePareQuery or
' PrePareStoredProcedure, adding parameters with AddParm, and then calling a parameterless Query,
' GetData*, GetDataClass or ExecuteStoredProcedure. Every public call first clears IsError and
' LastError, and on failure it sets them and returns False, Nothing, "" or 0 rather than throwing,
' so callers must check IsError. The connection, the current command (Cmd) and an optional single
' transaction are shared by all calls, and each new command is enlisted in the open transaction.
' ReConnectMode lets the string-based and prepare methods reopen a closed connection before they
' run.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Runtime.CompilerServices

Public Class NSql
    Implements IDisposable

    ''' <summary>
    ''' The connection every command runs on. Connect replaces it with a new SqlConnection each time
    ''' it is called, including from ReConnectCheck.
    ''' </summary>
    Private _Cn As SqlConnection
    ''' <summary>
    ''' True only when the most recent Connect opened the connection. A failed Connect sets it back
    ''' to False.
    ''' </summary>
    Private _Status As Boolean = False
    Private _ConString As ConString
    ''' <summary>
    ''' Kept after construction so that ReConnectCheck can rebuild the connection with the same
    ''' settings.
    ''' </summary>
    Private _ConnectionString As String
    ''' <summary>
    ''' At most one transaction at a time. BeginTrans refuses a second one. Any command built while
    ''' this is set is enlisted in it. It is cleared by CommitTrans, RollbackTrans and DropTrans.
    ''' </summary>
    Private _Trans As SqlTransaction

    ''' <summary>
    ''' When False, ReConnectCheck returns True at once and commands run on the connection in
    ''' whatever state it is in.
    ''' </summary>
    Property ReConnectMode As Boolean = False

    Property LastError As String = ""
    ''' <summary>
    ''' The current command. The PrePare* methods, AddParm and the parameterless executors use it,
    ''' and the SQL-string methods overwrite it as well.
    ''' </summary>
    Property Cmd As SqlCommand
    Property IsError As Boolean = False

    ''' <summary>
    ''' Returns the error flag, not the connection state: True means the last call failed. Status is
    ''' the property that reports whether the connection opened.
    ''' </summary>
    Public ReadOnly Property SqlStatus As Boolean
        Get
            Return _IsError
        End Get
    End Property

    Public ReadOnly Property Trans As SqlTransaction
        Get
            Return _Trans
        End Get
    End Property

    Public ReadOnly Property Status As Boolean
        Get
            Return _Status
        End Get
    End Property

    Public ReadOnly Property Connection As SqlConnection
        Get
            Return _Cn
        End Get
    End Property

    ''' <summary>
    ''' Connection settings for the second constructor. When SSID is True, User and Password are
    ''' ignored and Windows integrated security is used.
    ''' </summary>
    Public Structure ConString
        Public Server As String
        Public User As String
        Public Database As String
        Public Password As String
        Public SSID As Boolean
    End Structure

    ''' <summary>
    ''' The constructor does not throw when the connection cannot be opened. Check Status or IsError
    ''' and LastError afterwards.
    ''' </summary>
    Public Sub New(ConnectionString As String)
        ErrorClear()
        _ConnectionString = ConnectionString
        Connect()
    End Sub

    Public Sub New(Cs As ConString)
        ErrorClear()
        If Cs.SSID = False Then
            ' For example, Server "srv", Database "db", User "u" and Password "p" give "data
            ' source=srv;database=db;uid=u;pwd=p;".
            _ConnectionString = "data source=" & Cs.Server & ";database=" & Cs.Database & ";uid=" & Cs.User & ";pwd=" & Cs.Password & ";"
        Else
            _ConnectionString = "data source=" & Cs.Server & ";database=" & Cs.Database & ";Integrated Security = SSPI;"
        End If
        Connect()
    End Sub

    ''' <summary>
    ''' Opens a fresh connection from _ConnectionString. On success it clears any earlier error; on
    ''' failure it records the message and leaves Status False instead of throwing.
    ''' </summary>
    Private Sub Connect()
        _Cn = New SqlConnection
        Try
            _Cn.ConnectionString = _ConnectionString
            _Cn.Open()
            ErrorClear()
            _Status = True
        Catch ex As Exception
            _LastError = ex.Message.ToString()
            _IsError = True
            _Status = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when a command may be built on the connection. Callers turn False into a
    ''' "reconnect failed" exception inside their own Try, so a False result becomes an ordinary
    ''' failed call.
    ''' </summary>
    Private Function ReConnectCheck() As Boolean
        If _ReConnectMode = False Then Return True

        Select Case _Cn.State
            Case ConnectionState.Open
                Return True
            Case ConnectionState.Closed
                ' A new connection cannot continue a transaction that was begun on the old one.
                ' The exception is caught by the calling method and reported through IsError and
                ' LastError.
                If _Trans IsNot Nothing Then
                    Throw New Exception()
                End If
                Connect()
                ' Connect reports success only through _Status, so that flag is read right after
                ' the call.
                If _Status = True Then Return True
                Return False
            ' A connection that is still opening is treated as usable and is not replaced.
            Case ConnectionState.Connecting
                Return True
            ' Any other state, such as Broken, is not repaired here. The caller fails with the
            ' reconnect message.
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Closes the connection but keeps the object. With ReConnectMode on, the next string or
    ''' prepare call finds it Closed and opens a new one.
    ''' </summary>
    Public Sub CloseConnection()
        If _Cn.State = ConnectionState.Open Then _Cn.Close()
    End Sub

    ''' <summary>
    ''' Called at the start of nearly every public method so that IsError and LastError describe
    ''' only the latest call.
    ''' </summary>
    Private Sub ErrorClear()
        _IsError = False
        LastError = ""
    End Sub

    ''' <summary>
    ''' Adds a date or time parameter to the prepared command. It returns False, with the
    ''' "PrepareQuery first" message, when no command has been prepared.
    ''' </summary>
    Public Function AddParm(ParamString As String, Value As Date, Optional SqlType As DateSqlType = DateSqlType.SqlDateTime) As Boolean
        ErrorClear()
        If _Cmd Is Nothing Then
            _IsError = True
            _LastError = "PrepareQueryを先に行ってください"
            Return False
        End If
        ' Stored-procedure parameter names are used exactly as given. For text commands "@" is put
        ' in front, so a caller passes "Id" for a query that refers to @Id.
        If _Cmd.CommandType = CommandType.StoredProcedure Then
            '20120320追加
            If Value = Nothing Then
                _Cmd.Parameters.Add(ParamString, SqlType).Value = DBNull.Value
            Else
                _Cmd.Parameters.Add(ParamString, SqlType).Value = Value
            End If
        Else
            '20120320追加
            If Value = Nothing Then
                _Cmd.Parameters.Add("@" & ParamString, SqlType).Value = DBNull.Value
            Else
                _Cmd.Parameters.Add("@" & ParamString, SqlType).Value = Value
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' The numeric overloads follow the same prepare check and "@" rule as the others, but they
    ''' have no NULL mapping: 0 is sent as 0. SqlType is converted to SqlDbType through the enum
    ''' values below.
    ''' </summary>
    Public Function AddParm(ParamString As String, Value As Integer, SqlType As NumSqlType) As Boolean
        ErrorClear()
        If _Cmd Is Nothing Then
            _IsError = True
            _LastError = "PrepareQueryを先に行ってください"
            Return False
        End If
        If _Cmd.CommandType = CommandType.StoredProcedure Then
            _Cmd.Parameters.Add(ParamString, SqlType).Value = Value
        Else
            _Cmd.Parameters.Add("@" & ParamString, SqlType).Value = Value
        End If
        Return True

    End Function

    ''' <summary>
    ''' Long overload. It behaves exactly like the Integer overload, including the "@" prefix for
    ''' text commands.
    ''' </summary>
    Public Function AddParm(ParamString As String, Value As Long, SqlType As NumSqlType) As Boolean
        ErrorClear()
        If _Cmd Is Nothing Then
            _IsError = True
            _LastError = "PrepareQueryを先に行ってください"
            Return False
        End If
        If _Cmd.CommandType = CommandType.StoredProcedure Then
            _Cmd.Parameters.Add(ParamString, SqlType).Value = Value
        Else
            _Cmd.Parameters.Add("@" & ParamString, SqlType).Value = Value
        End If
        Return True

    End Function

    Public Function AddParm(ParamString As String, Value As Single, SqlType As NumSqlType) As Boolean
        ErrorClear()
        If _Cmd Is Nothing Then
            _IsError = True
            _LastError = "PrepareQueryを先に行ってください"
            Return False
        End If
        If _Cmd.CommandType = CommandType.StoredProcedure Then
            _Cmd.Parameters.Add(ParamString, SqlType).Value = Value
        Else
            _Cmd.Parameters.Add("@" & ParamString, SqlType).Value = Value
        End If
        Return True

    End Function

    Public Function AddParm(ParamString As String, Value As Double, SqlType As NumSqlType) As Boolean
        ErrorClear()
        If _Cmd Is Nothing Then
            _IsError = True
            _LastError = "PrepareQueryを先に行ってください"
            Return False
        End If
        If _Cmd.CommandType = CommandType.StoredProcedure Then
            _Cmd.Parameters.Add(ParamString, SqlType).Value = Value
        Else
            _Cmd.Parameters.Add("@" & ParamString, SqlType).Value = Value
        End If
        Return True

    End Function

    ''' <summary>
    ''' Decimal overload. Only the SqlDbType is set here; the parameter's precision and scale are
    ''' not set.
    ''' </summary>
    Public Function AddParm(ParamString As String, Value As Decimal, SqlType As NumSqlType) As Boolean
        ErrorClear()
        If _Cmd Is Nothing Then
            _IsError = True
            _LastError = "PrepareQueryを先に行ってください"
            Return False
        End If
        If _Cmd.CommandType = CommandType.StoredProcedure Then
            _Cmd.Parameters.Add(ParamString, SqlType).Value = Value
        Else
            _Cmd.Parameters.Add("@" & ParamString, SqlType).Value = Value
        End If
        Return True

    End Function

    ''' <summary>
    ''' The members of these three enums reuse the SqlDbType numbers, so a value passes straight to
    ''' Parameters.Add as the matching SqlDbType. Each overload of AddParm accepts only the types
    ''' listed for its kind of value.
    ''' </summary>
    Public Enum StrSqlType
        SqlChar = SqlDbType.Char
        SqlVarChar = SqlDbType.VarChar
        SqlText = SqlDbType.Text
        SqlNText = SqlDbType.NText
        SqlNVarChar = SqlDbType.NVarChar
    End Enum

    Public Enum NumSqlType
        SqlBit = SqlDbType.Bit
        SqlBigInt = SqlDbType.BigInt
        SqlTinyInt = SqlDbType.TinyInt
        SqlInt = SqlDbType.Int
        SqlFloat = SqlDbType.Float
        SqlMoney = SqlDbType.Money
        SqlDecimal = SqlDbType.Decimal
    End Enum

    Public Enum DateSqlType
        SqlDateTime2 = SqlDbType.DateTime2
        SqlTime = SqlDbType.Time
        SqlDateTime = SqlDbType.DateTime
    End Enum

    ''' <summary>
    ''' Size is passed to Parameters.Add as given, with 0 as the default. Both an empty string and
    ''' Nothing compare equal to "" in VB, so either one is stored as DBNull.
    ''' </summary>
    Public Function AddParm(ParamString As String, Value As String, SqlType As StrSqlType, Optional Size As Integer = 0) As Boolean
        ErrorClear()
        If _Cmd Is Nothing Then
            _IsError = True
            _LastError = "PrepareQueryを先に行ってください"
            Return False
        End If

        If _Cmd.CommandType = CommandType.StoredProcedure Then
            If Value = "" Then
                _Cmd.Parameters.Add(ParamString, SqlType, Size).Value = DBNull.Value
            Else
                _Cmd.Parameters.Add(ParamString, SqlType, Size).Value = Value
            End If

        Else
            If Value = "" Then
                _Cmd.Parameters.Add("@" & ParamString, SqlType, Size).Value = DBNull.Value
            Else
                _Cmd.Parameters.Add("@" & ParamString, SqlType, Size).Value = Value
            End If

        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns False without setting IsError when a transaction is already open. A connection that
    ''' is not open makes BeginTransaction throw, and that is reported through IsError and
    ''' LastError.
    ''' </summary>
    Public Function BeginTrans() As Boolean
        ErrorClear()
        Try
            If _Trans Is Nothing Then
                _Trans = _Cn.BeginTransaction
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Commits and then forgets the transaction. With no open transaction, the call to
    ''' _Trans.Commit throws, and the method returns False with the error set.
    ''' </summary>
    Public Function CommitTrans() As Boolean
        ErrorClear()
        Try

            _Trans.Commit()
            _Trans.Dispose()
            _Trans = Nothing

            Return True

        Catch ex As Exception
            ' After a failed commit the transaction is only disposed, not rolled back. It is
            ' forgotten either way, so BeginTrans can start a new one.
            DropTrans(False)
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Mirrors CommitTrans: it rolls back, disposes the transaction and clears it. A failure also
    ''' discards the transaction.
    ''' </summary>
    Public Function RollbackTrans() As Boolean
        ErrorClear()
        Try

            _Trans.Rollback()
            _Trans.Dispose()
            _Trans = Nothing

            Return True

        Catch ex As Exception
            DropTrans(False)
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Drops the open transaction, if any, rolling it back first when asked. Errors of a
    ''' transaction that is already dead are ignored, so BeginTrans can start a new one.
    ''' </summary>
    Private Sub DropTrans(ByVal Rollback As Boolean)
        ' Rollback and Dispose each have their own empty Catch, so a failure in one does not stop
        ' the other, and _Trans is always cleared at the end.
        If _Trans Is Nothing Then Exit Sub
        Try
            If Rollback Then _Trans.Rollback()
        Catch
        End Try
        Try
            _Trans.Dispose()
        Catch
        End Try
        _Trans = Nothing
    End Sub

    ''' <summary>
    ''' Runs a statement that returns no rows, enlisting it in the open transaction when one exists.
    ''' Returns True on success.
    ''' </summary>
    Public Function Query(sSql As String) As Boolean
        ErrorClear()

        Try
            If ReConnectCheck() = False Then Throw New Exception("データベースの再接続に失敗しました")
            _Cmd = New SqlCommand(sSql, _Cn)
            If _Trans IsNot Nothing Then
                _Cmd.Transaction = _Trans
            End If
            _Cmd.ExecuteNonQuery()
            _Cmd.Dispose()
            Return True

        Catch ex As Exception
            ' A failed statement rolls back and discards the whole open transaction. Work done
            ' earlier in it is lost, and a later CommitTrans then finds no transaction and returns
            ' False.
            DropTrans(True)
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Fills a DataTable and returns its first row, or Nothing when there are no rows. Nothing is
    ''' also returned on error, so IsError is the only way to tell the two apart. Unlike Query, a
    ''' failure here leaves the transaction open.
    ''' </summary>
    Public Function GetDataRow(sSql As String) As DataRow
        ErrorClear()

        Try
            If ReConnectCheck() = False Then Throw New Exception("データベースの再接続に失敗しました")
            _Cmd = New SqlCommand(sSql, _Cn)

            'トランザクション
            If _Trans IsNot Nothing Then
                _Cmd.Transaction = _Trans
            End If

            Dim da As New SqlDataAdapter(_Cmd)
            Dim dt As New DataTable
            da.Fill(dt)
            da.Dispose()
            _Cmd.Dispose()
            ' The returned row still belongs to its DataTable, so the other columns stay reachable
            ' through its Table property.
            If dt.Rows.Count = 0 Then Return Nothing
            Return dt.Rows(0)

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty table, when the query yields no rows. Callers must check for
    ''' Nothing before using Rows.
    ''' </summary>
    Public Function GetDataTable(sSql As String) As DataTable
        ErrorClear()

        Try
            If ReConnectCheck() = False Then Throw New Exception("データベースの再接続に失敗しました")
            _Cmd = New SqlCommand(sSql, _Cn)

            'トランザクション
            If _Trans IsNot Nothing Then
                _Cmd.Transaction = _Trans
            End If

            Dim da As New SqlDataAdapter(_Cmd)
            Dim dt As New DataTable
            da.Fill(dt)
            da.Dispose()
            _Cmd.Dispose()
            If dt.Rows.Count = 0 Then Return Nothing Else Return dt

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reads the first column of the first row. It returns "" for no rows, for NULL and on error,
    ''' so IsError tells the cases apart.
    ''' </summary>
    Public Function GetDataString(sSql As String) As String
        ErrorClear()

        Try
            If ReConnectCheck() = False Then Throw New Exception("データベースの再接続に失敗しました")
            _Cmd = New SqlCommand(sSql, _Cn)

            'トランザクション
            If _Trans IsNot Nothing Then
                _Cmd.Transaction = _Trans
            End If

            Dim obj As Object = _Cmd.ExecuteScalar
            _Cmd.Dispose()
            ' ExecuteScalar gives DBNull when the value is NULL and Nothing when there is no row.
            ' Both become "". Other types are converted with CStr, so a numeric result such as 12
            ' comes back as "12".
            If TypeOf obj Is DBNull Then Return ""
            If obj Is Nothing Then Return "" Else Return CStr(obj)

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' NULL, no rows and errors all return the default Date. The date-typed AddParm turns that same
    ''' value back into DBNull.
    ''' </summary>
    Public Function GetDataDate(sSql As String) As Date
        ErrorClear()

        Try
            If ReConnectCheck() = False Then Throw New Exception("データベースの再接続に失敗しました")
            _Cmd = New SqlCommand(sSql, _Cn)

            'トランザクション
            If _Trans IsNot Nothing Then
                _Cmd.Transaction = _Trans
            End If

            Dim obj As Object = _Cmd.ExecuteScalar
            _Cmd.Dispose()
            If TypeOf obj Is DBNull Then Return Nothing
            If obj Is Nothing Then Return Nothing Else Return CDate(obj)

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' NULL, no rows and errors all return 0. A value that CLng cannot convert, such as non-numeric
    ''' text, throws inside the Try and also ends as 0 with IsError set.
    ''' </summary>
    Public Function GetDataLong(sSql As String) As Long
        ErrorClear()

        Try
            If ReConnectCheck() = False Then Throw New Exception("データベースの再接続に失敗しました")
            _Cmd = New SqlCommand(sSql, _Cn)

            'トランザクション
            If _Trans IsNot Nothing Then
                _Cmd.Transaction = _Trans
            End If

            Dim obj As Object = _Cmd.ExecuteScalar
            _Cmd.Dispose()
            If TypeOf obj Is DBNull Then Return 0
            If obj Is Nothing Then Return 0 Else Return CLng(obj)

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' CInt uses banker's rounding on fractional results: 2.5 becomes 2 and 3.5 becomes 4. A value
    ''' outside the Integer range fails, and the method returns 0 with IsError set.
    ''' </summary>
    Public Function GetDataInteger(sSql As String) As Integer
        ErrorClear()

        Try
            If ReConnectCheck() = False Then Throw New Exception("データベースの再接続に失敗しました")
            _Cmd = New SqlCommand(sSql, _Cn)

            'トランザクション
            If _Trans IsNot Nothing Then
                _Cmd.Transaction = _Trans
            End If

            Dim obj As Object = _Cmd.ExecuteScalar
            _Cmd.Dispose()
            If TypeOf obj Is DBNull Then Return 0
            If obj Is Nothing Then Return 0 Else Return CInt(obj)

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as the other numeric readers, converting with CSng. A decimal or float column
    ''' may lose digits in the conversion.
    ''' </summary>
    Public Function GetDataSingle(sSql As String) As Single
        ErrorClear()

        Try
            If ReConnectCheck() = False Then Throw New Exception("データベースの再接続に失敗しました")
            _Cmd = New SqlCommand(sSql, _Cn)

            'トランザクション
            If _Trans IsNot Nothing Then
                _Cmd.Transaction = _Trans
            End If

            Dim obj As Object = _Cmd.ExecuteScalar
            _Cmd.Dispose()
            If TypeOf obj Is DBNull Then Return 0
            If obj Is Nothing Then Return 0 Else Return CSng(obj)

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Same pattern, converting with CDec. A float result is converted to Decimal, and a value out
    ''' of Decimal range fails with IsError set.
    ''' </summary>
    Public Function GetDataDecimal(sSql As String) As Decimal
        ErrorClear()

        Try
            If ReConnectCheck() = False Then Throw New Exception("データベースの再接続に失敗しました")
            _Cmd = New SqlCommand(sSql, _Cn)

            'トランザクション
            If _Trans IsNot Nothing Then
                _Cmd.Transaction = _Trans
            End If

            Dim obj As Object = _Cmd.ExecuteScalar
            _Cmd.Dispose()
            If TypeOf obj Is DBNull Then Return 0
            If obj Is Nothing Then Return 0 Else Return CDec(obj)

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Same pattern, converting with CDbl. NULL and no rows give 0, exactly as an error does.
    ''' </summary>
    Public Function GetDataDouble(sSql As String) As Double
        ErrorClear()

        Try
            If ReConnectCheck() = False Then Throw New Exception("データベースの再接続に失敗しました")
            _Cmd = New SqlCommand(sSql, _Cn)

            'トランザクション
            If _Trans IsNot Nothing Then
                _Cmd.Transaction = _Trans
            End If

            Dim obj As Object = _Cmd.ExecuteScalar
            _Cmd.Dispose()
            If TypeOf obj Is DBNull Then Return 0
            If obj Is Nothing Then Return 0 Else Return CDbl(obj)

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Builds the command without running it, so AddParm can fill its parameters before a
    ''' parameterless Query or GetData* call. The command is enlisted in the open transaction when
    ''' one exists.
    ''' </summary>
    Public Function PrePareQuery(sSql As String) As Boolean
        ErrorClear()

        Try
            If ReConnectCheck() = False Then Throw New Exception("データベースの再接続に失敗しました")
            _Cmd = New SqlCommand(sSql, _Cn)

            'トランザクション
            If _Trans IsNot Nothing Then
                _Cmd.Transaction = _Trans
            End If

            Return True

        Catch ex As Exception
            _LastError = ex.Message.ToString()
            _IsError = True
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds a stored-procedure command for the parameterless executors. AddParm on this command
    ''' uses parameter names exactly as given, without adding "@".
    ''' </summary>
    Public Function PrePareStoredProcedure(ProcedureName As String) As Boolean
        ErrorClear()

        Try
            If ReConnectCheck() = False Then Throw New Exception("データベースの再接続に失敗しました")
            _Cmd = New SqlCommand
            'トランザクション
            If _Trans IsNot Nothing Then
                _Cmd.Transaction = _Trans
            End If

            _Cmd.Connection = _Cn
            _Cmd.CommandType = CommandType.StoredProcedure
            _Cmd.CommandText = ProcedureName

            ' The Int return value is read back by name through "ReturnValue" in
            ' QueryWithReturnValue and ExecuteStoredProcedure. Only this method creates that
            ' parameter.
            Dim rp As New SqlParameter
            rp.Direction = ParameterDirection.ReturnValue
            rp.ParameterName = "ReturnValue"
            rp.SqlDbType = SqlDbType.Int
            _Cmd.Parameters.Add(rp)

            Return True

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Return False
        End Try

    End Function

#Region "ストアドプロシージャ"

    ''' <summary>
    ''' Runs the prepared command. Unlike the string overload it does not call ReConnectCheck, so
    ''' the connection must still be usable. On failure it rolls back and drops the open
    ''' transaction.
    ''' </summary>
    Public Function Query() As Boolean
        ErrorClear()

        Try
            If _Cmd IsNot Nothing Then
                _Cmd.ExecuteNonQuery()
                _Cmd.Dispose()
                Return True
            Else
                Throw New Exception("PrepareQueryを先に行ってください")
            End If

        Catch ex As Exception
            DropTrans(True)
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Needs a command from PrePareStoredProcedure. On a PrePareQuery command there is no
    ''' "ReturnValue" parameter, so the lookup fails after the statement has already run, and the
    ''' Catch then rolls back the transaction and returns 0.
    ''' </summary>
    Public Function QueryWithReturnValue() As Integer
        ErrorClear()

        Try
            If _Cmd IsNot Nothing Then
                _Cmd.ExecuteNonQuery()
                Dim i As Integer = CInt(_Cmd.Parameters("ReturnValue").Value)
                _Cmd.Dispose()
                Return i
            Else
                Throw New Exception("PrepareQueryを先に行ってください")
            End If

        Catch ex As Exception
            DropTrans(True)
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' The same as the string overload but on the prepared command and its parameters. It does not
    ''' reconnect and does not touch the transaction on failure.
    ''' </summary>
    Public Function GetDataRow() As DataRow
        ErrorClear()

        Try
            If _Cmd IsNot Nothing Then
                'SqlDatASdapterを利用して値の取得
                Dim da As New SqlDataAdapter(_Cmd)
                Dim dt As New DataTable
                da.Fill(dt)
                da.Dispose()
                _Cmd.Dispose()
                If dt.Rows.Count = 0 Then Return Nothing
                Return dt.Rows(0)
            Else
                Throw New Exception("PrepareQueryを先に行ってください")
            End If

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing for an empty result, as the string overload does. Nothing is also returned
    ''' on error.
    ''' </summary>
    Public Function GetDataTable() As DataTable
        ErrorClear()
        Try
            If _Cmd IsNot Nothing Then
                'SqlDatASdapterを利用して値の取得
                Dim da As New SqlDataAdapter(_Cmd)
                Dim dt As New DataTable
                da.Fill(dt)
                da.Dispose()
                _Cmd.Dispose()
                If dt.Rows.Count = 0 Then Return Nothing Else Return dt
            Else
                Throw New Exception("PrepareQueryを先に行ってください")
            End If
        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Maps each row of the prepared command's result onto a new T. A column fills the public
    ''' property with exactly the same name. Only Integer, Long, Double, Single, Decimal, String and
    ''' Date properties are set; the others keep their constructor values.
    ''' </summary>
    Public Function GetDataClass(Of T As New)() As List(Of T)
        ErrorClear()
        Dim tList As New List(Of T)
        Dim t_temp As New T '一時変数
        Dim objType As Type = t_temp.GetType
        Dim pis As PropertyInfo() = objType.GetProperties()
        Dim isFirst As Boolean = True

        Dim dicColName As New Dictionary(Of String, Integer) 'カラム名
        Dim HeaderList As New List(Of String)

        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            If _Cmd IsNot Nothing Then
                dr = _Cmd.ExecuteReader
                If dr.HasRows Then
                    Do While dr.Read
                        If isFirst Then
                            'ヘッダー情報取得
                            For i As Integer = 0 To dr.FieldCount - 1
                                ' Column names are read once, from the first row. If two columns
                                ' share a name, Add throws, and the method returns an empty list
                                ' with IsError set.
                                dicColName.Add(dr.GetName(i), i)
                            Next
                            isFirst = False
                        End If

                        Dim item As T = New T
                        '全プロパティの値の設定
                        For Each p As System.Reflection.PropertyInfo In pis
                            ' The dictionary uses the default case-sensitive comparer, so a column
                            ' "id" does not fill a property "Id".
                            If Not dicColName.ContainsKey(p.Name) Then Continue For
                            '1.対象カラムの型を調べる
                            '2.対象の型はヘッダーリストを参照し、CLRのタイプとキャストする
                            If p.PropertyType.Name = "Int32" Then
                                '値所得
                                If TypeOf dr.Item(dicColName(p.Name)) Is DBNull Then
                                    p.SetValue(item, CInt(0), Nothing)
                                Else
                                    ' A tinyint column arrives as Byte, which GetInt32 will not
                                    ' read, so it is widened with CInt. Every other non-Integer
                                    ' column type makes GetInt32 throw.
                                    If TypeOf dr.Item(dicColName(p.Name)) Is Byte Then
                                        p.SetValue(item, CInt(dr.Item(dicColName(p.Name))), Nothing)
                                    Else
                                        p.SetValue(item, dr.GetInt32(dicColName(p.Name)), Nothing)
                                    End If
                                End If

                            ElseIf p.PropertyType.Name = "Int64" Then
                                If TypeOf dr.Item(dicColName(p.Name)) Is DBNull Then
                                    p.SetValue(item, CInt(0), Nothing)
                                Else
                                    p.SetValue(item, dr.GetInt64(dicColName(p.Name)), Nothing)
                                End If

                            ElseIf p.PropertyType.Name = "Double" Then
                                If TypeOf dr.Item(dicColName(p.Name)) Is DBNull Then
                                    p.SetValue(item, CInt(0), Nothing)
                                Else
                                    p.SetValue(item, dr.GetDouble(dicColName(p.Name)), Nothing)
                                End If

                            ElseIf p.PropertyType.Name = "Single" Then
                                If TypeOf dr.Item(dicColName(p.Name)) Is DBNull Then
                                    p.SetValue(item, CInt(0), Nothing)
                                Else
                                    p.SetValue(item, CType(dr.Item(dicColName(p.Name)), Single), Nothing)
                                End If

                            ElseIf p.PropertyType.Name = "Decimal" Then
                                If TypeOf dr.Item(dicColName(p.Name)) Is DBNull Then
                                    p.SetValue(item, 0D, Nothing)
                                Else
                                    p.SetValue(item, dr.GetDecimal(dicColName(p.Name)), Nothing)
                                End If

                            ElseIf p.PropertyType.Name = "String" Then
                                If TypeOf dr.Item(dicColName(p.Name)) Is DBNull Then
                                    p.SetValue(item, "", Nothing)
                                Else
                                    p.SetValue(item, dr.GetString(dicColName(p.Name)), Nothing)
                                End If

                            ElseIf p.PropertyType.Name = "DateTime" Then
                                If TypeOf dr.Item(dicColName(p.Name)) Is DBNull Then
                                    ' A NULL date is passed as Nothing, so the property ends up
                                    ' holding no date value rather than a real one.
                                    p.SetValue(item, Nothing, Nothing)
                                Else
                                    p.SetValue(item, dr.GetDateTime(dicColName(p.Name)), Nothing)
                                End If

                            End If
                        Next
                        ' Rows are added one at a time. If a later row fails, the rows mapped
                        ' before it are still in the list that is returned.
                        tList.Add(item)
                    Loop
                End If
                dr.Close()
                _Cmd.Dispose()

            Else
                Throw New Exception("PrepareQueryを先に行ってください")
            End If
        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())

        Finally
            ' Closes the reader when an exception skipped the Close in the Try. Otherwise the
            ' connection would stay busy with an open reader.
            If dr Is Nothing = False Then
                If dr.IsClosed = False Then dr.Close()
            End If
        End Try

        ' The list is returned even after an error. An empty or short list is not an error by
        ' itself, so check IsError.
        Return tList
    End Function

    ''' <summary>
    ''' The parameterless scalar readers run the prepared command with ExecuteScalar. They map NULL
    ''' and no rows exactly as their string overloads do, but they skip ReConnectCheck.
    ''' </summary>
    Public Function GetDataString() As String
        ErrorClear()
        Try
            If _Cmd IsNot Nothing Then
                Dim obj As Object = _Cmd.ExecuteScalar
                _Cmd.Dispose()
                If TypeOf obj Is DBNull Then Return ""
                If obj Is Nothing Then Return "" Else Return CStr(obj)

            Else
                Throw New Exception("PrepareQueryを先に行ってください")
            End If

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' NULL, no rows, a failed CLng conversion and any execution error all give 0.
    ''' </summary>
    Public Function GetDataLong() As Long
        ErrorClear()
        Try
            If _Cmd IsNot Nothing Then
                Dim obj As Object = _Cmd.ExecuteScalar
                _Cmd.Dispose()
                If TypeOf obj Is DBNull Then Return 0
                If obj Is Nothing Then Return 0 Else Return CLng(obj)

            Else
                Throw New Exception("PrepareQueryを先に行ってください")
            End If

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Same as GetDataLong but converts with CInt, so fractional values are rounded to even.
    ''' </summary>
    Public Function GetDataInteger() As Integer
        ErrorClear()
        Try
            If _Cmd IsNot Nothing Then
                Dim obj As Object = _Cmd.ExecuteScalar
                _Cmd.Dispose()
                If TypeOf obj Is DBNull Then Return 0
                If obj Is Nothing Then Return 0 Else Return CInt(obj)

            Else
                Throw New Exception("PrepareQueryを先に行ってください")
            End If

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return 0
        End Try

    End Function

    Public Function GetDataSingle() As Single
        ErrorClear()
        Try
            If _Cmd IsNot Nothing Then
                Dim obj As Object = _Cmd.ExecuteScalar
                _Cmd.Dispose()
                If TypeOf obj Is DBNull Then Return 0
                If obj Is Nothing Then Return 0 Else Return CSng(obj)

            Else
                Throw New Exception("PrepareQueryを先に行ってください")
            End If

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return 0
        End Try

    End Function

    Public Function GetDataDecimal() As Decimal
        ErrorClear()
        Try
            If _Cmd IsNot Nothing Then
                Dim obj As Object = _Cmd.ExecuteScalar
                _Cmd.Dispose()
                If TypeOf obj Is DBNull Then Return 0
                If obj Is Nothing Then Return 0 Else Return CDec(obj)

            Else
                Throw New Exception("PrepareQueryを先に行ってください")
            End If

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return 0
        End Try

    End Function

    Public Function GetDataDouble() As Double
        ErrorClear()
        Try
            If _Cmd IsNot Nothing Then
                Dim obj As Object = _Cmd.ExecuteScalar
                _Cmd.Dispose()
                If TypeOf obj Is DBNull Then Return 0
                If obj Is Nothing Then Return 0 Else Return CDbl(obj)

            Else
                Throw New Exception("PrepareQueryを先に行ってください")
            End If

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Returns the default Date for NULL, no rows and errors, matching the string overload.
    ''' </summary>
    Public Function GetDataDate() As Date
        ErrorClear()
        Try
            If _Cmd IsNot Nothing Then
                Dim obj As Object = _Cmd.ExecuteScalar
                _Cmd.Dispose()
                If TypeOf obj Is DBNull Then Return Nothing
                If obj Is Nothing Then Return Nothing Else Return CDate(obj)

            Else
                Throw New Exception("PrepareQueryを先に行ってください")
            End If

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Debug.Print(ex.Message.ToString())
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Runs a prepared stored procedure and returns its ReturnValue parameter. It returns -1 for a
    ''' missing command, a non-procedure command or an error, so a procedure that itself returns -1
    ''' can only be told apart through IsError.
    ''' </summary>
    Public Function ExecuteStoredProcedure() As Integer
        ErrorClear()

        If _Cmd Is Nothing Then
            _IsError = True
            _LastError = "PrepareQueryを先に行ってください"
            Debug.Print("PrepareQueryを先に行ってください")
            Return -1
        End If

        ' This path returns -1 without setting IsError or LastError. A -1 from a command made by
        ' PrePareQuery looks like success from the flags alone.
        If _Cmd.CommandType <> CommandType.StoredProcedure Then Return -1

        Try
            _Cmd.ExecuteNonQuery()
            Dim RetValue As Integer = CInt(_Cmd.Parameters("ReturnValue").Value)
            _Cmd.Dispose()
            ' Clearing the command makes a later AddParm or executor fail with the "PrepareQuery
            ' first" message until a new command is prepared. The other executors leave the
            ' disposed command in place.
            _Cmd = Nothing
            Return RetValue

        Catch ex As Exception
            _IsError = True
            _LastError = ex.Message.ToString()
            Return -1
        End Try

    End Function

    Private disposedValue As Boolean

    ''' <summary>
    ''' Closes and disposes the connection once. An open transaction is not committed or rolled back
    ''' here.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If _Cn Is Nothing = False Then
                    If _Cn.State = ConnectionState.Open Then
                        _Cn.Close()
                    End If
                    _Cn.Dispose()
                End If
            End If
        End If
        ' Set even when disposing is False, so a later explicit Dispose does nothing.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(disposing As Boolean) に記述します。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
