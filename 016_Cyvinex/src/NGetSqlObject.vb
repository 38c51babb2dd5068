' Converts values between database rows and program types. SetStrData prepares text for storage:
' it swaps commas and apostrophes for full-width forms and turns null or empty values into a
' single space, and SetString undoes the space convention when reading. The numeric and date
' readers map DBNull and any conversion failure to 0 or the default Date, so a stored zero cannot
' be told apart from a bad value.
Option Explicit On

Public Class NGetSqlObject


    Public Shared Function SetStrData(ByVal Str As Object) As String

        If TypeOf (Str) Is System.DBNull Then
            Return " "
        Else

            ' Full-width comma and quote stand in for the ASCII ones, so "O'Neil, Jr" is stored as
            ' "O’Neil， Jr".
            Str = Replace(CStr(Str), ",", "，")
            Str = Replace(CStr(Str), "'", "’")

            If Str = "" Then Str = " " : '因為欄位設定不接受空字串

            Return CStr(Str)
        End If
    End Function

    Public Shared Function SetDate(ByVal Obj As Object) As Date
        Try
            If TypeOf (Obj) Is System.DBNull Then
                ' Nothing becomes the default Date value, the same result an unconvertible input
                ' gives.
                Return Nothing
            Else
                Return CDate(Obj)
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function SetInteger(ByVal OBJ As Object) As Integer
        Try
            If TypeOf (OBJ) Is System.DBNull Then Return 0
            ' Convert.ToInt32 rounds fractional numbers to the nearest even integer (2.5 gives 2),
            ' but a string such as "2.5" throws and yields 0.
            Return Convert.ToInt32(OBJ)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Shared Function SetLong(ByVal OBJ As Object) As Long
        Try
            If TypeOf (OBJ) Is System.DBNull Then Return 0
            ' Goes through the string form, so only whole-number text parses; 3.7 or a value
            ' outside Long's range returns 0.
            Return Long.Parse(CStr(OBJ))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Shared Function SetSingle(ByVal OBJ As Object) As Single
        Try
            If TypeOf (OBJ) Is System.DBNull Then Return 0
            Return CSng(OBJ)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Shared Function SetDouble(ByVal OBJ As Object) As Double
        Try
            If TypeOf (OBJ) Is System.DBNull Then Return 0
            Return CDbl(OBJ)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Shared Function SetDecimal(ByVal OBJ As Object) As Decimal
        Try
            If TypeOf (OBJ) Is System.DBNull Then Return 0
            Return CDec(OBJ)
        Catch ex As Exception
            Return 0
        End Try

    End Function

    Public Shared Function SetString(ByVal Obj As Object) As String
        Try
            If TypeOf (Obj) Is System.DBNull Then
                Return ""
            Else
                ' A single space is how SetStrData stores an empty string, so it reads back as
                ' empty.
                If CStr(Obj) = " " Then Return ""
                Select Case CStr(Obj)
                    Case " "
                        Return ""
                    Case Else
                        Return CStr(Obj)
                End Select
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Class
