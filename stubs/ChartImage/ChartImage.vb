' Stand-in for the chart programs that part 004's "rebuild exam images" starts from InstallDir and
' that are not in the repo: Plaque.exe, Pocket.exe, KokuJyoho.exe, EuroPerio.exe and Quotation.exe,
' this one program copied under each name. "/c <chart no.> /d <yyyy/MM/dd> /a [/i <no.>]" asks the
' program to redraw that exam's chart image; the stand-in draws nothing. It answers 0 when the
' exam's record, <patient>\Clinical\<KIND><yyyyMMdd>*.xml, is there, and 1 when it is not.
Imports System.IO

Module ChartImage
    Function Main(args As String()) As Integer
        Dim Kinds As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"Plaque", "PLAQUE"}, {"Pocket", "POCKET"}, {"KokuJyoho", "KOKU"}, {"EuroPerio", "EURO"}, {"Quotation", "QUOTATION"}}
        Dim Kind As String = Nothing
        Dim Arg = Function(o As String) args.SkipWhile(Function(a) Not a.Equals(o, StringComparison.OrdinalIgnoreCase)).ElementAtOrDefault(1)
        Dim Day As Date
        If Not Kinds.TryGetValue(Path.GetFileNameWithoutExtension(Reflection.Assembly.GetEntryAssembly.Location), Kind) _
            OrElse Arg("/c") Is Nothing OrElse Not Date.TryParse(Arg("/d"), Day) Then Return 1
        Dim gr As New GlobalRegistry(False, True)
        Dim Clinical As String = Path.Combine(gr.GetBaseFolder, Arg("/c"), "Clinical")
        If Directory.Exists(Clinical) AndAlso Directory.GetFiles(Clinical, Kind & Day.ToString("yyyyMMdd") & "*.xml").Length > 0 Then Return 0
        Console.WriteLine(Kind & Day.ToString("yyyyMMdd") & " of " & Arg("/c") & " not found")
        Return 1
    End Function
End Module
