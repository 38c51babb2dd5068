' Bundles the fields of one request into a plain property bag with no logic, with nested item
' objects carrying the per-area data.
Imports Cyvinex.ModelClass
Namespace ModelClass
Public Class RequesutData
    Public Property LocalId As String
    Public Property PatientNo As String
    Public Property Shinryobi As Date
    Public Property CyokinFlg As Boolean
    Public Property PMode As Integer
    Public Property Token As String
    Public Property Pla As PlaqueItem
    Public Property Pok As PocketItem
    Public Property Kok As KokuItem
    Public Property Account As String
    Public Property Password As String
    Public Property Kanjya As KanjyaItem
    Public Property Kbn As String
    Public Property BASE64 As String

    Public Property BaseXML As String
    Public Property BaseJPG As String
    ''' <summary>
    ''' These are concrete List types, unlike the IList properties of ImageClassItem, so copying
    ''' between the two needs a List instance on this side.
    ''' </summary>
    Public Property LineList As List(Of LineItem)
    Public Property TextList As List(Of TextItem)
    ''' <summary>
    ''' PrintFlg and KarutePrintDateString are independent properties here; nothing in this class
    ''' ties one to the other.
    ''' </summary>
    Public Property PrintFlg As Boolean
    Public Property KarutePrintDateString As String
End Class
End Namespace
