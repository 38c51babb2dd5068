Imports System.IO
Imports Xunit

Public Class BatchImportTests

    <Fact>
    Public Sub PicImport2IsStartedFromItsFolderOncePerBatchWithoutOverlap()
        Using base As New TestBase()
            Dim src = Path.Combine(base.Folder, "src")
            For k = 1 To 7
                Directory.CreateDirectory(Path.Combine(src, k.ToString))
                SavePicture(Path.Combine(src, k.ToString, "a.jpg"))
            Next
            ' Patient 4 starts the second batch; its error would be logged once by each batch that
            ' imports it.
            File.WriteAllText(Path.Combine(src, "4", "bad.jpg"), "broken")

            ' Started from another folder than its own, as from a shortcut.
            Directory.SetCurrentDirectory(src)
            Using f As New FrmMain
                f.Show()
                f.TxtParent.Text = src
                f.TxtTani.Text = "3"
                f.TxtLastKno.Text = "8"
                Using New Dialogs(f)
                    f.BtnImport.PerformClick()
                End Using
            End Using

            For k = 1 To 7
                Assert.Equal(2, Directory.GetFiles(Path.Combine(base.Folder, k.ToString, "Import")).Length)
            Next
            Assert.Equal({"Pic" & Today.ToString("yyyyMMdd") & "-1.txt"}, Directory.GetFiles(Path.Combine(base.Folder, "LOG", "Import")).Select(Function(p) Path.GetFileName(p)))
        End Using
    End Sub
End Class
