' Holds one image's data as plain properties with no behavior: string payloads, a timestamp, the
' line and text lists, and an edit flag.
Namespace ModelClass
Public Class ImageClassItem
    Public Property BASE64 As String
    Public Property ImageDate As DateTime
    Public Property BaseXML As String
    Public Property BaseJPG As String
    ''' <summary>
    ''' This property's type is a Web Forms control, so this class depends on System.Web.
    ''' </summary>
    Public Property image As System.Web.UI.WebControls.Image
    Public Property LineList As IList(Of LineItem)
    Public Property TextList As IList(Of TextItem)
    Public Property localEditFlg As Boolean
End Class
End Namespace
