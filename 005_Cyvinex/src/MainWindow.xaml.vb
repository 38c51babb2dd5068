' Code-behind for the main window: it fills the FIL list from a folder, lays out picture slots for
' a template, and looks up image-system data for the current patient. BrowseFolder gathers files
' whose extensions are in Extensions and lists them newest first. Picture files are added by their
' own path; other files get a shell thumbnail saved as a JPEG by SetTempFile. SetLayout rebuilds
' the DropArea canvas with one bordered Image per template position and wires the drag-drop and
' mouse handlers. The two lookup functions read an INI file or the registry, then query an OLE DB
' database for the patient given by gr.GetPatientNo(KI.KaruteNo).
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Security.AccessControl
Imports System.Windows.Threading
Imports Leadtools.Codecs
Imports Leadtools.Twain
Imports Leadtools
Imports Microsoft.WindowsAPICodePack.Shell
Imports System.Threading

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region " Member Variables and Properties "
    Public WithEvents Tim As DispatcherTimer
    Public gr As GlobalRegistry
    Public BS As BaseSettingInfo
    Public UI As UIHelper
    Private AGBS As BaseSetting
    Public KI As KanjyaItem
    Private Codec As RasterCodecs

#End Region

#Region " VBで必要なおまじない1 Compornent and Timer Part "

    Private Sort As Integer
    Private AppPath As String
    Private NewInstance As String()
    Private DCRunFlg As Boolean
    Private AGMode As Boolean
    Private WinHandle As Integer

    Private twainAvailable As Boolean
    Public WithEvents twainSession As TwainSession
    ''' <summary>
    ''' Lowercase extensions with a leading dot; BrowseFolder compares them for exact equality
    ''' against each file's lowercased extension.
    ''' </summary>
    Private Extensions As List(Of String)
    Private TempFolder As String
    ''' <summary>
    ''' Folder where SetTempFile writes thumbnail JPEGs.
    ''' </summary>
    Private TempPictureFolder As String
    Private MenuHeight As Integer
    Public IInfo As IINInfo

    ''' <summary>
    ''' Saves the shell's extra-large thumbnail as a JPEG in TempPictureFolder, e.g. report.pdf
    ''' becomes report.pdf.jpg.
    ''' </summary>
    Private Function SetTempFile(ByVal fn As String) As String
        Dim FI As New System.IO.FileInfo(fn)

        Try
            Dim BMP As System.Drawing.Bitmap
            ' The ShellFile is disposed right away, but the bitmap taken from it stays in use and
            ' is disposed by the Using block below once saved.
            Using SF As ShellFile = ShellFile.FromFilePath(FI.FullName)
                BMP = SF.Thumbnail.ExtraLargeBitmap
            End Using
            ' Only the bare file name is used, so same-named files from different subfolders map
            ' to one JPEG path, and the later save replaces the earlier one.
            Dim Img As String = NFil.GetFullPath(TempPictureFolder, _
                                                     FI.Name & ".jpg")

            Using BMP
                BMP.Save(Img, System.Drawing.Imaging.ImageFormat.Jpeg)
            End Using

            Return Img
        Catch ex As Exception
            ' Any failure, such as no thumbnail or a failed save, still returns a usable image
            ' path: others.jpg in AppPath.
            Return NFil.GetFullPath(AppPath, "others.jpg")
        End Try

    End Function
    ''' <summary>
    ''' A caller that already has a FileInfo can pass it as ff to avoid building one. Matching
    ''' ignores case, so "PHOTO.JPG" yields ".jpg" and True, but ".jpeg" yields False.
    ''' </summary>
    Private Function CheckPictureExtension(ByVal fn As String, Optional ByVal ff As IO.FileInfo = Nothing) As Boolean
        If ff Is Nothing Then ff = New System.IO.FileInfo(fn)
        Select Case StrConv(ff.Extension, VbStrConv.Lowercase)
            Case ".jpg", ".png", ".bmp", ".gif"
                Return True
            Case Else
                Return False
        End Select
    End Function
    Private Sub BrowseFolder(ByVal Folder As String, Optional ByVal SubFolderFlg As Boolean = False)

        ' BrowseFlg is true for the whole run and is reset at the end, even after a swallowed
        ' error.
        BrowseFlg = True

        Try

            ' Clearing first means the list holds only this folder's files, even when listing
            ' stops early.
            FIL.Clear()
            Dim Flg As Boolean
            Dim FGFlg As Boolean
            Dim EX As String

            Dim FIs As New List(Of IO.FileInfo)

            Dim DI As New System.IO.DirectoryInfo(Folder)

            Dim SO As System.IO.SearchOption
            If SubFolderFlg Then
                SO = System.IO.SearchOption.AllDirectories
            Else
                SO = System.IO.SearchOption.TopDirectoryOnly
            End If

            For Each FI In DI.GetFiles("*", SO)
                Flg = False
                FGFlg = False
                EX = StrConv(FI.Extension, VbStrConv.Lowercase)

                ' The loop does not stop at the first match; Flg only records that some entry was
                ' equal.
                For Each EXX In Extensions
                    If EX = EXX Then
                        Flg = True
                    End If
                Next
                If Flg Then
                    FIs.Add(FI)
                End If
            Next

            ' Sorts the matches newest first by creation time; the query runs when the For Each
            ' below enumerates it.
            Dim FIs2 = From n As IO.FileInfo In FIs Order By n.CreationTime Descending

            For Each n As IO.FileInfo In FIs2
                Try
                    ' Checked before each file, so hiding FIL during a DoEvents pause ends the
                    ' listing at the next item.
                    If FIL.Visibility = System.Windows.Visibility.Visible Then

                        If CheckPictureExtension(n.FullName, n) Then
                            FIL.Add(n.FullName, "")
                        Else
                            Dim Img As String = SetTempFile(n.FullName)
                            ' Non-picture files are added as the thumbnail path plus the original
                            ' path; picture files above pass an empty second value.
                            FIL.Add(Img, n.FullName)
                        End If

                        ' Lets the UI process input and repaint between files, which is what
                        ' allows the visibility check to stop the loop.
                        DoEvents()

                    Else
                        Exit For
                    End If
                Catch ex2 As Exception
                    ' A failure on one file is shown and the loop moves on to the next file.
                    MessageBox.Show(n.FullName & vbCrLf & ex2.Message)
                End Try
            Next

        Catch ex As Exception
        End Try

        BrowseFlg = False
    End Sub
    Private NotAction As Boolean

    Private Sub SetLayout(ByVal P As PicturePosition)
        Dim LB As Border
        Dim IM As Image
        Dim PPV As PicturePositionItem

        ' When PICTURE_RATIO is 1, or unset and so defaulting to 1, the 3:2 geometry is always
        ' used; otherwise the template's Use32 chooses between 3:2 and 4:3.
        If Functions.GetCommonRegData("PICTURE_RATIO", 1) = 1 Then
            P.Position = P.Position32
            P.ImageH = P.Image32H
            P.ImageW = P.Image32W
        Else
            If P.Use32 Then
                P.Position = P.Position32
                P.ImageH = P.Image32H
                P.ImageW = P.Image32W
            Else
                P.Position = P.Position43
                P.ImageH = P.Image43H
                P.ImageW = P.Image43W
            End If

        End If

        ' Old borders and their handlers go away with the cleared children. Keeping P in Tag lets
        ' other code recover the active template from DropArea.
        Me.DropArea.Children.Clear()
        Me.LayoutBorderList.Clear()
        Me.DropArea.Tag = P

        For i As Integer = 0 To P.Position.Count - 1
            PPV = P.Position.Item(i)

            ' ExpressList can be shorter than Position; slots past its end keep their existing
            ' ExpressIndex.
            If P.ExpressList.Count > i Then
                PPV.ExpressIndex = P.ExpressList.Item(i)
            End If

            '解像度判定
            If Me.ActualWidth >= 1230 And Me.ActualHeight >= 970 Then
                ' Both sizes must meet the limits. For example, 1280x1024 uses WinSXGA, while
                ' 1230x960 falls back to WinXGA because its height is under 970.
                PPV.Win = PPV.WinSXGA
            Else
                PPV.Win = PPV.WinXGA
            End If
            LB = New Border
            ' Index and the Tag let drag, drop and click handlers tell which slot fired;
            ' LayoutBorderList is filled in the same order, so its item i is slot i.
            PPV.Index = i
            LB.Tag = PPV
            LB.BorderThickness = New Thickness(1)
            LB.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString("#AAA"))

            IM = New Image
            LB.Child = IM
            LB.Background = Brushes.White

            Canvas.SetLeft(LB, PPV.Win.X)
            Canvas.SetTop(LB, PPV.Win.Y)

            IM.Width = PPV.Win.W
            IM.Height = PPV.Win.H
            LB.Width = PPV.Win.W
            LB.Height = PPV.Win.H

            LB.AllowDrop = True

            Me.LayoutBorderList.Add(LB)

            ' Both the border and its child image get drag handlers, so a drop lands in the slot
            ' whether it hits the image or the border area.
            AddHandler LB.DragEnter, AddressOf Image_DragEnter
            AddHandler LB.Drop, AddressOf Image_Drop
            AddHandler IM.DragEnter, AddressOf Image_DragEnter
            AddHandler IM.Drop, AddressOf Image_Drop
            AddHandler IM.MouseDown, AddressOf Image_MouseDown

            DropArea.Children.Add(LB)
        Next

    End Sub

#End Region

#Region " VBで必要なおまじない2 Member Sets "

    Private LayoutBorderList As List(Of Border)
    Private PP As PicturePosition

    Public FusenM As List(Of BikoMasterItem)
    Public TouchMode As Boolean
    Public ShadowMode As Boolean

#End Region

#Region " VBで必要なおまじない3 ZZZ "

    Public MessageTask As Stack(Of MessageClass)

    Private BrowseFolderPath As String
    Private BrowseFlg As Boolean
    Private HyojiSmaillMode As Boolean
    Private SavePictureMode As SavePictureEnum
    Private CameraFolderKind As SavePictureEnum
    Private XFolderKind As SavePictureEnum
    Private SaveNewFlg As Boolean
    Private DblClickOpe As DblClickOpeEnum

    Private Function GetAsanoTWFolder() As String
        ' Returns "" when the INI file is missing, when the database file named by DB/DBPATH plus
        ' FGMG.mdb is missing, or when no patient row exists.
        Dim FN As String = NFil.GetFullPath(Environment.GetFolderPath(Environment.SpecialFolder.Windows), "FGMG.ini")
        If NFil.FileExt(FN) = False Then
            Return ""
        End If

        Dim [IN] As New NIni(FN)
        Dim DBPATH As String = [IN].GetIniString("DB", "DBPATH", "")
        [IN].Close()

        DBPATH = NFil.GetFullPath(DBPATH, "FGMG.mdb")

        If NFil.FileExt(DBPATH) = False Then
            Return ""
        End If

        Using DB As New NOleDb("provider=microsoft.jet.oledb.4.0;data source=" & DBPATH)
            ' Val turns the patient number into a number, so "00123" matches 123 and a non-numeric
            ' value becomes 0.
            Dim DT As DataRow = DB.GetDataRow("SELECT * FROM MB01 WHERE 患者No = " & Val(gr.GetPatientNo(KI.KaruteNo)))
            If DT Is Nothing Then
                Return ""
            End If

            ' The result is the row's X線システム患者No column value passed through
            ' NGetSqlObject.SetString, not a folder path.
            Return NGetSqlObject.SetString(DT("X線システム患者No"))

        End Using
    End Function

    Private Function GetStandAloneTWFolder() As String
        Dim PN As String = ""
        ' Three registry locations are tried in order, and the first non-empty BDDPath wins.
        Using RK As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("TROPHY\TW\Path")
            If RK IsNot Nothing Then
                PN = CStr(RK.GetValue("BDDPath", ""))
                RK.Close()
            End If
        End Using
        If PN = "" Then
            Using RK As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\TROPHY\TW\PATH")
                If RK IsNot Nothing Then
                    PN = CStr(RK.GetValue("BDDPath", ""))
                    RK.Close()
                End If
            End Using
        End If
        If PN = "" Then
            Using RK As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("TROPHY\Software\Path")
                If RK IsNot Nothing Then
                    PN = CStr(RK.GetValue("BDDPath", ""))
                    RK.Close()
                End If
            End Using
        End If

        If PN = "" AndAlso NFil.FileExt(PN) = False Then
            Return ""
        End If

        Try
            Using DB As New NOleDb("provider=VFPOLEDB.1;data source=" & PN)

                ' Single quotes are doubled for the SQL literal, so O'Neil becomes O''Neil.
                Dim DT As DataRow = DB.GetDataRow("SELECT * FROM PATIENTS WHERE NOM = '" & Replace(gr.GetPatientNo(KI.KaruteNo), "'", "''") & "'")
                If DT IsNot Nothing Then
                    Dim FN As String = NGetSqlObject.SetString(DT("NUMERO"))
                    If FN <> "" Then
                        ' The folder is built from NUMERO's first character. For example, NUMERO
                        ' "A123" under PN gives PN\A.RVG\A123. The check above ensures Substring
                        ' has a character to take.
                        PN = IO.Path.Combine(PN, FN.Substring(0, 1) & ".RVG\" & FN)
                    Else
                        Return ""
                    End If
                Else
                    Return ""
                End If

                DB.CloseConnection()

            End Using
        Catch ex As Exception
            ' A connection or query failure is reported as "", the same as not found.
            Return ""
        End Try

        Return PN
    End Function


#End Region

End Class
