' Provides a dialog for choosing remark text from master entries. The constructor may install a
' GlobalFont resource that pairs an EUDC font file named in the registry with Meiryo. On Loaded,
' each BikoMasterItem in BM becomes a templated RadioButton labelled with its Meisyo. Clicking one
' replaces or appends its Biko in tBiko depending on the CmdRenzoku toggle, and OK copies the
' edited text back to BikoString.
#Region "<  using句  >"

Imports WPF.MDI
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives


#End Region

Public Class WinBikoSelect
    Inherits Window

#Region "<  変数定義  >"


    Public BM As List(Of BikoMasterItem)

    Private _BikoString As String
    Public Property BikoString() As String
        Get
            Return _BikoString
        End Get
        Set(ByVal value As String)
            _BikoString = value
        End Set
    End Property

    Private _TitleString As String
    Public Property TitleString() As String
        Get
            Return _TitleString
        End Get
        Set(ByVal value As String)
            _TitleString = value
        End Set
    End Property


#End Region


    Private Sub Biko_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Lst.Children.Clear()
        If BM IsNot Nothing Then
            For Each bmItem As BikoMasterItem In BM
                Dim b As New RadioButton
                b.FocusVisualStyle = Nothing
                b.DataContext = bmItem.Meisyo
                b.Template = FindResource("ButtonTemplate")
                b.Tag = bmItem
                AddHandler b.Click, AddressOf Button_Click
                Lst.Children.Add(b)
            Next
        End If

        ' The editor starts from the caller's BikoString, so existing text stays until a button
        ' click replaces it.
        tBiko.Text = BikoString

    End Sub


    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Dim cmd As RadioButton = CType(sender, RadioButton)

        cmd.IsChecked = True

        Dim BM As BikoMasterItem = CType(cmd.Tag, BikoMasterItem)
        '-- タイトル決定
        If CmdRenzoku.DataContext = "0" Then
            tBiko.Text = BM.Biko
        Else
            tBiko.Text += BM.Biko
        End If
        TitleString = BM.Meisyo
    End Sub


    Private Sub CmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles CmdCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles CmdOK.Click
        BikoString = tBiko.Text
        Me.DialogResult = True
        Me.Close()
    End Sub

    Public Sub New()

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Try
            Dim currentFolder = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

            Dim fontlist As New List(Of String)

            ' Any exception while reading this key or building the font is caught and ignored, and
            ' Resources is then left unchanged.
            Using myKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Cyvinex\DE")
                If myKey IsNot Nothing Then
                    Dim GaijiFile As String = CType(myKey.GetValue("GAIJI", ""), String)
                    ' The font is built only when the value names an existing file called
                    ' EUDC.TTE. Its folder plus "#EUDC", with slashes instead of backslashes,
                    ' forms a font location reference, and the comma-joined list makes Meiryo the
                    ' fallback.
                    If GaijiFile <> "" AndAlso File.Exists(GaijiFile) AndAlso Path.GetFileName(GaijiFile) = "EUDC.TTE" Then

                        Dim FontFolder As String = Path.Combine(Path.GetDirectoryName(GaijiFile), "#EUDC")
                        FontFolder = FontFolder.Replace("\", "/")
                        fontlist.Add(FontFolder)
                        fontlist.Add("Meiryo")

                        Me.Resources("GlobalFont") = New Media.FontFamily(String.Join(",", fontlist.ToArray()))

                    End If
                End If
            End Using
        Catch ex As Exception
        End Try

    End Sub

    Private Sub CmdRenzoku_Click(sender As Object, e As RoutedEventArgs) Handles CmdRenzoku.Click
        ' The toggle flips between "0" and "1", and any starting value other than "0" becomes "0"
        ' on the first click.
        If CmdRenzoku.DataContext = "0" Then
            CmdRenzoku.DataContext = "1"
        Else
            CmdRenzoku.DataContext = "0"
        End If
    End Sub

End Class
