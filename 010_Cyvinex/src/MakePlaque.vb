' Renders a plaque chart as a raster image with LEADTOOLS and saves it as JPEG. The caller sets
' PJ, TW, TH and optionally SyosaiText, then calls MakePlaqueImage, then Save, then Dispose.
' MakePlaqueImage fits a unit size to the target size and draws four quadrants of eight cells
' around a cross. Each cell is split into four triangles, plus a centre circle in one mode, and is
' coloured from PJ's Kensashi and Plaque values. ReverseNo and GetPosition mirror the layout per
' quadrant. RI holds the result between drawing and saving, and Dispose releases it together with
' the codec.
Imports Leadtools.Drawing
Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports Leadtools
Imports Leadtools.Codecs
Imports Leadtools.ImageProcessing
Imports Leadtools.ImageProcessing.Effects
Imports System.Drawing

Public Class MakePlaque
    Implements IDisposable

    ''' <summary>
    ''' Source of the per-cell values; it must be set before MakePlaqueImage, which reads Kensashi,
    ''' Plaque and PMode from it.
    ''' </summary>
    Public Property PJ As PlaqueItem

    ''' <summary>
    ''' Target width and height in pixels; they bound the unit size and set the image size.
    ''' </summary>
    Public Property TW As Integer
    Public Property TH As Integer
    ''' <summary>
    ''' When not empty, the image gets an extra 30-pixel band at the bottom and this text is drawn
    ''' right-aligned in it.
    ''' </summary>
    Public Property SyosaiText As String = ""

    ''' <summary>
    ''' Image produced by MakePlaqueImage; Save writes it and Dispose releases it.
    ''' </summary>
    Public RI As RasterImage

    Dim codec As RasterCodecs
    ''' <summary>
    ''' Licenses LEADTOOLS from lead.lic in the install folder and creates the codec that Save uses.
    ''' </summary>
    Sub New()

        Dim TPath As String = Path.GetDirectoryName([Assembly].GetExecutingAssembly().Location)

        ' The registry InstallDir value overrides the assembly folder when the key exists.
        Using rkey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Cyvinex\DE")
            If rkey IsNot Nothing Then
                TPath = CStr(rkey.GetValue("InstallDir", ""))
                rkey.Close()
            End If
        End Using
        ' An empty InstallDir value falls back to the assembly folder again.
        If TPath = "" Then
            TPath = Path.GetDirectoryName([Assembly].GetExecutingAssembly().Location)
        End If
        Leadtools.RasterSupport.SetLicense(Path.Combine(TPath, "lead.lic"), "YOUR_LEADTOOLS_DEVELOPER_KEY")

        codec = New RasterCodecs
    End Sub

    Public Function MakePlaqueImage() As Boolean
        Dim CenterX As Integer = CInt(TW / 2)
        Dim CenterY As Integer = CInt(TH / 2)
        Dim UnitSize As Integer

        Dim StartX(4) As Integer
        Dim StartY(4) As Integer
        ' Tries unit sizes from 200 down to 50 in steps of 10 and keeps the first where 17 units
        ' fit strictly inside TW and 3 units inside TH. For TW=1800 and TH=600, 110 fails because
        ' 1870 is not below 1800, so 100 is chosen. If no step fits, UnitSize stays 0.
        Dim s As Integer = 200
        Do
            If s * 17 < TW And s * 3 < TH Then
                UnitSize = s
                Exit Do
            End If
            s = s - 10
        Loop While s >= 50

        ' Quadrant origins: 1 is top-left, 2 top-right, 3 bottom-right and 4 bottom-left. Each row
        ' is 8 units wide and 1 unit high. A half-unit gap separates the left and right halves,
        ' and the upper and lower rows are 1 unit apart, so the whole chart spans 17 by 3 units
        ' centred on the image.
        StartX(1) = CInt(CenterX - UnitSize * 8.5)
        StartX(2) = CInt(CenterX + UnitSize * 0.5)
        StartX(3) = CInt(CenterX + UnitSize * 0.5)
        StartX(4) = CInt(CenterX - UnitSize * 8.5)

        StartY(1) = CInt(CenterY - UnitSize * 1.5)
        StartY(2) = CInt(CenterY - UnitSize * 1.5)
        StartY(3) = CInt(CenterY + UnitSize * 0.5)
        StartY(4) = CInt(CenterY + UnitSize * 0.5)

        If SyosaiText = "" Then
            RI = New RasterImage(Leadtools.RasterMemoryFlags.Conventional, TW, TH, 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)
        Else
            RI = New RasterImage(Leadtools.RasterMemoryFlags.Conventional, TW, TH + 30, 24, RasterByteOrder.Bgr, RasterViewPerspective.TopLeft, Nothing, IntPtr.Zero, 0)
        End If

        ' Paints the whole image white before any drawing.
        Dim ImageFill As FillCommand = New FillCommand()
        ImageFill.Color = RasterColorConverter.FromColor(Color.White)
        ImageFill.Run(RI)

        Using G As New RasterImageGdiPlusGraphicsContainer(RI)
            Const MaxGridStr As Integer = 4
            ' Label font height scales with the unit size, so a 100-pixel unit gives about 16.7
            ' points.
            Dim gFont As New System.Drawing.Font("Meiryo", CSng(UnitSize / 6))
            With G.Graphics
                Dim P As New System.Drawing.Pen(Brushes.Black, 1)
                Dim blackBrush As SolidBrush = Brushes.Black
                Dim redBrush As SolidBrush = Brushes.Red
                Dim graybrush As SolidBrush = Brushes.Gray
                Dim WhiteBrush As SolidBrush = Brushes.White
                Dim textSize As SizeF


                ' Draws the horizontal and vertical centre lines that cross at (CenterX, CenterY)
                ' and span the full 17 by 3 unit chart.
                .DrawLine(P, StartX(1), CInt(StartY(1) + UnitSize * 1.5), StartX(2) + UnitSize * 8, CInt(StartY(1) + UnitSize * 1.5))
                .DrawLine(P, CInt(StartX(2) - UnitSize * 0.5), StartY(1), CInt(StartX(2) - UnitSize * 0.5), StartY(3) + UnitSize)

                If SyosaiText <> "" Then
                    textSize = .MeasureString(SyosaiText, gFont)
                    ' Placed 30 pixels from the right edge and 2 pixels into the extra band below
                    ' TH.
                    .DrawString(SyosaiText, gFont, Brushes.Black, TW - textSize.Width - 30, TH + 2)
                End If

                For i As Integer = 1 To MaxGridStr
                    For j As Integer = 1 To 8
                        ' Cell key is quadrant times ten plus column, so quadrant 2, column 5 is
                        ' 25.
                        Dim boxNo As Integer = i * 10 + j
                        Dim wkText As String = ""
                        Dim StartY2 As Integer
                        ' Kensashi 1 or 3 labels the cell with its full-width column digit, and 2
                        ' with a full-width letter for columns 1 to 5 only. Any other value leaves
                        ' the label empty.
                        Select Case PJ.Kensashi(boxNo)
                            Case 1
                                wkText = ChangeWide(j)
                            Case 2
                                wkText = ChangeNyushi(j)
                            Case 3
                                wkText = ChangeWide(j)
                        End Select
                        textSize = .MeasureString(wkText, gFont)
                        ' Labels sit in the half-unit gap between each row and the horizontal
                        ' centre line: above the lower rows and below the upper rows.
                        If i > 2 Then
                            StartY2 = CInt(StartY(i) - UnitSize / 2)
                        Else
                            StartY2 = StartY(i) + UnitSize
                        End If
                        If PJ.Kensashi(boxNo) = 3 Then
                            ' Kensashi 3 draws the label in gray. Every other value draws it in
                            ' black, centred on the cell's column.
                            .DrawString(wkText, gFont, graybrush, New PointF(CSng(StartX(i) + (ReverseNo(i, j) - 1) * UnitSize + UnitSize * 0.5 - (textSize.Width / 2)), StartY2))
                        Else
                            .DrawString(wkText, gFont, blackBrush, New PointF(CSng(StartX(i) + (ReverseNo(i, j) - 1) * UnitSize + UnitSize * 0.5 - (textSize.Width / 2)), StartY2))
                        End If

                        ' Surfaces 1 to 4 are triangles meeting at the cell centre. Surface 5 is a
                        ' centre circle drawn over them.
                        For k As Integer = 1 To 5
                            If k < 5 Then

                                ' PType 1 to 4 selects the top, left, bottom or right triangle of
                                ' a unit square at the origin. Each list repeats its first point
                                ' to close the outline.
                                Dim PType As Integer = GetPosition(i, k)
                                Dim PtList As List(Of PointF) = New List(Of PointF)
                                Select Case PType
                                    Case 1
                                        PtList.Add(New PointF(0, 0))
                                        PtList.Add(New PointF(UnitSize, 0))
                                        PtList.Add(New PointF(CSng(UnitSize * 0.5), CSng(UnitSize * 0.5)))
                                        PtList.Add(New PointF(0, 0))
                                    Case 2
                                        PtList.Add(New PointF(0, 0))
                                        PtList.Add(New PointF(0, UnitSize))
                                        PtList.Add(New PointF(CSng(UnitSize * 0.5), CSng(UnitSize * 0.5)))
                                        PtList.Add(New PointF(0, 0))
                                    Case 3
                                        PtList.Add(New PointF(0, UnitSize))
                                        PtList.Add(New PointF(UnitSize, UnitSize))
                                        PtList.Add(New PointF(CSng(UnitSize * 0.5), CSng(UnitSize * 0.5)))
                                        PtList.Add(New PointF(0, UnitSize))
                                    Case 4
                                        PtList.Add(New PointF(CSng(UnitSize * 0.5), CSng(UnitSize * 0.5)))
                                        PtList.Add(New PointF(UnitSize, 0))
                                        PtList.Add(New PointF(UnitSize, UnitSize))
                                        PtList.Add(New PointF(CSng(UnitSize * 0.5), CSng(UnitSize * 0.5)))
                                End Select

                                ' Moves the triangle from the origin to its cell, using the
                                ' mirrored column so that column 1 always sits next to the
                                ' vertical centre line.
                                For idx As Integer = 0 To PtList.Count - 1
                                    Dim P1 As PointF = PtList(idx)
                                    P1.X = P1.X + CInt(StartX(i) + (ReverseNo(i, j) - 1) * UnitSize)
                                    P1.Y = P1.Y + StartY(i)
                                    PtList(idx) = P1
                                Next
                                ' Kensashi 3 greys the whole cell regardless of Plaque. Otherwise
                                ' Plaque(k, boxNo) = 1 fills red and any other value fills white.
                                ' The black outline is drawn in every case.
                                If PJ.Kensashi(boxNo) = 3 Then
                                    .FillPolygon(graybrush, PtList.ToArray)
                                Else
                                    If PJ.Plaque(k, boxNo) = 1 Then
                                        .FillPolygon(redBrush, PtList.ToArray)
                                    Else
                                        .FillPolygon(WhiteBrush, PtList.ToArray)
                                    End If
                                End If
                                .DrawPolygon(P, PtList.ToArray)
                            Else
                                ' The circle appears only for columns 4 to 8 in mode E1. It has a
                                ' diameter of half a unit inset a quarter unit, and follows the
                                ' same colour rules as the triangles.
                                If j > 3 And PJ.PMode = PlaqueModeEnum.E1 Then
                                    If PJ.Kensashi(boxNo) = 3 Then
                                        .FillEllipse(graybrush, CInt((StartX(i)) + (ReverseNo(i, j) - 1) * UnitSize + UnitSize * 0.25), CInt((StartY(i)) + UnitSize * 0.25), CInt(UnitSize * 0.5), CInt(UnitSize * 0.5))
                                    Else
                                        If PJ.Plaque(k, boxNo) = 1 Then
                                            .FillEllipse(redBrush, CInt((StartX(i)) + (ReverseNo(i, j) - 1) * UnitSize + UnitSize * 0.25), CInt((StartY(i)) + UnitSize * 0.25), CInt(UnitSize * 0.5), CInt(UnitSize * 0.5))
                                        Else
                                            .FillEllipse(WhiteBrush, CInt((StartX(i)) + (ReverseNo(i, j) - 1) * UnitSize + UnitSize * 0.25), CInt((StartY(i)) + UnitSize * 0.25), CInt(UnitSize * 0.5), CInt(UnitSize * 0.5))
                                        End If
                                    End If

                                    .DrawEllipse(P, CInt((StartX(i)) + (ReverseNo(i, j) - 1) * UnitSize + UnitSize * 0.25), CInt((StartY(i)) + UnitSize * 0.25), CInt(UnitSize * 0.5), CInt(UnitSize * 0.5))
                                End If

                            End If
                        Next
                    Next
                Next
            End With
        End Using

        ' Every path that reaches here returns True; RI now holds the drawing for Save.
        Return True
    End Function

    ''' <summary>
    ''' Left quadrants 1 and 4 mirror the column so that 1 maps to slot 8, nearest the centre line.
    ''' Right quadrants keep the column, so slot 1 is nearest the centre there too. Out-of-range
    ''' columns on the left return 0.
    ''' </summary>
    Private Function ReverseNo(ByVal Quadrant As Integer, ByVal No As Integer) As Integer
        If Quadrant = 1 Or Quadrant = 4 Then
            Select Case No
                Case 1
                    Return 8
                Case 2
                    Return 7
                Case 3
                    Return 6
                Case 4
                    Return 5
                Case 5
                    Return 4
                Case 6
                    Return 3
                Case 7
                    Return 2
                Case 8
                    Return 1
                Case Else
                    Return 0
            End Select
        Else
            Return No
        End If
    End Function

    ''' <summary>
    ''' Maps surface k to a triangle so that surface 1 always faces away from the horizontal centre
    ''' line and 3 toward it, and surface 2 always faces away from the vertical centre line and 4
    ''' toward it. For example, in quadrant 3, k=1 gives the bottom triangle. Quadrant values other
    ''' than 1 to 3 take the quadrant 4 mapping.
    ''' </summary>
    Private Function GetPosition(ByVal Quadrant As Integer, ByVal No As Integer) As Integer
        If Quadrant = 1 Then
            Return No
        ElseIf Quadrant = 2 Then
            If No = 2 Then
                Return 4
            ElseIf No = 4 Then
                Return 2
            Else
                Return No
            End If
        ElseIf Quadrant = 3 Then
            If No = 1 Then
                Return 3
            ElseIf No = 2 Then
                Return 4
            ElseIf No = 3 Then
                Return 1
            ElseIf No = 4 Then
                Return 2
            Else
                Return No
            End If
        Else
            If No = 1 Then
                Return 3
            ElseIf No = 3 Then
                Return 1
            Else
                Return No
            End If

        End If
    End Function

    ''' <summary>
    ''' Converts a column number 1 to 8 into its full-width digit. Anything else yields an empty
    ''' label.
    ''' </summary>
    Private Function ChangeWide(ByVal No As Object) As String
        Select Case No
            Case 1
                Return "１"
            Case 2
                Return "２"
            Case 3
                Return "３"
            Case 4
                Return "４"
            Case 5
                Return "５"
            Case 6
                Return "６"
            Case 7
                Return "７"
            Case 8
                Return "８"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Converts 1 to 5 into full-width letters A to E. Columns 6 to 8 get no label.
    ''' </summary>
    Private Function ChangeNyushi(ByVal No As Object) As String
        Select Case No
            Case 1
                Return "Ａ"
            Case 2
                Return "Ｂ"
            Case 3
                Return "Ｃ"
            Case 4
                Return "Ｄ"
            Case 5
                Return "Ｅ"
            Case Else
                Return ""
        End Select
    End Function

    Public Property filename As String

    ''' <summary>
    ''' With an empty argument, the filename property is used and written back to the caller's
    ''' variable through ByRef. Returns False when both names are empty, when RI has not been drawn,
    ''' or when the codec throws, since the exception is caught and ignored.
    ''' </summary>
    Public Function Save(Optional ByRef Savefilename As String = "") As Boolean

        If Savefilename = "" Then
            Savefilename = filename
        End If
        If Savefilename = "" Then
            Return False
        End If

        Try
            If RI IsNot Nothing Then
                ' Writes RI as a 24 bits-per-pixel JPEG.
                codec.Save(RI, Savefilename, RasterImageFormat.Jpeg, 24)

                Return True
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' 重複する呼び出しを検出するには

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Releases RI and the codec once. Later calls find disposedValue set and do nothing.
        If Not Me.disposedValue Then
            If disposing Then
                If RI IsNot Nothing Then
                    RI.Dispose()
                End If
                If codec IsNot Nothing Then
                    codec.Dispose()
                End If
            End If

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' このコードは、破棄可能なパターンを正しく実装できるように Visual Basic によって追加されました。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(disposing As Boolean) に記述します。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
