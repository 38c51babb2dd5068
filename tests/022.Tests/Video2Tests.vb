Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' The compare window's work that needs no window (its players and lists are WPF, which Mono
''' cannot run): the standard video list in Master\StdMovie.xml and the loop settings.
''' </summary>
Public Class Video2Tests
    Private Shared Function Standard(base As TestBase, ParamArray Videos As String()) As GlobalRegistry
        Directory.CreateDirectory(Path.Combine(base.Folder, "Master", "Std"))
        File.WriteAllText(Path.Combine(base.Folder, "Master", "Std", "a.mp4"), "")
        File.WriteAllText(Path.Combine(base.Folder, "Master", "Std", "c.mp4"), "")
        Dim gr As New GlobalRegistry(False, True, False, False)
        StdMovieList.Save(gr, Videos.Select(Function(v) New StdMovie With {.Video = v}).ToList)
        Return gr
    End Function

    Private Shared Function Listed(gr As GlobalRegistry) As String()
        Dim VL = DirectCast(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(gr.GetBaseFolder, "Master", "StdMovie.xml"), GetType(List(Of StdMovie))), List(Of StdMovie))
        Return VL.Select(Function(m) m.Video).ToArray
    End Function

    <Fact>
    Public Sub TheStandardListKeepsTheVideosThatAreThereAndIsRewrittenWithoutTheOthers()
        Using base As New TestBase()
            Dim gr = Standard(base, "Master\Std\a.mp4", "Master\Std\b.mp4", "Master\Std\c.mp4")
            Assert.Equal({"Master\Std\a.mp4", "Master\Std\c.mp4"}, StdMovieList.Load(gr).Select(Function(m) m.Video))
            Assert.Equal({"Master\Std\a.mp4", "Master\Std\c.mp4"}, Listed(gr))
            ' No list file: no standard videos, and no file is made.
            File.Delete(Path.Combine(base.Folder, "Master", "StdMovie.xml"))
            Assert.Empty(StdMovieList.Load(gr))
            Assert.False(File.Exists(Path.Combine(base.Folder, "Master", "StdMovie.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub ARemovedStandardVideoIsLeftOutOfTheListWhenSaved()
        Using base As New TestBase()
            Dim gr = Standard(base, "Master\Std\a.mp4", "Master\Std\c.mp4")
            Dim VL = StdMovieList.Load(gr)
            VL.Remove(VL.First)
            StdMovieList.Save(gr, VL)
            Assert.Equal({"Master\Std\c.mp4"}, Listed(gr))
        End Using
    End Sub

    <Fact>
    Public Sub TheLoopSettingsStartOnOnAFreshMachineAndAreKept()
        Registry.CurrentUser.DeleteSubKeyTree("Software\Cyvinex\DE\Temp", False)
        ' As the window reads them on opening and writes them on closing.
        Assert.Equal("1", Functions.GetRegData("MOVIE2_LOOP1", "1"))
        Functions.SetRegData("MOVIE2_LOOP1", "0", RegistryValueKind.String)
        Assert.Equal("0", Functions.GetRegData("MOVIE2_LOOP1", "1"))
    End Sub
End Class
