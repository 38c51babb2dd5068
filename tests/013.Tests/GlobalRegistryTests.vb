Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class GlobalRegistryTests

    <Theory>
    <InlineData(GlobalBase.PatientRoolEnum.NONE, "034", "034", "034")>
    <InlineData(GlobalBase.PatientRoolEnum.NONE, "abc", "abc", "0")>
    <InlineData(GlobalBase.PatientRoolEnum.K10, "34", "0000000034", "0000000034")>
    <InlineData(GlobalBase.PatientRoolEnum.K10_FREE, "0034", "34", "34")>
    Public Sub PatientNumberAndFolderFollowTheNumberingRule(Rool As GlobalBase.PatientRoolEnum, ID As String, No As String, FolderName As String)
        Using base As New TestBase(Rool)
            Dim gr As New GlobalRegistry(False, True)
            Assert.Equal(No, gr.GetPatientNo(ID))
            Dim Folder As String = gr.GetPatientFolder(ID)
            Assert.Equal(Path.Combine(base.Folder, FolderName), Folder)
            Assert.True(Directory.Exists(Folder))
        End Using
    End Sub

    <Fact>
    Public Sub PatientCardIsSavedUnderThePaddedNumberAndReadBack()
        Using base As New TestBase(GlobalBase.PatientRoolEnum.K10)
            Dim gr As New GlobalRegistry(False, True)
            Assert.True(gr.SetKanjya(New KanjyaItem With {.KaruteNo = "34", .KanjyaMei = "山田 花子", .Sex = 2}))
            Assert.True(File.Exists(Path.Combine(base.Folder, "0000000034", "KI0000000034.xml")))

            Dim KI As KanjyaItem = gr.GetKanjya("034")
            Assert.Equal("0000000034", KI.KaruteNo)
            Assert.Equal("山田 花子", KI.KanjyaMei)
            Assert.Equal("女性", KI.SexName)

            Dim Unknown As KanjyaItem = gr.GetKanjya("35")
            Assert.Equal("0000000035", Unknown.KaruteNo)
            Assert.Equal("", Unknown.KanjyaMei)
        End Using
    End Sub

    <Fact>
    Public Sub SavingWithBackupKeepsTheEarlierVersionsAndBadFilesLoadAsNothing()
        Using base As New TestBase()
            Dim FileName As String = Path.Combine(base.Folder, "m", "KI1.xml")
            For Each Name As String In {"A", "B", "C"}
                Assert.True(GlobalRegistry.NXmlClass.SaveXmlClass(FileName, New KanjyaItem With {.KanjyaMei = Name}, GetType(KanjyaItem), True))
            Next
            Dim Load = Function(f As String) CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(base.Folder, "m", f), GetType(KanjyaItem)), KanjyaItem)
            Assert.Equal("C", Load("KI1.xml").KanjyaMei)
            Assert.Equal("B", Load("KI1_1.xml").KanjyaMei)
            Assert.Equal("A", Load("KI1_2.xml").KanjyaMei)

            File.WriteAllText(FileName, "<KanjyaItem><KaruteNo>")
            Assert.Null(Load("KI1.xml"))
            Assert.Null(Load("missing.xml"))
        End Using
    End Sub

    <Fact>
    Public Sub SavedImageInfoIsIndexedOnceInThePatientListWhenTheIndexIsOn()
        Using base As New TestBase()
            Registry.LocalMachine.CreateSubKey("Software\Cyvinex\DE").SetValue("PICTURE_INDEX_FLG", 1)
            Dim gr As New GlobalRegistry(False, True)
            Dim FileName As String = Path.Combine(base.Folder, "7", "DE", "a.xml")
            ' The entry as a Windows data folder's PL.xml has it, with "\".
            Dim Windows As New List(Of ImageInfomation) From {New ImageInfomation With {.KNo = "7", .RelativeXMLFileName = "7\DE\a.xml"}}
            Assert.True(GlobalRegistry.NXmlClass.SaveXmlClass(Path.Combine(base.Folder, "7", "PL.xml"), Windows, GetType(List(Of ImageInfomation))))
            For Each Biko As String In {"first", "second"}
                Dim II As New ImageInfomation With {.KNo = "7", .Biko = Biko}
                Assert.True(GlobalRegistry.NXmlClass.SaveXmlClass(FileName, II, GetType(ImageInfomation), False, gr))
            Next
            Dim Index = CType(GlobalRegistry.NXmlClass.LoadXmlClass(Path.Combine(base.Folder, "7", "PL.xml"), GetType(List(Of ImageInfomation))), List(Of ImageInfomation))
            Assert.Equal("second", Assert.Single(Index).Biko)
        End Using
    End Sub

    <Fact>
    Public Sub LicenceIsRefusedWithoutAValidIinXml()
        Using base As New TestBase()
            Dim gr As New GlobalRegistry(False, True)
            Assert.False(gr.CheckLicense())

            File.WriteAllText(Path.Combine(base.Folder, "Iin.xml"), "not encrypted")
            Assert.False(gr.CheckLicense())

            Assert.True(gr.SetIinInfo(New IINInfo With {.PID = "011234567890", .YukoKigen = Today.AddDays(-1)}))
            Assert.Equal("011234567890", gr.GetIinInfo().PID)
            Assert.False(gr.CheckLicense())
        End Using
    End Sub

    <Fact>
    Public Sub ReadModeWithoutTheProductKeyHasNoBaseFolder()
        Registry.LocalMachine.DeleteSubKeyTree("Software\Cyvinex\DE", False)
        Assert.Equal("", New GlobalRegistry().GetBaseFolder())
    End Sub

    <Fact>
    Public Sub ReiwaYearsBecomeWesternYears()
        Using New TestBase()
            Assert.Equal(2024, New GlobalRegistry().ChangeNengo("令和", 6))
        End Using
    End Sub

    <Fact>
    Public Sub TextIsCutToTheLongestShiftJisPrefixThatFitsAndAtWholeLineBreaks()
        Assert.Equal("あい", NStr.SizeChange("あいう", 4))
        Assert.Equal("aあ", NStr.SizeChangeByMoji("aあb", 3))
        Assert.Equal("あいう" & vbCrLf & "え", NStr.StrSetCrlf("あいうえ", 6))
        Assert.Equal("a", NStr.StrCutByCrlf("a" & vbCrLf & "b" & vbCrLf & "c", 1))
    End Sub
End Class
