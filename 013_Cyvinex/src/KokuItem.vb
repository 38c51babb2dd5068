' Describes one record for XmlSerializer: scalar fields, an Integer list, a list of KokuSubItem
' rows and a list of JobPicture entries. Each list is written as repeated elements named after its
' field, with no wrapper element. KNoElement lets files that spell the number element KNo load
' into the same Kno field, because XML names are case-sensitive and Kno and KNo are different
' elements. Other and Main start as Nothing on a new instance, while Pictures starts as an empty
' list, so code that adds to Other or Main must create the list first.
Option Explicit On
Option Strict Off

Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>告示アイテム</summary>
Public Class KokuItem


    ''' <summary>カルテ番号</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Kno As String = ""

    ''' <summary>診療日</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Shinryobi As Date

    ''' <summary>備考</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Biko As String = ""

    ''' <summary>主訴</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Syuso As String = ""

    ''' <summary>主たる診療を行った獣医師</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public TantoIshi As String = ""

    ''' <summary>主たる診療を行った獣医師</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public TantoEiseishi As String = ""

    ''' <summary>診療期間</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Kikan As String = ""

    ''' <summary>該当項目</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Other As List(Of Integer)

    ''' <summary>主要所見  0:診察ステップなし、1:診察ステップあり</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Main As List(Of KokuSubItem)

    ''' <summary>静止画（PictureBox毎）</summary>
    <System.Xml.Serialization.XmlElement()> _
    Public Pictures As List(Of JobPicture) = New List(Of JobPicture)()

    ''' <summary>カルテ番号 of files written under the element name KNo: read, never written.</summary>
    <System.Xml.Serialization.XmlElement("KNo")> _
    Public Property KNoElement As String
        Get
            ' Returning Nothing makes XmlSerializer leave out the KNo element when writing, so the
            ' number is saved only under Kno.
            Return Nothing
        End Get
        Set(value As String)
            ' Only a non-empty value is copied, so an empty KNo element cannot blank out a number
            ' already read from Kno. A member named KNo could not sit beside Kno, because VB names
            ' ignore case.
            If Not String.IsNullOrEmpty(value) Then Kno = value
        End Set
    End Property

    ''' <summary>KokuSubItem.Mode of a tooth's block: 1 to 8, 0 when none is set.</summary>
    Public Enum BlockModeEnum
        ''' <summary>
        ''' Each later member is one more than the one before it, so Gaiyo is 2, Tonpuku 3 and
        ''' Summary 8. KokuSubItem.Mode is a plain Integer that starts at 0, so it stores the number
        ''' rather than the enum.
        ''' </summary>
        Naifuku = 1
        Gaiyo
        Tonpuku
        Hanmaifuku
        Comment
        Shujyutsu
        Syukan
        Summary
    End Enum
End Class

''' <summary>
''' Holds one row of Integer values, all XML attributes defaulting to 0. Because they are value
''' types, every one is written for every row, so each Main element carries all the attributes even
''' when they are zero.
''' </summary>
Public Class KokuSubItem

    ''' <summary>0:診察ステップなし、1:診察ステップあり</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Mode As Integer = 0

    ''' <summary>獣医師による診察ステップ</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public C As Integer = 0

    ''' <summary>獣医師による診察ステップ</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public C1 As Integer = 0

    ''' <summary>獣医師による診察ステップ</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public C2 As Integer = 0

    ''' <summary>獣医師による診察ステップ</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public C3 As Integer = 0

    ''' <summary>獣医師による診察ステップ</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public C4 As Integer = 0

    ''' <summary>獣医師による診察ステップ</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public C5 As Integer = 0

    ''' <summary>獣医師による診察ステップ</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public I1 As Integer = 0

    ''' <summary>獣医師による診察ステップ</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public I2 As Integer = 0

    ''' <summary>獣医師による診察ステップ</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public I3 As Integer = 0

    ''' <summary>獣医師による診察ステップ</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public I4 As Integer = 0

    ''' <summary>獣医師による診察ステップ</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public I5 As Integer = 0

    ''' <summary>脈拍数</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Pul As Integer = 0

    ''' <summary>呼吸数</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Per As Integer = 0

    ''' <summary>ウェークフルネスディバイス</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public WSD As Integer = 0

    ''' <summary>体温</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public P As Integer = 0

    ''' <summary>インパクトポイント</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public Imp As Integer = 0

    ''' <summary>Bridge abutment (old data's master entry 30).</summary>
    <System.Xml.Serialization.XmlAttribute()> _
    Public IP As Integer = 0
End Class
