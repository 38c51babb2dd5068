' Provides a dialog where the user numbers a picture layout's frames in the order they click them.
' The constructor stores the registry and settings objects and defers SetLayout until Loaded.
' SetLayout draws one bordered TextBlock per frame on ClickOrderArea, adds a zero to ExpressList
' for each frame and restores any saved order. Clicking an empty frame writes the next number into
' its text and its ExpressList slot. Clear resets both, and OK closes with DialogResult True only
' when no slot is still zero.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class WinAutoLayout
    Inherits Window


#Region "<  フィールド定義  >"

    '==========================================================================
    '           フィールド定義
    '==========================================================================
    Private _gr As GlobalRegistry
    Private _BS As BaseSettingInfo
    Private _KNo As String

#End Region

#Region "<  プロパティ定義  >"

    '==========================================================================
    '           プロパティ定義
    '==========================================================================

    Public Property gr() As GlobalRegistry
        Get
            Return _gr
        End Get
        Set(ByVal value As GlobalRegistry)
            _gr = value
        End Set
    End Property

    Public Property BS() As BaseSettingInfo
        Get
            Return _BS
        End Get
        Set(ByVal value As BaseSettingInfo)
            _BS = value
        End Set
    End Property

    Public Property KNo() As String
        Get
            Return _KNo
        End Get
        Set(ByVal value As String)
            _KNo = value
        End Set
    End Property

#End Region

#Region "<  コンストラクタ  >"

    '==========================================================================
    '      コンストラクタ
    '==========================================================================
    Public Sub New(gr As GlobalRegistry, BS As BaseSettingInfo, SelectedItem As Object)
        InitializeComponent()
        _gr = gr
        _BS = BS

        ' SetLayout runs on Loaded because it sizes frames from ActualWidth and ActualHeight,
        ' which are measured only after layout. SelectedItem is converted to PicturePosition when
        ' the lambda runs.
        AddHandler Loaded, Sub() SetLayout(SelectedItem)

    End Sub

#End Region


    Private _UI As UIHelper
    Public Property UI() As UIHelper
        Get
            Return _UI
        End Get
        Set(ByVal value As UIHelper)
            _UI = value
        End Set
    End Property


    ''' <summary>
    ''' Numbering restarts at 1 after this: each frame's text is emptied so it becomes clickable
    ''' again, and ExpressCount and every slot go back to zero while the list keeps its length.
    ''' </summary>
    Private Sub CmdClear_Click(sender As Object, e As RoutedEventArgs) Handles CmdClear.Click
        '-- クリックオーダーエリア初期化
        For Each br As Border In ClickOrderArea.Children
            CType(br.Child, TextBlock).Text = String.Empty
        Next

        '-- 再設定値保存エリア初期化
        ExpressCount = 0
        For i As Integer = 0 To ExpressList.Count - 1
            ExpressList(i) = 0
        Next


    End Sub

    Private Sub CmdOK_Click(sender As Object, e As RoutedEventArgs) Handles CmdOK.Click
        Dim blResult As Boolean = False
        '-- セットの順序チェック
        For Each wNo As Integer In ExpressList
            ' A zero slot is a frame that has no order number yet, and one such frame is enough to
            ' refuse OK. With no frames the list is empty, so OK succeeds.
            If wNo = 0 Then
                blResult = True
                Exit For
            End If
        Next

        If blResult Then
            MessageBox.Show("セット順をすべて登録してください")
        Else
            Me.DialogResult = True
        End If
    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles CmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' ExpressList holds one order number per frame, indexed by PicturePositionItem.Index, with 0
    ''' meaning unset. ExpressCount is the highest number handed out so far.
    ''' </summary>
    Public ExpressList As New List(Of Integer)
    Public ExpressCount As Integer = 0


    Private Sub SetLayout(P As PicturePosition)

        ' A PICTURE_RATIO setting of 1 forces the 32 position set and image size. Otherwise the
        ' picture's Use32 flag chooses between the 32 and 43 sets.
        If GetCommonRegData("PICTURE_RATIO", 1) = 1 Then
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
        '・−クリックオーダーエリア初期化
        ClickOrderArea.Children.Clear()
        ClickOrderArea.Tag = P

        For i As Integer = 0 To P.Position.Count - 1
            ExpressList.Add(0)

            Dim PI = P.Position(i)
            '-- 枠種類別選択
            If ActualWidth >= 1230 And ActualHeight >= 970 Then
                PI.Win = PI.WinSXGA
            Else
                PI.Win = PI.WinXGA
            End If


            Dim br As New Border
            PI.Index = i
            PI.Position = LayoutPosition.All
            br.Tag = PI
            br.BorderThickness = New Thickness(1)
            br.BorderBrush = New SolidColorBrush(ColorConverter.ConvertFromString("#AAA"))
            AddHandler br.MouseDown, AddressOf ClickOrderArea_Click
            Dim txt As New TextBlock
            br.Child = txt
            br.Background = Brushes.White
            txt.TextAlignment = TextAlignment.Center
            txt.VerticalAlignment = VerticalAlignment.Center
            txt.Margin = New Thickness(0, PI.Win.H * 0.1, 0, 0)

            br.Width = PI.Win.W
            br.Height = PI.Win.H

            Canvas.SetLeft(br, PI.Win.X)
            Canvas.SetTop(br, PI.Win.Y)

            txt.FontFamily = New FontFamily("Meiryo")

            ' A saved order is restored here: saved values [2,1,3] show as 2, 1, 3, are copied
            ' into ExpressList and make ExpressCount 3. Frames beyond the saved list stay empty
            ' and zero.
            If P.ExpressList IsNot Nothing AndAlso P.ExpressList.Count > i Then
                txt.Text = P.ExpressList(i).ToString()
                ' Font size follows the shorter side: a 100 by 60 frame gets 42 (60 × 0.7), and a
                ' 60 by 100 frame gets 36 (60 × 0.6).
                If PI.Win.W > PI.Win.H Then
                    txt.FontSize = PI.Win.H * 0.7
                Else
                    txt.FontSize = PI.Win.W * 0.6
                End If
                ExpressList(i) = P.ExpressList(i)
                ExpressCount = Math.Max(ExpressCount, P.ExpressList(i))
            End If

            '・−クリックオーダーエリアに追加
            ClickOrderArea.Children.Add(br)

        Next


    End Sub


    Private Sub ClickOrderArea_Click(sender As Object, e As RoutedEventArgs)

        Dim br As Border = CType(sender, Border)
        Dim txt As TextBlock = CType(br.Child, TextBlock)

        ' Only empty frames take a number, so a frame keeps its number until Clear. With two
        ' frames already numbered, the next clicked frame gets 3 and ExpressCount becomes 3.
        If String.IsNullOrEmpty(txt.Text) Then
            Dim PI = CType(br.Tag, PicturePositionItem)
            Dim wNo As Integer = ExpressCount + 1
            ExpressCount += 1
            ExpressList(PI.Index) = wNo
            txt.Text = wNo.ToString()
            If PI.Win.W > PI.Win.H Then
                txt.FontSize = PI.Win.H * 0.7
            Else
                txt.FontSize = PI.Win.W * 0.5

            End If
        End If

    End Sub


End Class
