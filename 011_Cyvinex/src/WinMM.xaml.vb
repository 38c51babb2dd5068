' Lets the user adjust the contrast and brightness of a bitmap over a red-channel histogram with a
' transfer line. Assigning bmp keeps a clone in _Original. Calc then builds the histogram polygon
' from a resized working copy, and MakeGraph draws the line and gradient for the current scroll
' values. A scroll change rebuilds the preview from _Original. Dragging on PB maps horizontal
' motion to brightness and vertical motion to contrast, with NotAction blocking the scroll handler
' so the drag redraws only the graph.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input

Public Class WinMM
    '조작 가능 여부 설정
    Dim NotAction As Boolean = False
    ''' <summary>
    ''' PbX and PbY hold the press point, and BC and CC hold the scroll values at press; a zero PbX
    ''' or PbY makes a move fall back to BC or CC.
    ''' </summary>
    Dim PbX As Integer = 0, PbY As Integer = 0, BC As Integer = 0, CC As Integer = 0
    Private _bmp As System.Drawing.Bitmap
    Public Property WPFImage As Image
    Public Property bmp As System.Drawing.Bitmap
        Get
            Return Me._bmp
        End Get
        Set(ByVal value As System.Drawing.Bitmap)
            ' The clone is taken first because Calc disposes the passed bitmap when a resized copy
            ' replaces it.
            _Original = value.Clone
            Me._bmp = value
            Calc()
            MakeGraph(CScroll.Value, BScroll.Value)
        End Set
    End Property
    Dim _Original As System.Drawing.Bitmap
    'Contrast, Brightness에 영향을 미쳤는지 확인
    Dim ChangeBC As Boolean = False
    Private Sub CScroll_ValueChanged(ByVal sender As Object, ByVal e As RoutedPropertyChangedEventArgs(Of Double)) Handles BScroll.ValueChanged, CScroll.ValueChanged
        If NotAction = False Then

            '히스토그램을 그려준다
            MakeGraph(CScroll.Value, BScroll.Value)
            ' Each change starts again from _Original, so adjustments do not stack; the scroll
            ' values are halved and negated before use.
            Dim tmp As System.Drawing.Image = _Original.Clone
            Dim iFC, iFB As System.Drawing.Image
            If CScroll.Value <> 0 Then
                iFC = ImageOperation.Contrast(tmp, CScroll.Value / 2 * -1)
                ChangeBC = True
            Else
                iFC = tmp
            End If
            If BScroll.Value <> 0 Then
                iFB = ImageOperation.Brightness(iFC, BScroll.Value / 2 * -1)
                ChangeBC = True
            Else
                iFB = iFC
            End If

            WPFImage.Source = ImageOperation.GetBitmapImage(iFB)
            If tmp IsNot Nothing Then tmp.Dispose() : tmp = Nothing
            If iFC IsNot Nothing Then iFC.Dispose() : iFC = Nothing
            If iFB IsNot Nothing Then iFB.Dispose() : iFB = Nothing
        End If
    End Sub
    Private Sub PB_PreviewMouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles PB.PreviewMouseDown
        If e.LeftButton = MouseButtonState.Pressed Then
            ' Drag offsets are added to these saved values, not to the live scroll values.
            BC = BScroll.Value
            CC = CScroll.Value
            PbX = e.GetPosition(PB).X
            PbY = e.GetPosition(PB).Y
        End If
    End Sub
    Private Sub PB_PreviewMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PB.PreviewMouseMove
        If e.LeftButton = MouseButtonState.Pressed Then

            Try
                Dim B, C As Integer
                Dim M As Point = e.GetPosition(PB)
                '마우스 이동 분석
                If PbX <> M.X And PbX <> 0 Then
                    B = BC + (M.X - PbX)
                    If B > 128 Then
                        B = 128
                    ElseIf B < -128 Then
                        B = -128
                    End If
                Else
                    B = BC
                End If
                If PbY <> M.Y And PbY <> 0 Then
                    C = CC + (M.Y - PbY)
                    If C > 128 Then
                        C = 128
                    ElseIf C < -128 Then
                        C = -128
                    End If
                Else
                    C = CC
                End If
                ' Makes the ValueChanged handler skip its image rebuild while the drag writes both
                ' scrollbars.
                NotAction = True
                BScroll.Value = B
                CScroll.Value = C
                NotAction = False

                MakeGraph(CScroll.Value, BScroll.Value)
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString, 27)
            End Try

        End If

    End Sub
    Private Sub PB_PreviewMouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles PB.PreviewMouseUp
        Dim M As Point = e.GetPosition(PB)
        ' Zeroing the press point makes later moves reuse the saved BC and CC.
        PbX = 0 : PbY = 0
    End Sub
    Sub New()

        ' 이 호출은 디자이너에 필요합니다.
        InitializeComponent()

        ' InitializeComponent() 호출 뒤에 초기화 코드를 추가하세요.
        Points(128).X = 128
        ' Entries 128 and 129 have Y=128, so Calc's Y<1 filter leaves them out of the polygon.
        Points(128).Y = 128
        Points(129).X = 0
        Points(129).Y = 128
        MMGB.StartPoint = New Point(0, 0)
        MMGB.EndPoint = New Point(1, 0)
        ' Two black stops at 0 and two white stops at 1; MakeGraph later moves stops 1 and 2 and
        ' recolors stops 0 and 2.
        MMGB.GradientStops.Add(New GradientStop(Color.FromArgb(&HFF, 0, 0, 0), 0))
        MMGB.GradientStops.Add(New GradientStop(Color.FromArgb(&HFF, 0, 0, 0), 0))
        MMGB.GradientStops.Add(New GradientStop(Color.FromArgb(&HFF, 255, 255, 255), 1))
        MMGB.GradientStops.Add(New GradientStop(Color.FromArgb(&HFF, 255, 255, 255), 1))
    End Sub

    Dim Dt(255) As Integer
    Dim Points(129) As System.Drawing.PointF
    Dim MaxPoint As Integer
    Dim PCol As New PointCollection
    Dim MMGB As New LinearGradientBrush
    Public Sub Calc()
        If bmp Is Nothing Then Exit Sub

        Dim rgbc As System.Drawing.Color

        ' Sampling a resized copy keeps the GetPixel loop short; the old _bmp is disposed only
        ' when a copy came back.
        Dim S As System.Drawing.Image = ImageOperation.Resize(_bmp, 100, 0)
        If S IsNot Nothing Then _bmp.Dispose() : _bmp = S
        For I = 0 To bmp.Width - 1
            For N = 0 To bmp.Height - 1
                ''일단 흑백
                rgbc = bmp.GetPixel(I, N)
                ' Only the red channel is counted.
                Dt(rgbc.R) += 1
            Next
        Next
        MaxPoint = GetMaxData()
        ' Each pair of bins becomes one point: X is the bin over 256, and Y is 1 minus the larger
        ' count over MaxPoint, so 0 is the top. For example, Dt(10)=30, Dt(11)=50 and MaxPoint=100
        ' give Points(5)=(0.039, 0.5).
        For x2 = 0 To 254 Step 2
            Points(x2 / 2).X = x2 / 256
            If (Dt(x2)) > (Dt(x2 + 1)) Then
                Points(x2 / 2).Y = 1 - (Dt(x2) / MaxPoint)
            Else
                Points(x2 / 2).Y = 1 - (Dt(x2 + 1) / MaxPoint)
            End If
            ' Bins 0 and 255 are left out of MaxPoint, so they can exceed it and are clamped to
            ' the top.
            If Points(x2 / 2).Y < 0 Then
                Points(x2 / 2).Y = 0
            End If
        Next
        ' The outline runs from bottom-left, through the non-empty points, to bottom-right, and
        ' Stretch.Fill scales it to 128 by 128.
        PCol.Add(New Point(0, 1))
        For Each P As System.Drawing.PointF In Points
            If P.Y < 1 Then
                PCol.Add(New Point(P.X, P.Y))
            End If

        Next
        PCol.Add(New Point(1, 1))
        Pol.Points = PCol
        Pol.Fill = MMGB
        Pol.Width = 128
        Pol.Height = 128
        Pol.Stretch = Stretch.Fill
        Pol.Stroke = Brushes.Black
        Pol.StrokeThickness = 0
    End Sub

    '그래프 시점 설정
    Private Sub MakeGraph(ByVal C As Integer, ByVal B As Integer)
        ' Works in 128 by 128 graph units with Y pointing down, so the unchanged line runs from
        ' (0,128) to (128,0).
        Dim D As Single
        D = -1 * B / 2
        Dim X1, X2, Y1, Y2 As Single
        ' Handling ±128 first keeps the 128+C and 256-2C divisors below nonzero.
        If C = -128 Then '명암 -128
            X1 = 64 + (B / 2)
            X2 = 64 + (B / 2)
            Y1 = 0
            Y2 = 128
        ElseIf C = 128 Then '명암 +128
            X1 = 0
            X2 = 128
            Y1 = 64
            Y2 = 64
        ElseIf C = 0 Then '명암 0
            If B = 0 Then '4.변화없음
                X1 = 0
                X2 = 128
                Y1 = 128
                Y2 = 0
            ElseIf B < 0 Then '2.어둡게
                X1 = 0
                X2 = 128 + B / 2
                Y1 = 128 + B / 2
                Y2 = 0
            Else '1.밝게
                X1 = B / 2
                X2 = 128
                Y1 = 128
                Y2 = B / 2
            End If
        ElseIf C > 0 Then  '명도 + (명암 +1~+127)
            '밝기가 적게 먹는다
            X1 = 0
            X2 = 128
            ' Contrast narrows the output range symmetrically, and brightness shifts it scaled by
            ' (128-C)/128; for example, C=64 and B=0 give (0,96) to (128,32).
            Y1 = 128 - C / 2 + B / 2 * ((-C + 128) / 128)
            Y2 = (C / 2) + B / 2 * ((-C + 128) / 128)
            '명도가 0(검정)을 벗어났을경우
            If Y1 > 128 Then
                Y1 = 128
                ' An end that leaves the graph slides along the line to the edge; for example,
                ' C=32 and B=128 give a raw Y1 of 160, so X1 becomes 8192/192, about 42.7.
                X1 = (-128 * C + B * (-C + 128)) / (256 - 2 * C)
            End If
            If Y2 < 0 Then
                Y2 = 0
                X2 = (32768 - 128 * C + 128 * B - B * C) / (256 - 2 * C)
            End If
        Else  '명도 - (명암 -1~-127)
            '밝기가 조금 더 먹어야한다...같이 먹는 게 아니다...기본 먹는 양을 지정하고 계산
            '비율 계산 F=(128 + C) / 128
            X1 = 0
            X2 = 128
            ' The slope is -128/(128+C); for example, C=-64 and B=0 give a raw Y1 of 192 and Y2 of
            ' -64, clipped to (32,128) and (96,0).
            Y1 = (-X1 * 128 / (128 + C)) - (64 * C / (128 + C)) + 128 + (B / 2) * (128 / (128 + C))
            Y2 = (-X2 * 128 / (128 + C)) - (64 * C / (128 + C)) + 128 + (B / 2) * (128 / (128 + C))

            '값이 255를 벗어났을경우
            If Y1 > 128 Then
                Y1 = 128
                X1 = (-Y1 - (64 * C / (128 + C)) + 128 + (B / 2) * (128 / (128 + C))) * ((128 + C) / 128)
            End If
            If Y2 < 0 Then
                Y2 = 0
                X2 = (-Y2 - (64 * C / (128 + C)) + 128 + (B / 2) * (128 / (128 + C))) * ((128 + C) / 128)
            End If
        End If

        '그라데이션 색상 지정
        If X1 = 0 And C > 0 Then '명도가 검정일 경우
            MMGB.GradientStops(0).Color = Color.FromArgb(&HFF, C, C, C)
        Else
            MMGB.GradientStops(0).Color = Color.FromArgb(&HFF, 0, 0, 0)
        End If

        If X2 = 128 And (C > 0 Or B > 0) Then '명도가 밝일 경우
            ' The end color drops by C+B but stays within 128..255.
            Dim C1 As Integer = 255 - C - B
            If C1 < 128 Then
                C1 = 128
            ElseIf C1 > 255 Then
                C1 = 255
            End If
            MMGB.GradientStops(2).Color = Color.FromArgb(&HFF, C1, C1, C1)
        Else
            MMGB.GradientStops(2).Color = Color.FromArgb(&HFF, 255, 255, 255)
        End If

        If X1 > 0 Then
            MMGB.GradientStops(1).Offset = X1 / 128
        Else
            MMGB.GradientStops(1).Offset = 0
        End If

        If X2 < 128 Then
            MMGB.GradientStops(2).Offset = X2 / 128
        Else
            MMGB.GradientStops(2).Offset = 1
        End If
        Lin.X1 = X1
        Lin.X2 = X2
        Lin.Y1 = Y1
        Lin.Y2 = Y2
    End Sub

    Private Function GetMaxData() As Integer
        ' Skips bins 0 and 255 so pure black or white spikes do not flatten the curve; the result
        ' stays 0 if every inner bin is empty.
        For x2 = 1 To 254
            If GetMaxData < Dt(x2) Then GetMaxData = Dt(x2)
        Next
    End Function
End Class
