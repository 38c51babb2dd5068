' Lets the user start a new note. On load it adds one button per usable template XML under
' Master\KN, sorted by SortNo. A click fills ReturnKnItem, either as a blank note from BS defaults
' or as paper from the chosen template, then closes with True. gr and BS must be set before the
' window loads.
Imports System.Windows
Imports System.Windows.Controls

Public Class WinNew
  Public Property gr As GlobalRegistry
  Public Property BS As BaseSettingInfo
  Public Property ReturnKnItem As KNItem = New KNItem With {.NewFlg = True}

  Private Sub WinNew_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    Dim lst As List(Of KNTemplateItem) = New List(Of KNTemplateItem)
    'Master\KNフォルダのXMLをすべてリストにする
    Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(System.IO.Path.Combine(gr.GetBaseFolder, "Master\KN"))
    ' With no template folder, no template buttons are added.
    If di.Exists = False Then Exit Sub
    Dim fis As System.IO.FileInfo() = di.GetFiles("*.xml")
    For Each fi In fis
      Try
        Dim cn As KNTemplateItem = CType(GlobalRegistry.NXmlClass.LoadXmlClass(fi.FullName, GetType(KNTemplateItem)), KNTemplateItem)
        If cn.MukoFlg = False Then lst.Add(cn)
      Catch ex As Exception
        'Nizugも作られる可能性があるため、エラーの場合は無視
      End Try
    Next
    Dim qlst = From l In lst Order By l.SortNo
    For Each k In qlst
      'Buttonを作る
      Dim btn As Button = New Button With {.Width = 160, .Margin = New Thickness(5), .Height = 32}
      btn.Template = Me.FindResource("ButtonTemplate5")
      btn.Tag = k.Name
      ' Btn_Click reads the template back from DataContext, so these buttons always take the
      ' template branch.
      btn.DataContext = k

      AddHandler btn.Click, AddressOf Btn_Click
      Me.WP.Children.Add(btn)
    Next
  End Sub

  Private Sub Btn_Click(sender As Object, e As RoutedEventArgs)
    Dim b As Button = CType(sender, Button)
    ' Buttons with no DataContext were not made by the loader above and produce a blank note.
    If b.DataContext Is Nothing Then
      '白紙
      If BS.KarteNoteMenuFlg Then
        ReturnKnItem.Name = "ノート" & Now.ToString("yyyy/MM")
      Else
        ReturnKnItem.Name = Now.ToString("yyyy/MM")
      End If
      ReturnKnItem.KbnName = "ノート"
      ReturnKnItem.PaperType = KNPaperTypeEnum.Note
      ReturnKnItem.Width = BS.KarteNoteDefaultWidth
      ReturnKnItem.Height = BS.KarteNoteDefaultHeight
      ' Round-tripping through a string drops the fractional seconds from Now.
      ReturnKnItem.Torokubi = CDate(Now.ToString("yyyy/MM/dd HH:mm:ss"))
      ' Only the first child of WP gets the default ruled lines.
      If (Me.WP.Children.IndexOf(b) = 0) Then
        ReturnKnItem.Line1 = BS.KarteNoteDefaultLine1
        ReturnKnItem.Line2 = BS.KarteNoteDefaultLine2
        ReturnKnItem.Line3 = BS.KarteNoteDefaultLine3
      End If
    Else
      'Template
      Dim template As KNTemplateItem = CType(b.DataContext, KNTemplateItem)

      With ReturnKnItem
        .Name = Now.ToString("yyyy/MM")
        .KbnName = template.Name
        .PaperType = KNPaperTypeEnum.Paper
        .BackImageH = template.ImageH
        .BackImageW = template.ImageW
        .BackImageX = template.ImageX
        .BackImageY = template.ImageY
        ' Path.Combine with a single part yields just the file name, ID plus ".jpg", with no
        ' folder.
        If template.HasImage Then .BackImagePath = System.IO.Path.Combine(New String() {template.ID & ".jpg"})
        .FixSizeFlg = template.FixSizeFlg
        .Height = template.BaseH
        .Width = template.BaseW
        .PrintSIze = template.PrintSIze
        .Torokubi = CDate(Now.ToString("yyyy/MM/dd HH:mm:ss"))
      End With
    End If

    DialogResult = True
  End Sub

End Class
