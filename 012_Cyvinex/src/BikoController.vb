Imports System.Web.Http
Imports System.Net.Http
Imports Cyvinex.ModelClass
Imports System.IO

''' <summary>
''' Returns a list of BikoMasterItem entries read from an XML master file, which is picked by the
''' request's Kbn value.
''' </summary>
Public Class BikoController
    Inherits ApiController

    Public Function PostParm(<FromBody()> ByVal ld As Cyvinex.ModelClass.RequesutData) As Cyvinex.ModelClass.ReturnData
        Dim G As GlobalRegistry = New GlobalRegistry(False, True, True, False)
        Dim BS As BaseSettingInfo = G.BS


        Dim BL As List(Of BikoMasterItem) = Nothing


        Dim fn As String = ""


        ' Each known Kbn maps to one file under the Master subfolder. Any other value leaves fn
        ' empty, so the combined path is the base folder itself; File.Exists returns False for a
        ' directory, and the reply then carries a Nothing list.
        Select Case ld.Kbn
            Case "Pocket"
                fn = "Master\PocketBiko.xml"
            Case "Plaque"
                fn = "Master\PlaqueBiko.xml"
            Case "Shido"
                fn = "Master\PlaqueShido.xml"
            Case "Koku"
                fn = "Master\KokuBiko.xml"
            Case "KokuSyuso"
                fn = "Master\KokuSyuso.xml"
            Case "KokuKikan"
                fn = "Master\KokuKikan.xml"
        End Select

        ' A missing file is not an error. BikoList comes back as Nothing rather than an empty
        ' list, so callers must handle both.
        If File.Exists(Path.Combine(G.BaseFolder, fn)) = True Then
            BL = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(G.BaseFolder, fn), GetType(List(Of BikoMasterItem))), List(Of BikoMasterItem))
        Else
            BL = Nothing
        End If

        Dim GA As Cyvinex.ModelClass.ReturnData = New Cyvinex.ModelClass.ReturnData
        GA.BikoList = BL

        Return GA
    End Function



End Class
