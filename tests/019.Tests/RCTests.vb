Imports System.Drawing
Imports System.IO
Imports Xunit

''' <summary>
''' RC.exe's work that needs no window: the radar chart picture of an exam, and the windowless -a
''' start, which the licence check stops here.
''' </summary>
Public Class RCTests
    Implements IDisposable

    ReadOnly Base As New TestBase()

    Public Sub New()
        UseTestFolder()
    End Sub

    ' Apart from New: Mono runs RCStart's initializer when it compiles a method that uses it, which
    ' must come after the test's registry is there.
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Sub UseTestFolder()
        RCStart.GR = New GlobalRegistry(False, True, False, False)
        RCStart.BS = RCStart.GR.BS
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Base.Dispose()
    End Sub

    <Fact>
    Public Sub ChartPictureDrawsEachRatingOnItsSpoke()
        Dim rd As New RCItem With {.Items = New List(Of RCSubItem)}
        For Each v In {1.0, 0.0, 0.5, 0.0}
            rd.Items.Add(New RCSubItem("項目") With {.HyokaChart = v})
        Next
        Dim fn = Path.Combine(Base.Folder, "RC20240501.jpg")
        Assert.True(SetImage(rd, fn))
        Dim Blue = Function(c As Color) c.B > 200 AndAlso c.R < 60
        Using bmp As New Bitmap(fn)
            Assert.Equal(New Size(2000, 1140), bmp.Size)
            ' Item 0 (top) is rated full, item 2 (bottom) half; items 1 and 3 at 0 keep 0.1 of the radius.
            Assert.True(Blue(bmp.GetPixel(1010, 300)))
            Assert.True(Blue(bmp.GetPixel(1010, 700)))
            Assert.False(Blue(bmp.GetPixel(1010, 860)))
            Assert.True(Blue(bmp.GetPixel(1030, 575)))
            Assert.False(Blue(bmp.GetPixel(1200, 575)))
        End Using
    End Sub

    <Fact>
    Public Sub WindowlessPictureStartStopsAtTheLicence()
        Dim Said As New StringWriter
        Dim Was = Console.Error
        Console.SetError(Said)
        Try
            Assert.Equal(0, MakePicture({"/c", "1", "/d", "2024/05/01", "/a"}))
        Finally
            Console.SetError(Was)
        End Try
        Assert.Equal("ライセンス登録を行ってください", Said.ToString.Trim)
        Assert.False(Directory.Exists(Path.Combine(RCStart.GR.GetPatientFolder("1"), "CP")))
    End Sub
End Class
