Imports System.Runtime.InteropServices

''' <summary>
''' Makes the suite's printer (HKCU DE\Temp TP_PRINTER) the default printer around a print dialog,
''' and puts the previous default back afterwards.
''' </summary>
Public Class PrinterSetting
    Private ReadOnly DefPrinter As String = New System.Drawing.Printing.PrinterSettings().PrinterName

    <DllImport("winspool.drv", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function SetDefaultPrinter(Name As String) As Boolean
    End Function

    Public Sub SetTPPrinter()
        Dim name As String = Functions.GetRegData("TP_PRINTER", "")
        If name <> "" Then SetDefault(name)
    End Sub

    Public Sub SetDefPrinter()
        If DefPrinter <> "" Then SetDefault(DefPrinter)
    End Sub

    ' Outside Windows there is no spooler to switch: printing stays on the default printer.
    Private Shared Sub SetDefault(name As String)
        Try
            SetDefaultPrinter(name)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
        End Try
    End Sub
End Class
