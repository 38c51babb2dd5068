' Stand-in for MIC.API, the client component of the Palette exam server (not served by any
' registry), as part 024 calls it. The server's answers come from exam files: one file a patient,
' <chart no.>.xml, in the folder named by the environment variable PALETTE_DATA (else "Palette"
' beside the program), read with the classes below:
'   <ArrayOfKensahyoData>
'     <KensahyoData Date="2024-05-01T10:00:00" KensaPoints="3">
'       <Pockets><PocketAndMobility FDI="16" Mobility="1" EPP="3 4 5 3 2 6" Blood="false true false false false false"/></Pockets>
'       <PlaqueScores><PlaqueScore FDI="16" PCR="true false false true"/></PlaqueScores>
'     </KensahyoData>
'   </ArrayOfKensahyoData>
' A missing folder is a server that cannot be reached (an exception); a patient without a file has
' no exams; an exam without a Pockets or PlaqueScores element has none of those readings.
Imports System.ComponentModel
Imports System.Xml.Serialization

Public Class DUCyvinexAPI
    Inherits Component

    ''' <summary>Every exam of the patient on the server.</summary>
    Public Function GetAllKensahyoData(PatientNo As String) As IEnumerable(Of KensahyoData)
        Dim folder As String = Environment.GetEnvironmentVariable("PALETTE_DATA")
        If String.IsNullOrEmpty(folder) Then folder = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Palette")
        If Not IO.Directory.Exists(folder) Then Throw New IO.DirectoryNotFoundException("Palette server not reached: " & folder)
        Dim file As String = IO.Path.Combine(folder, PatientNo & ".xml")
        If Not IO.File.Exists(file) Then Return New List(Of KensahyoData)
        Dim exams As List(Of KensahyoData)
        Using stream As IO.FileStream = IO.File.OpenRead(file)
            exams = CType(New XmlSerializer(GetType(List(Of KensahyoData))).Deserialize(stream), List(Of KensahyoData))
        End Using
        ' An exam without pocket or plaque readings has none (Nothing), not an empty list.
        For Each k As KensahyoData In exams
            If k.Pockets IsNot Nothing AndAlso k.Pockets.Count = 0 Then k.Pockets = Nothing
            If k.PlaqueScores IsNot Nothing AndAlso k.PlaqueScores.Count = 0 Then k.PlaqueScores = Nothing
        Next
        Return exams
    End Function

    ''' <summary>One exam: its date, the probing points per tooth (1, 2 or 3 for 1, 4 or 6 sites), the
    ''' pocket and mobility readings and the plaque scores.</summary>
    Public Class KensahyoData
        <XmlAttribute> Public Property [Date] As DateTime
        <XmlAttribute> Public Property KensaPoints As Integer
        Public Property Pockets As List(Of PocketAndMobility)
        Public Property PlaqueScores As List(Of PlaqueScore)
    End Class

    ''' <summary>One tooth (FDI; 51-85 deciduous): mobility (-1 not measured), six probing depths
    ''' (negative: no reading, -98 bleeding only) and six bleeding flags.</summary>
    Public Class PocketAndMobility
        <XmlAttribute> Public Property FDI As Integer
        <XmlAttribute> Public Property Mobility As Integer = -1
        <XmlAttribute> Public Property EPP As Integer() = {-1, -1, -1, -1, -1, -1}
        <XmlAttribute> Public Property Blood As Boolean() = {False, False, False, False, False, False}
    End Class

    ''' <summary>One tooth's plaque on its four surfaces.</summary>
    Public Class PlaqueScore
        <XmlAttribute> Public Property FDI As Integer
        <XmlAttribute> Public Property PCR As Boolean() = {False, False, False, False}
    End Class
End Class
