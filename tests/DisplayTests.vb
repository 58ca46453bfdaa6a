Public Class DisplayTests

    ' A meter whose value the test sets, on a 0 to 100 scale, drawn in white.
    Private Class TestSpeana
        Inherits clsSpeana
        Public Level As Integer
        Protected Overrides ReadOnly Property _value As Integer
            Get
                Return Level
            End Get
        End Property
        Protected Overrides ReadOnly Property _scaleMax As Integer
            Get
                Return 100
            End Get
        End Property
        Protected Overrides Function _getColor(v As Integer, m As Integer, br As Integer) As Color
            Return Color.White
        End Function
    End Class

    ' Draws the meter once on black and tells which of the given pixels it lit.
    Private Shared Function DrawLit(spe As TestSpeana, level As Integer, ParamArray pts As Point()) As String
        Using bmp As New Bitmap(100, 100), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.Black)
            spe.Level = level
            spe.Draw(g)
            Return String.Join("", pts.Select(Function(p) If(bmp.GetPixel(p.X, p.Y).R > 0, "1", "0")))
        End Using
    End Function

    <Fact>
    Public Sub TestModeDrawsABandForTheTotalAndEachProcessor()
        Dim f As New ssCPUPowerForm()
        Dim shot As Bitmap = TestScreen.RunAndShoot(f, {"ssCPUPower.exe", "/t"}, Function() New Rectangle(f.PointToScreen(Point.Empty), f.ClientSize))

        Dim n As Integer = Environment.ProcessorCount + 1
        For i As Integer = 0 To n - 1
            Assert.True(TestScreen.HasDrawing(shot, New Rectangle(0, shot.Height * i \ n, shot.Width, shot.Height \ n)), "band " & i)
        Next
    End Sub

    <Fact>
    Public Sub ProTimeFindsTheTotalInstance()
        Assert.True(New clsProTime().Create(clsProTime.INSTANCE_TOTAL, 10))
    End Sub

    <Fact>
    Public Sub PerfCntKeepsAFixedHistoryWithItsAverageAndPeak()
        Dim pc As New clsPerfCnt()
        Dim sw As Stopwatch

        Assert.True(pc.Create("Processor", "_Total", "% Processor Time", 3))
        For i As Integer = 1 To 5
            ' Keep a processor busy between readings, so that they are not all 0.
            sw = Stopwatch.StartNew()
            Do While sw.ElapsedMilliseconds < 200
            Loop
            pc.Update()
        Next
        Assert.Equal(3, pc.HistCount)
        Assert.Equal((pc.HistValue(0) + pc.HistValue(1) + pc.HistValue(2)) / 3, pc.Average, 3)
        Assert.True(pc.Value > 0)
        Assert.True(pc.HistMax >= Math.Max(pc.HistValue(0), Math.Max(pc.HistValue(1), pc.HistValue(2))))

        ' A counter that does not exist reads 0 and keeps the same length.
        pc = New clsPerfCnt()
        Assert.False(pc.Create("No such category", "_Total", "% Processor Time", 2))
        pc.Update()
        Assert.Equal(2, pc.HistCount)
        Assert.Equal(0.0F, pc.Value)
    End Sub

    <Fact>
    Public Sub SpeanaRisesAtOnceFallsAStepAndKeepsItsPeak()
        Dim spe As New TestSpeana() With {.Rect = New Rectangle(0, 0, 10, 100), .Increase = True, .Decrease = False, .PeekKeep = True}
        Dim rows As Point() = {New Point(5, 20), New Point(5, 25), New Point(5, 35)}

        ' Bottom-up: a level of 80 fills rows 20 to 99; one step down is 70, rows 30 to 99, and
        ' the peak line stays on row 20.
        Assert.Equal("111", DrawLit(spe, 80, rows))
        Assert.Equal("101", DrawLit(spe, 0, rows))
    End Sub

    <Fact>
    Public Sub SpeanaClimbsAStepAndFallsAtOnceLeftToRight()
        Dim spe As New TestSpeana() With {.Rect = New Rectangle(0, 0, 100, 10), .Direction = clsSpeana.EDIR.HORIZONTAL, .Increase = False, .Decrease = True, .PeekKeep = False}
        Dim cols As Point() = {New Point(5, 5), New Point(15, 5)}

        Assert.Equal("10", DrawLit(spe, 80, cols))
        Assert.Equal("00", DrawLit(spe, 0, cols))
    End Sub

End Class
