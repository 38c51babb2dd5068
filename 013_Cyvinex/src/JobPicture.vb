Option Strict On
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' 写真画像情報
''' </summary>
Public Class JobPicture

    ''' <summary>
    ''' ファイル名
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public FileName As String = ""

    ''' <summary>
    ''' 写真区分
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute>
    Public PictureKbn As PictureKbnEnum

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()

    End Sub

End Class
