Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' ModMain.Main as the calling program starts it, with Plus5's InstallDir (where PTrans.ini is
''' written) in a folder of the test's own. The rows of the made records differ in every tooth, so a
''' key that reads the wrong row shows.
''' </summary>
Public Class PTransTests
    Implements IDisposable

    Private ReadOnly Base As New TestBase()
    Private ReadOnly Install As String = Path.Combine(Base.Folder, "plus")
    Private ReadOnly Ini As New NIni(Path.Combine(Install, "PTrans.ini"))
    Private ReadOnly Clinical As String = Path.Combine(Base.Folder, "12", "Clinical")

    Public Sub New()
        Directory.CreateDirectory(Install)
        Directory.CreateDirectory(Clinical)
        SetInstallDir(Install)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Base.Dispose()
    End Sub

    Private Shared Sub SetInstallDir(Folder As String)
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\Plus5")
            k.SetValue("InstallDir", Folder)
            k.Flush()
        End Using
    End Sub

    ''' <summary>Runs the exporter and returns what it printed.</summary>
    Private Shared Function Export(ParamArray Args As String()) As String
        Dim Out As New StringWriter
        Dim Was As TextWriter = Console.Out
        Console.SetOut(Out)
        Try
            ModMain.Main(Args)
        Finally
            Console.SetOut(Was)
        End Try
        Return Out.ToString.Trim
    End Function

    ''' <summary>Row n of a pocket record: two digits a tooth, n plus the tooth's place.</summary>
    Private Shared Function Depths(n As Integer) As String
        Return String.Concat(Enumerable.Range(0, 50).Select(Function(t) ((n + t) Mod 10).ToString("D2")))
    End Function

    ''' <summary>Row n of bleeding or pus flags: one digit a tooth, set every n-th tooth.</summary>
    Private Shared Function Flags(n As Integer) As String
        Return String.Concat(Enumerable.Range(0, 50).Select(Function(t) If(t Mod n = 0, "1", "0")))
    End Function

    Private Sub SavePocket(Mode As PocketModeEnum, Optional Kensashi As String = Nothing)
        Dim P As New PocketItem With {.PMode = Mode, .BMode = PocketBloodModeEnum.PocketBloodBui, .KensashiSave = If(Kensashi, New String("2"c, 50)), .DoyoSave = New String("1"c, 50)}
        P.PocketSave(0) = "" : P.SyuketsuSave(0) = "" : P.HainoSave(0) = ""
        For n As Integer = 1 To 6
            P.PocketSave(n) = Depths(n)
            P.SyuketsuSave(n) = Flags(n + 1)
            P.HainoSave(n) = Flags(8 - n)
        Next
        GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(Clinical, "POCKET20240301.xml"), P, GetType(PocketItem))
    End Sub

    Private Sub SavePlaque()
        Dim P As New PlaqueItem With {.PMode = PlaqueModeEnum.Tsuho, .KensashiSave = New String("1"c, 20) & New String("2"c, 20) & New String("3"c, 10),
            .StartTime = #3/1/2024 9:30:00 AM#, .TantoIshi = "歯科 医師"}
        P.PlaqueSave(0) = ""
        For n As Integer = 1 To 5
            P.PlaqueSave(n) = New String(CChar(CStr(n)), 50)
        Next
        GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(Clinical, "PLAQUE20240301.xml"), P, GetType(PlaqueItem))
    End Sub

    <Fact>
    Public Sub PlaqueIsExportedAndTheMissingPocketReported()
        SavePlaque()
        Assert.Equal("", Export("12", "20240301", "1", "0"))
        Assert.Equal({"12", "2024/03/01", "999"}, {Ini.GetIniString("GLOBAL", "KNO"), Ini.GetIniString("GLOBAL", "DATE"), Ini.GetIniString("GLOBAL", "ERROR")})
        Assert.Equal({"1", "0"}, {Ini.GetIniString("RETURN", "PLAQUE"), Ini.GetIniString("RETURN", "POCKET")})
        Assert.Equal(New String("0"c, 20) & New String("1"c, 20) & New String("2"c, 10), Ini.GetIniString("PLAQUE", "SHISHIKI"))
        Assert.Equal(New String("3"c, 50), Ini.GetIniString("PLAQUE", "P3"))
        Assert.Equal({"1", "09:30", "00:00", "歯科 医師"}, {Ini.GetIniString("PLAQUE", "SOKUTEIHO"), Ini.GetIniString("PLAQUE", "S_TIME"), Ini.GetIniString("PLAQUE", "E_TIME"), Ini.GetIniString("PLAQUE", "DR_NAME")})
        Assert.Contains("DR_NAME=歯科 医師" & vbCrLf, File.ReadAllText(Path.Combine(Install, "PTrans.ini"), Text.Encoding.GetEncoding(932)))
    End Sub

    <Fact>
    Public Sub FourPointPocketFillsEveryFormFromItsFourRows()
        SavePocket(PocketModeEnum.Mode4)
        Assert.Equal("", Export("12", "2024/03/01"))
        Assert.Equal({"0", "1", "4"}, {Ini.GetIniString("RETURN", "PLAQUE"), Ini.GetIniString("RETURN", "POCKET"), Ini.GetIniString("POCKET", "SOKUTEIHO")})
        Assert.Equal("", Ini.GetIniString("PLAQUE", "P1"))
        Assert.Equal(Depths(4), Ini.GetIniString("POCKET", "4P4"))
        Assert.Equal({Depths(1), Depths(1), Depths(4), Depths(3)}, {"6P1", "6P4", "6P5", "6P6"}.Select(Function(k) Ini.GetIniString("POCKET", k)))
        Assert.Equal({Flags(5), Flags(4)}, {Ini.GetIniString("POCKET", "6S5"), Ini.GetIniString("POCKET", "6H5")})
        Assert.Equal(String.Concat(Enumerable.Range(0, 50).Select(Function(t) Enumerable.Range(1, 6).Max(Function(n) (n + t) Mod 10).ToString("D2"))), Ini.GetIniString("POCKET", "1P"))
    End Sub

    <Fact>
    Public Sub SixPointPocketMergesItsRowsForTheFourPointFormBesideThePlaque()
        SavePlaque()
        SavePocket(PocketModeEnum.Mode6)
        Assert.Equal("", Export("12", "20240301"))
        Assert.Equal({"1", "1", "6"}, {Ini.GetIniString("RETURN", "PLAQUE"), Ini.GetIniString("RETURN", "POCKET"), Ini.GetIniString("POCKET", "SOKUTEIHO")})
        Assert.Equal(String.Concat(Enumerable.Range(0, 50).Select(Function(t) Math.Max((1 + t) Mod 10, (4 + t) Mod 10).ToString("D2"))), Ini.GetIniString("POCKET", "4P1"))
        Assert.Equal({Depths(2), Depths(5)}, {Ini.GetIniString("POCKET", "4P2"), Ini.GetIniString("POCKET", "4P4")})
        Assert.Equal({Flags(6), Flags(3)}, {Ini.GetIniString("POCKET", "4S4"), Ini.GetIniString("POCKET", "4H4")})
        Assert.Equal(String.Concat(Enumerable.Range(0, 50).Select(Function(t) If(t Mod 2 = 0 OrElse t Mod 5 = 0, "1", "0"))), Ini.GetIniString("POCKET", "4S1"))
        Assert.Equal(Enumerable.Range(1, 6).Select(Function(n) Depths(n)), Enumerable.Range(1, 6).Select(Function(n) Ini.GetIniString("POCKET", "6P" & n)))
    End Sub

    <Fact>
    Public Sub OnePointPocketRepeatsItsRowInEveryForm()
        SavePocket(PocketModeEnum.Mode1)
        Export("12", "20240301")
        Assert.Equal("1", Ini.GetIniString("POCKET", "SOKUTEIHO"))
        Assert.All({"1P", "4P2", "6P6"}, Sub(k) Assert.Equal(Depths(1), Ini.GetIniString("POCKET", k)))
        Assert.Equal(Flags(2), Ini.GetIniString("POCKET", "6S3"))
    End Sub

    <Fact>
    Public Sub EachFailureGivesItsCode()
        SavePocket(PocketModeEnum.Mode6, New String("2"c, 10))
        Assert.Equal("114", Export("12", "20240301"))
        Assert.Equal("114", Ini.GetIniString("GLOBAL", "ERROR"))
        Assert.Equal("108", Export("", "20240301"))
        Assert.Equal("103", Export("12", "2024-13-45"))
        Assert.Equal("103", Ini.GetIniString("GLOBAL", "ERROR"))
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE")
            k.SetValue("BaseFolder", Path.Combine(Base.Folder, "gone"))
            k.Flush()
        End Using
        Assert.Equal("101", Export("12", "20240301"))
        SetInstallDir(Path.Combine(Base.Folder, "gone"))
        Assert.Equal("102", Export("12", "20240301"))
    End Sub
End Class
