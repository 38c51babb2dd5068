''' <summary>
''' The main window of the program that opens these windows (Pocket.exe, which is not in this
''' repository), with the members that they use: the records saved while it runs (sXInfo, TpNewFlg,
''' handed on to DE when it closes), its UIHelper and its Pam licence mode. The program's main
''' window is this class or inherits it.
''' </summary>
Public Class MainWindow
    Inherits Window

    Public sXInfo As New List(Of String)
    Public TpNewFlg As Boolean = False
    Public Property UI As UIHelper
    Public Property PamLicenseMode As Boolean = False
End Class
