Imports System.IO
Imports Microsoft.Win32
Imports Xunit

' The registry is shared by the whole test run, so tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A data folder of the test's own, holding a BS.xml with the given numbering rule, that
''' HKLM Software\Cyvinex\DE\BaseFolder points at while the test runs.
''' </summary>
Public Class TestBase
    Implements IDisposable

    Public ReadOnly Folder As String

    Public Sub New(Optional PatientRool As GlobalBase.PatientRoolEnum = GlobalBase.PatientRoolEnum.NONE)
        Folder = Path.Combine(Path.GetTempPath(), "cyvinex-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        Dim BS As New BaseSettingInfo With {.PatientRool = PatientRool}
        GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(Folder, "BS.xml"), BS, GetType(BaseSettingInfo))
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE")
            key.SetValue("BaseFolder", Folder)
            key.DeleteValue("PICTURE_INDEX_FLG", False)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub
End Class
