Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' The registration window on a clinic licence that the test makes: an expired one, which no
''' licence check passes. Every registration is refused and leaves it as it was.
''' </summary>
Public Class LicenseRegistTests
    Implements IDisposable

    Private ReadOnly Base As New TestBase()
    Private ReadOnly Service As ServiceModel.ServiceHost
    Private ReadOnly Clinic As New IINInfo With {.Name = "Sakura Dental", .TEL = "03-1234-5678", .PID = "AB0000001234", .ZIP = "1000001", .YukoKigen = #2020/01/01#}
    Private ReadOnly Before As Dictionary(Of String, Byte())

    ''' <summary>
    ''' Under xunit the test's AppDomain has no entry assembly. Once Mono's System.Web has run
    ''' (HttpUtility, for the QR code) it answers configuration from a system that does not see
    ''' the App.config with the service endpoint, so the first one is put back after the window
    ''' has loaded.
    ''' </summary>
    Private Shared ReadOnly ConfigSystem As Reflection.FieldInfo = GetType(Configuration.ConfigurationManager).GetField("configSystem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
    Private Shared ReadOnly AppConfig As Object = InitConfig()

    Private Shared Function InitConfig() As Object
        Configuration.ConfigurationManager.GetSection("system.serviceModel/client")
        Return ConfigSystem.GetValue(Nothing)
    End Function

    Public Sub New()
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE")
            key.SetValue("InstallDir", AppDomain.CurrentDomain.BaseDirectory)
        End Using
        Assert.True(New GlobalRegistry(False).SetIinInfo(Clinic))
        Dim setting As String = Path.Combine(Base.Folder, "It6wapp.xml")
        File.WriteAllText(setting, "<It6wappSetting><Url>http://127.0.0.1:18733/It6wapp</Url></It6wappSetting>")
        Service = It6wappHost.Open(setting)
        Before = Licence(Base.Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Service.Close()
        Base.Dispose()
    End Sub

    Private Shared Function Licence(ByVal Folder As String) As Dictionary(Of String, Byte())
        Return {"Iin.xml", "i.xml", "k.xml"}.ToDictionary(Function(n) n, Function(n) File.ReadAllBytes(Path.Combine(Folder, n)))
    End Function

    Private Sub AssertLicenceAsBefore()
        Dim now = Licence(Base.Folder)
        For Each n In Before.Keys
            Assert.Equal(Before(n), now(n))
        Next
    End Sub

    ''' <summary>Runs a job on the window and returns the messages it showed.</summary>
    Private Function Job(ByVal Act As Action(Of FrmMain)) As List(Of String)
        Dim f As New FrmMain
        Using d As New Dialogs(f)
            f.Show()
            ConfigSystem.SetValue(Nothing, AppConfig)
            Act(f)
            Dim shown As New List(Of String)(d.Seen)
            f.Close()
            f.Dispose()
            Return shown
        End Using
    End Function

    ''' <summary>A .tprt licence file: i.xml, k.xml and Iin.xml of another clinic's licence.</summary>
    Private Function LicenceFile(ByVal Other As IINInfo, ByVal ParamArray Names As String()) As String
        Dim folder As String = Path.Combine(Base.Folder, "other")
        Directory.CreateDirectory(folder)
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE")
            key.SetValue("BaseFolder", folder)
            Call New GlobalRegistry(False).SetIinInfo(Other)
            key.SetValue("BaseFolder", Base.Folder)
        End Using
        Dim tprt As String = Path.Combine(Base.Folder, "licence.tprt")
        Using z As New Ionic.Zip.ZipFile()
            z.Password = "t6resultfile"
            For Each n In Names
                z.AddFile(Path.Combine(folder, n), "")
            Next
            z.Save(tprt)
        End Using
        Return tprt
    End Function

    <Fact>
    Public Sub InternetRegistrationIsRefusedByTheService()
        Dim shown = Job(Sub(f) f.CmdNet.PerformClick())

        Assert.Equal("エラーが発生し、登録できませんでした。(ErrCode99)", shown.Single)
        AssertLicenceAsBefore()
    End Sub

    <Fact>
    Public Sub AnotherClinicsLicenceFileIsRefused()
        Dim tprt As String = LicenceFile(New IINInfo With {.Name = "Other Dental", .TEL = Clinic.TEL, .PID = Clinic.PID, .YukoKigen = #2020/01/01#}, "i.xml", "k.xml", "Iin.xml")

        Dim shown = Job(Sub(f)
                            f.OFD.FileName = tprt
                            f.CmdLicense.PerformClick()
                        End Sub)

        Assert.Equal({"ライセンスファイルが正しくありません", "ライセンスファイルの登録に失敗しました"}, shown)
        AssertLicenceAsBefore()
    End Sub

    <Fact>
    Public Sub LicenceFilesWithoutOrWithAnUnreadableIinLeaveTheLicenceAsItWas()
        Dim tprt As String = LicenceFile(Clinic, "i.xml", "k.xml")
        Dim shown = Job(Sub(f)
                            f.OFD.FileName = tprt
                            f.CmdLicense.PerformClick()
                        End Sub)
        Assert.Equal({"ライセンスファイルの登録に失敗しました"}, shown)
        AssertLicenceAsBefore()

        ' Keys of one licence with the Iin.xml of another: it cannot be read.
        tprt = LicenceFile(Clinic, "i.xml", "k.xml")
        Using z As New Ionic.Zip.ZipFile(tprt)
            z.Password = "t6resultfile"
            z.AddFile(Path.Combine(Base.Folder, "Iin.xml"), "")
            z.Save()
        End Using
        shown = Job(Sub(f)
                        f.OFD.FileName = tprt
                        f.CmdLicense.PerformClick()
                    End Sub)
        Assert.Equal({"ライセンスファイルが正しくありません", "ライセンスファイルの登録に失敗しました"}, shown)
        AssertLicenceAsBefore()
    End Sub

    <Fact>
    Public Sub AMadeCodeIsRefused()
        Dim shown = Job(Sub(f)
                            f.t1.Text = "1234" : f.t2.Text = "5678" : f.t3.Text = "90AB" : f.t4.Text = "CDEF"
                            f.CmdCode.PerformClick()
                        End Sub)

        Assert.Equal("このコードはご利用になれません(E=11)", shown.Single)
        AssertLicenceAsBefore()
    End Sub

    <Fact>
    Public Sub CodesThatAreNotSixteenHexDigitsAreRejectedBeforeDecoding()
        For Each code In {{"1234", "5678", "90AB", "CDEZ"}, {"1234", "5678", "90AB", "CD F"}}
            Dim shown = Job(Sub(f)
                                f.t1.Text = code(0) : f.t2.Text = code(1) : f.t3.Text = code(2) : f.t4.Text = code(3)
                                f.CmdCode.PerformClick()
                            End Sub)
            Assert.Equal("コードが正しくありません", shown.Single)
        Next
    End Sub

    ''' <summary>Typed as the window shows it, with dashes: each box passes on after four characters.</summary>
    <Fact>
    Public Sub ADashIsDroppedAndAnEmptiedBoxStaysEmpty()
        Job(Sub(f)
                f.t1.Focus()
                For Each c In "0105-3000"
                    CType(f.ActiveControl, TextBox).Text &= c
                Next
                Assert.Equal({"0105", "3000", ""}, {f.t1.Text, f.t2.Text, f.t3.Text})
                f.t2.Text = ""
                Assert.Equal("", f.t2.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub TheFaxFormIsPrintedWithThePcAndTheQrCodeCarriesTheKeys()
        Dim ps As String = Path.Combine(Base.Folder, "fax.ps")
        Dim url As String = Nothing
        Job(Sub(f)
                url = New ZXing.BarcodeReader().Decode(CType(f.QR.Image, Drawing.Bitmap)).Text
                f.PD.PrinterSettings.PrintToFile = True
                f.PD.PrinterSettings.PrintFileName = ps
                f.PD.Print()
            End Sub)

        Dim k As Byte() = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(Base.Folder, "k.xml"), GetType(Byte())), Byte())
        Assert.StartsWith("https://plus.cyvinex.example/regist/?k=" & Web.HttpUtility.UrlEncode(Convert.ToBase64String(k)) & "&i=", url)
        Assert.EndsWith("&p=AB0000001234&t=03-1234-5678&n=Sakura+Dental", url)

        Dim text As String
        Using gs As Process = Process.Start(New ProcessStartInfo("gs", "-q -dNOPAUSE -dBATCH -sDEVICE=txtwrite -sOutputFile=- """ & ps & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            text = gs.StandardOutput.ReadToEnd()
            gs.WaitForExit()
        End Using
        text = String.Join(" ", text.Split({" "c, vbLf(0), vbCr(0)}, StringSplitOptions.RemoveEmptyEntries))
        Assert.Contains("Sakura Dental", text)
        ' The date (yyyy年M月d日), whose kanji may come out apart from its digits.
        Assert.Matches(Today.Year & "\D+" & Today.Month & "\D+" & Today.Day & "\D", text)
        Assert.Contains("AB00-0000-1234", text)
        Dim cpu As String = File.ReadLines("/proc/cpuinfo").First(Function(l) l.StartsWith("model name")).Split(":"c)(1)
        Assert.Contains(String.Join(" ", cpu.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)), text)
        Assert.Matches("Memory : \d+MB", text)
    End Sub
End Class
