' Reads typed values out of a single DataRow by column name, turning database nulls and failed
' conversions into a fixed default so that callers never see an exception. Each getter works the
' same way: a DBNull column quietly yields the default, while any exception, such as an unknown
' column or a value that won't convert, is caught, its message is stored in LastError, and the
' same default is returned.
Imports System.Data
Public Class NDBGet
    Private r As DataRow
    ''' <summary>
    ''' Holds only the message of the most recent failure, and successful reads never clear it, so
    ''' check it right after the call you care about.
    ''' </summary>
    Public Property LastError() As String
        Get
            Return _LastError
        End Get
        Set(ByVal value As String)
            _LastError = value
        End Set
    End Property
    Private _LastError As String
    Public Sub New(ByVal dr As DataRow)
        r = dr
    End Sub
    ''' <summary>
    ''' A null or failing column returns Nothing, which for Date is Date.MinValue, so callers must
    ''' compare against that value rather than test for a missing date.
    ''' </summary>
    Public Function SetDate(ByVal ColName As String) As Date
        Try
            If Not TypeOf r(ColName) Is System.DBNull Then
                Return CDate(r(ColName))
            Else
                Return Nothing
            End If
        Catch ex As Exception
            _LastError = ex.Message.ToString
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Convert.ToInt32 rounds fractional values to the nearest even number, so a column holding 2.5
    ''' yields 2 and one holding 3.5 yields 4.
    ''' </summary>
    Public Function SetInteger(ByVal ColName As String) As Integer
        Try
            If Not TypeOf r(ColName) Is System.DBNull Then
                Return Convert.ToInt32(r(ColName))
            Else
                Return 0
            End If
        Catch ex As Exception
            _LastError = ex.Message.ToString
            Return 0
        End Try
    End Function
    Public Function SetLong(ByVal ColName As String) As Long
        Try
            If Not TypeOf r(ColName) Is System.DBNull Then
                ' The value goes through Long.Parse by way of its string form, so a stored
                ' fraction such as 12.5 fails to parse and the method returns 0 with LastError
                ' set.
                Return Long.Parse(r(ColName))
            Else
                Return 0
            End If
        Catch ex As Exception
            _LastError = ex.Message.ToString
            Return 0
        End Try
    End Function
    Public Function SetSingle(ByVal ColName As String) As Single
        Try
            If Not TypeOf r(ColName) Is System.DBNull Then
                Return CSng(r(ColName))
            Else
                Return 0
            End If
        Catch ex As Exception
            _LastError = ex.Message.ToString
            Return 0
        End Try
    End Function
    Public Function SetDouble(ByVal ColName As String) As Double
        Try
            If Not TypeOf r(ColName) Is System.DBNull Then
                Return CDbl(r(ColName))
            Else
                Return 0
            End If
        Catch ex As Exception
            _LastError = ex.Message.ToString
            Return 0
        End Try
    End Function
    Public Function SetDecimal(ByVal ColName As String) As Decimal
        Try
            If Not TypeOf r(ColName) Is System.DBNull Then
                Return CDec(r(ColName))
            Else
                Return 0
            End If
        Catch ex As Exception
            _LastError = ex.Message.ToString
            Return 0
        End Try
    End Function
    Public Function SetString(ByVal ColName As String) As String
        Try
            If Not TypeOf r(ColName) Is System.DBNull Then
                ' A value of exactly one space counts as empty, so a single space and DBNull both
                ' come back as an empty string.
                If r(ColName).ToString = " " Then
                    Return ""
                Else
                    Return r(ColName).ToString
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            _LastError = ex.Message.ToString
            Return ""

        End Try
    End Function
End Class
