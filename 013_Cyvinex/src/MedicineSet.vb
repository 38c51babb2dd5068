' Names one set by its Meisyo attribute and lists Integer values as repeated Items elements; Items
' starts as Nothing.
Option Explicit On
Option Strict Off

Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>薬剤セット設定クラス</summary>
Public Class MedicineSet

    <System.Xml.Serialization.XmlAttribute()> _
    Public Meisyo As String = ""

    <System.Xml.Serialization.XmlElement()> _
    Public Items As List(Of Integer)
End Class
