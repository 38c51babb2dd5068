''' <summary>
''' Pairs a launch command with the text shown for it in a menu.
''' </summary>
Public Class WindowItem

    ' 起動コマンド
    <Xml.Serialization.XmlAttribute()> Public Property Cmd As String = ""
    ' メニューに表示する名前
    <Xml.Serialization.XmlAttribute()> Public Property Display As String = ""

    Public Sub New()

    End Sub
    Public Sub New(ByVal Cmd As String, ByVal Display As String)
        ' Writes the backing fields because the parameters shadow the properties, so Cmd = Cmd
        ' would only reassign the parameter.
        _Cmd = Cmd
        _Display = Display
    End Sub

End Class
