Imports System.Windows
Public Class WinNumPad2
    ''' <summary>
    ''' Holds the dialog's result; the constructor can seed it, the Loaded handler copies it into
    ''' the text box, and Enter writes the typed text back into it.
    ''' </summary>
    Private _Value As Single
    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub
    Public Sub New(v As Integer)
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        Value = v
    End Sub

    Public Property Value() As Single
        Get
            Return _Value
        End Get
        Set(ByVal value As Single)
            _Value = value
        End Set
    End Property

    ''' <summary>
    ''' TempValue keeps the first operand, CalKbn the pending operator (1 add, 2 subtract, 3
    ''' multiply, 4 divide, 0 none), and CalNew marks that the next digit starts a second operand.
    ''' </summary>
    Private TempValue As Single
    Private CalKbn As Integer
    Private CalNew As Boolean
    'ボタンが押されたとき
    Private Sub B_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B7.Click, B4.Click, B1.Click, B8.Click, B5.Click, B2.Click, B9.Click, B6.Click, B3.Click, B0.Click, BF.Click
        Try
            ' After an operator press, the first digit moves the displayed text into TempValue
            ' (empty counts as 0) and restarts the display at "0"; a conversion failure is
            ' swallowed by the Catch.
            If CalNew Then
                CalNew = False
                If Me.tValue.Text = "" Then TempValue = 0 Else TempValue = Me.tValue.Text
                Me.tValue.Text = "0"
            End If
            ' A lone "0" is replaced instead of extended, so "0" then 5 then 3 shows "53", not
            ' "053".
            If Me.tValue.Text = "0" Then
                Me.tValue.Text = CType(sender, System.Windows.Controls.Button).Tag
            Else    '一の位以上
                Me.tValue.Text &= CType(sender, System.Windows.Controls.Button).Tag
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BS_Click(sender As Object, e As RoutedEventArgs) Handles CmdBS.Click
        If Me.tValue.Text <> "" Then      '空文字なら返却
            ' Backspace drops the last character; a single character leaves the box empty rather
            ' than "0".
            If Me.tValue.Text.Length >= 2 Then
                Me.tValue.Text = Me.tValue.Text.Substring(0, Me.tValue.Text.Length - 1)
            Else    '1文字の場合は空へ
                Me.tValue.Text = ""
            End If
        End If
    End Sub

    Private Sub CmdEnter_Click(sender As Object, e As RoutedEventArgs) Handles CmdEnter.Click
        ' Empty text yields 0; otherwise the text is converted implicitly to Single before the
        ' dialog closes with a true result.
        If Me.tValue.Text = "" Then Value = 0 Else Value = Me.tValue.Text
        Me.DialogResult = True
    End Sub
    Private Sub NumPad_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter mirrors the Enter button, and Delete clears the box to empty.
        If e.Key = Input.Key.Enter Then
            If Me.tValue.Text = "" Then Value = 0 Else Value = Me.tValue.Text
            Me.DialogResult = True
        ElseIf e.Key = Input.Key.Delete Then
            Me.tValue.Text = ""
        End If
    End Sub

    Private Sub NumPad_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Me.tValue.Text = Value
    End Sub

    Private Sub CmdAC_Click(sender As Object, e As RoutedEventArgs) Handles CmdAC.Click
        '計算を全てクリア
        Me.TempValue = 0
        Me.tValue.Text = "0"
        Me.CalKbn = 0
        Me.CalNew = False
    End Sub

    Private Sub BA_Click(sender As Object, e As RoutedEventArgs) Handles BA.Click, BB.Click, BC.Click, BD.Click
        '計算ボタン押下
        Select Case sender.Name
            Case "BA"
                Me.CalKbn = 4  '割る
            Case "BB"
                Me.CalKbn = 3  '掛ける
            Case "BC"
                Me.CalKbn = 2  '引く
            Case "BD"
                Me.CalKbn = 1  '足す
        End Select
        ' Only the operator is recorded here; the operand switch happens on the next digit.
        Me.CalNew = True
    End Sub

    Private Sub BE_Click(sender As Object, e As RoutedEventArgs) Handles BE.Click
        '一時計算
        If IsNumeric(Me.tValue.Text) Then
            Try
                ' Combines TempValue with the display, rounded to three decimals, e.g. TempValue
                ' 7, text "2", CalKbn 4 gives 3.5; with CalKbn 0 the text stays as is.
                Select Case Me.CalKbn
                    Case 1      '足す
                        Me.tValue.Text = Math.Round(Me.TempValue + Me.tValue.Text, 3)
                    Case 2      '引く
                        Me.tValue.Text = Math.Round(Me.TempValue - Me.tValue.Text, 3)
                    Case 3      '掛ける
                        Me.tValue.Text = Math.Round(Me.TempValue * Me.tValue.Text, 3)
                    Case 4      '割る
                        Me.tValue.Text = Math.Round(Me.TempValue / Me.tValue.Text, 3)
                End Select
            Catch ex As Exception

            End Try
            ' Clearing the operator means pressing this button again changes nothing.
            Me.CalNew = False
            Me.CalKbn = 0
        End If
    End Sub
End Class
