Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' DE opens a picture of the YView (AG) X-ray system in that system's viewer: the paths come from
''' BaseSetting, which reads HKLM Software\Cyvinex\YView and the Common.xml of its data folder.
''' (DE's other jobs run inside its WPF windows, which Mono cannot load.)
''' </summary>
Public Class YViewTests
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "yview-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly TW As String = Path.Combine(Folder, "TW")

    Public Sub New()
        Directory.CreateDirectory(TW)
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\YView")
            key.SetValue("BaseFolder", Folder)
            key.SetValue("TW_DATA", TW)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.LocalMachine.DeleteSubKeyTree("Software\Cyvinex\YView", False)
        Directory.Delete(Folder, True)
    End Sub

    Private Sub Common(Xml As String)
        File.WriteAllText(Path.Combine(Folder, "Common.xml"), "<?xml version=""1.0""?><CommonSettingItem>" & Xml & "</CommonSettingItem>")
    End Sub

    <Fact>
    Public Sub ThreeDDataOfAPatientIsFoundByTheYViewNumberingRules()
        Common("<Patientrool>9</Patientrool><Xrool>8</Xrool><TWDataRool>Nhosa</TWDataRool>")
        Using AG As New BaseSetting(True)
            Assert.True(AG.Status)
            Assert.Equal("00000123", AG.GetXPatientNo("123"))
            Assert.Equal(Path.Combine(Folder, "000000123"), AG.GetPatientFolder("123"))
            ' Nhosa keeps 100 patients a folder: 250 is in the third, 42 in the first.
            Assert.Equal(Path.Combine(TW, "WS000002.rvg"), AG.GetTWData(250))
            Assert.Equal(Path.Combine(TW, "WS000000.rvg"), AG.GetTWData(42))
            Assert.True(Directory.Exists(Path.Combine(TW, "WS000002.rvg")))
            Assert.Equal(TW, AG.GetTWData(0))
        End Using
    End Sub

    <Fact>
    Public Sub AnUnreadableCommonXmlLeavesNumbersAsTheyAre()
        Common("<Xrool>eight</Xrool>")
        Using AG As New BaseSetting(True)
            Assert.False(AG.LoadCommonSetting())
            Assert.Equal("123", AG.GetXPatientNo("123"))
            Assert.Equal(TW, AG.GetTWData(250))
        End Using
    End Sub

    <Fact>
    Public Sub AnUnreadableCommonXmlLeavesTheSettingsNotReady()
        Common("<Xrool>eight</Xrool>")
        Using AG As New BaseSetting(True)
            Assert.False(AG.Status)
        End Using
    End Sub
End Class
