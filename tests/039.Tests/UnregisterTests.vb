Imports System.IO
Imports Xunit

Public Class UnregisterTests

    ''' <summary>
    ''' Mono has no System folder, so the libraries are named without one and looked up in the
    ''' current folder, which holds all but ltmm175.dll; regsvr32's stand-in is found on PATH.
    ''' </summary>
    <Fact>
    Public Sub EachFilterIsHandedToRegsvr32AndAFailureIsReported()
        Dim Bin As String = AppDomain.CurrentDomain.BaseDirectory
        Dim Log As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "regsvr32.log")
        Dim Sys As String = Path.Combine(Path.GetTempPath(), "cyvinex-" & Guid.NewGuid.ToString("N"))
        Dim Filters As String() = {"DSKernel2", "LDECSCR2", "LDecVorbis", "LENCSCR2", "LEncVorbis", "LMACalBk", "LMAChrs", "LMAConv", "LMAEcho", "LMAFlng", "LMAMpgCnv", "LMAPhase", "LMAVol", "LMAVUMeter", "LMOggMux", "LMOggSpl", "LMVAdd", "LMVAutoCont", "LMVAutoInt", "LMVAutoLvl", "LMVClr", "LMVClrRp", "LMVDblck", "LMVEdgEnh", "LMVEmbs", "LMVGamma", "LMVMiscFX", "LMVMosc", "LMVMtnFX", "LMVRGBxf", "LMVYUVxf", "LMWMReader", "ltmm175", "LCODCJ2K2", "LCodcCMP2"}
        Directory.CreateDirectory(Sys)
        For Each f In Filters.Where(Function(n) n <> "ltmm175")
            File.WriteAllText(Path.Combine(Sys, f & ".dll"), "")
        Next
        File.Delete(Log)
        Environment.SetEnvironmentVariable("PATH", Bin & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Dim Dir As String = Environment.CurrentDirectory
        Dim Out As New StringWriter, OldOut = Console.Out
        Environment.CurrentDirectory = Sys
        Console.SetOut(Out)
        Try
            ModMain.Main()
        Finally
            Console.SetOut(OldOut)
            Environment.CurrentDirectory = Dir
            Directory.Delete(Sys, True)
        End Try

        Assert.Equal(Filters.Select(Function(n) "/u /s " & n & ".dll"), File.ReadAllLines(Log))
        Assert.Equal("ltmm175.dll の登録を解除できませんでした (regsvr32 3)", Out.ToString.Trim)
    End Sub
End Class
