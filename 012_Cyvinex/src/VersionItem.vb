''' <summary>
''' Stores an old and a new version number as Single attributes.
''' </summary>
Public Class VersionItem

    <Xml.Serialization.XmlAttribute()> Public OldVersion As Single
    <Xml.Serialization.XmlAttribute()> Public NewVersion As Single
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Builds a pair in one step, while the empty constructor stays for XmlSerializer.
    ''' </summary>
    Public Sub New(ByVal O As Single, ByVal N As Single)
        OldVersion = O
        NewVersion = N
    End Sub

End Class
