' Help and layout handlers for the main window: the help buttons open a web address read from
' Url.xml next to the executable or the bundled PDF manual, and other buttons step the thumbnail
' size slider and show or hide the SHyoji panel. When auto layout is switched on
' (CmdLayoutAuto.Tag is "1"), the image list is put in single-selection mode, and AutoLayoutSet
' drops the clicked list image into the lowest-numbered empty slot of DropArea.
Imports System.IO
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Windows.Interop
Imports System.Drawing.Imaging

Imports System.Windows.Threading
Imports Leadtools
Imports Leadtools.Codecs
Imports Leadtools.Windows.Automation
Imports Leadtools.Twain
Imports Leadtools.WinForms
Imports Leadtools.Annotations.Engine
Imports Leadtools.Annotations.Automation
Imports Leadtools.Annotations.WinForms
Imports Leadtools.ImageProcessing
Imports Leadtools.ImageProcessing.Effects
Imports Leadtools.ImageProcessing.Core
Imports Leadtools.ImageProcessing.Color
Imports Leadtools.ImageProcessing.Common
Imports Leadtools.Drawing
Imports Microsoft.Win32
Imports System.Windows.Media.Animation
Imports Leadtools.Document.Writer
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml
Imports Ionic.Zip
Imports System.Diagnostics

Imports System.Data.OleDb.OleDbConnection
Imports CyvinexLib

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    '''HELP
    ''' </summary>
    Private Sub CmdWeb_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdWeb.Click

        ' Url.xml is looked up in the running executable's folder; when loading yields Nothing, a
        ' default UrlItem is used so the Process.Start call below still has an object.
        Dim UrlItem As UrlItem = CType(GlobalRegistry.NXmlClass.LoadXmlClass(IO.Path.Combine(IO.Path.GetDirectoryName(System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName), "Url.xml"), GetType(UrlItem)), UrlItem)
        If UrlItem Is Nothing = True Then
            UrlItem = New UrlItem
        End If

        Try       ''2020-07-04

            ' Process.Start hands the address to the shell's default handler; any exception, such
            ' as an empty or invalid address, is swallowed, so the click simply does nothing.
            System.Diagnostics.Process.Start(UrlItem.TatsujinUrl)


        Catch ex As Exception

        End Try

    End Sub

    Private Sub CmdManual_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmdManual.Click

        ''PDFマニュアル対応
        Try   ''2020-07-04
            ' The manual is resolved under the application folder and opened with the default PDF
            ' handler; failures are ignored in the same way.
            Process.Start(NFil.GetFullPath(gr.GetApplicationFolder(), "doc\Manual.pdf"))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CmdSliMinus_Click(sender As Object, e As RoutedEventArgs) Handles CmdSliMinus.Click
        ' Each click steps the thumbnail size by 5; CmdSliPlus steps it up by the same amount.
        SliThumSize.Value -= 5
    End Sub

    Private Sub CmdSliPlus_Click(sender As Object, e As RoutedEventArgs) Handles CmdSliPlus.Click
        SliThumSize.Value += 5
    End Sub

    Private Sub CmdOClose_Click(sender As Object, e As RoutedEventArgs) Handles CmdOClose.Click
        SHyoji.Visibility = System.Windows.Visibility.Collapsed
    End Sub

    Private Sub CmdScreenSetting_Click(sender As Object, e As RoutedEventArgs) Handles CmdScreenSetting.Click
        SHyoji.Visibility = System.Windows.Visibility.Visible
    End Sub

    Private Sub FIL_VisibleChanged() Handles FIL.IsVisibleChanged


        ' This reads the Visibility property rather than IsVisible, so the mode is only reset when
        ' the list itself is set Visible.
        If Me.FIL.Visibility = System.Windows.Visibility.Visible Then

            ' Auto layout places one image per click, so single selection is used only while the
            ' auto button is shown and switched on; in every other case multi selection is used.
            If Me.CmdLayoutAuto.Visibility = System.Windows.Visibility.Visible AndAlso
                Me.CmdLayoutAuto.Tag = "1" Then
                Me.FIL.SelectedMode = NImageList2.SelectedModeENum.Single
            Else
                Me.FIL.SelectedMode = NImageList2.SelectedModeENum.Multi
            End If

        End If

    End Sub

    Private Sub AutoLayoutSet(sender As Object, e As RoutedEventArgs)

        ' Auto layout runs only when the toggle's Tag is "1".
        If Not Me.CmdLayoutAuto.Tag = "1" Then Return

        Dim imn As Integer = 0
        Dim min As Border = Nothing
        Dim ismin As Boolean = False



        ' Every DropArea child is cast to Border. A Border still holding a TextBlock is an empty
        ' slot numbered by its text, and that text is converted implicitly to Integer.
        For Each bd As Border In Me.DropArea.Children

            If TypeOf bd.Child Is TextBlock = False Then

            Else
                Dim t As TextBlock = CType(bd.Child, TextBlock)
                Dim n As Integer = t.Text
                If ismin = False Then
                    imn = n
                    min = bd
                    ismin = True
                Else
                    ' The strict comparison keeps the first slot on ties. For example, slots "3",
                    ' "1", "2" give min = slot "1", with imn = 1.
                    If imn > n Then
                        imn = n
                        min = bd
                    End If

                End If
            End If
        Next

        If Not min Is Nothing Then


            ' The clicked button's Tag carries the list item, and the cloned image takes the
            ' placeholder TextBlock's size so it fills the same slot.
            Dim srcButton As Button = DirectCast(e.Source, Button)
            Dim newImage As New Image

            If TypeOf srcButton.Tag Is NImageList.ImageListItem Then
                Dim item2 = CType(srcButton.Tag, NImageList.ImageListItem)

                newImage.Tag = item2
                newImage.Source = item2.Image.Source.Clone()

                Dim t As TextBlock = CType(min.Child, TextBlock)
                newImage.Width = t.Width
                newImage.Height = t.Height

                ' Replacing the TextBlock removes this slot from later scans, so the next click
                ' fills the next-lowest number.
                min.Child = newImage
            

            ElseIf TypeOf srcButton.Tag Is NImageList2.ImageListItem Then
                Dim item2 = CType(srcButton.Tag, NImageList2.ImageListItem)

                newImage.Tag = item2
                newImage.Source = item2.Image.Source.Clone()

                Dim t As TextBlock = CType(min.Child, TextBlock)
                newImage.Width = t.Width
                newImage.Height = t.Height

                min.Child = newImage
            End If


            ' Both the Border and the new Image get the drag handlers so that drops onto a filled
            ' slot reach Image_DragEnter and Image_Drop.
            AddHandler min.DragEnter, AddressOf Image_DragEnter
            AddHandler min.Drop, AddressOf Image_Drop
            AddHandler newImage.DragEnter, AddressOf Image_DragEnter
            AddHandler newImage.Drop, AddressOf Image_Drop


        End If
    End Sub


End Class
