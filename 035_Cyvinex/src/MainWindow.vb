''' <summary>
''' The main window of the program that opens the print window (Plaque.exe, which is not in this
''' repository), with the members that it uses: the records saved while it runs, handed on to DE
''' when it closes. The program's main window is this class or inherits it.
''' </summary>
Public Class MainWindow
    Inherits System.Windows.Window

    Public sXInfo As New List(Of String)
    Public TpNewFlg As Boolean = False
End Class
