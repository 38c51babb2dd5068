' Carries results back as a plain property bag with no logic: a string and boolean result, nested
' item objects, images, and lists of BikoMasterItem and dates.
Namespace ModelClass
Public Class ReturnData
    Public Property BikoList As List(Of BikoMasterItem)
    Public Property ReturnString As String
    Public Property ReturnBool As Boolean
    Public Property Pla As PlaqueItem
    Public Property Pok As PocketItem
    Public Property Kok As KokuItem
    Public Property BS As BaseSettingInfo
    Public Property Sokuteijyun As PocketSokuteijyunInfo
    Public Property Kanjya As KanjyaItem
    Public Property KokuMaster As KokuMaster
    ''' <summary>
    ''' Only PicList is initialized, so it starts as an empty list while every other reference
    ''' property starts as Nothing until assigned.
    ''' </summary>
    Public Property PicList As New List(Of ImageClassItem)
    Public Property BASE64 As String
    Public Property PicEditText As String
    Public Property Resolution As Integer
    ''' <summary>
    ''' These four lists share one element type and differ only by property name.
    ''' </summary>
    Public Property SyokuseikatsuSyukan As List(Of BikoMasterItem)
    Public Property HaburashiSyukan As List(Of BikoMasterItem)
    Public Property ChiryoOther As List(Of BikoMasterItem)
    Public Property SyukantekiInryo As List(Of BikoMasterItem)
    Public Property SaveDateList As List(Of Date)
End Class
End Namespace
