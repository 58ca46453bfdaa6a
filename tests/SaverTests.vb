''' <summary>
''' Both tests run the saver through ssMain.MainProc on the real screen. The first starts
''' screen-saver mode, moves the mouse with xdotool from another thread after 1.5 s, and checks that
''' the form was still open until then and closed before the 8 s fallback. The second runs preview
''' mode inside a borderless white host form and checks a shot of the host.
''' </summary>
Public Class SaverTests

    <Fact>
    Public Sub ScreenSaverStaysUntilTheMouseMovesAndThenCloses()
        Dim f As New ssCPUPowerForm()
        Dim closed As Boolean = False
        Dim openBeforeInput As Boolean = False
        Dim timedOut As Boolean = False
        ' If the saver never closes, this timer closes it after 8 s and flags the run, so the test
        ' fails instead of hanging.
        Dim tmr As New Timer() With {.Interval = 8000}
        AddHandler f.FormClosed, Sub() closed = True
        AddHandler tmr.Tick, Sub()
                                 timedOut = True
                                 f.Close()
                             End Sub
        tmr.Start()
        Dim input As New System.Threading.Thread(
            Sub()
                ' MainProc blocks the test thread, so the input comes from here.
                System.Threading.Thread.Sleep(1500)
                openBeforeInput = Not closed
                Process.Start("xdotool", "mousemove_relative 5 5").WaitForExit()
            End Sub)
        input.Start()

        Assert.Equal(0, New ssMain(f, Nothing).MainProc(2, {"ssCPUPower.exe", "/s"}))
        tmr.Dispose()
        ' Joining before the asserts makes sure openBeforeInput has been written.
        input.Join()
        Assert.True(openBeforeInput)
        Assert.False(timedOut)
    End Sub

    <Fact>
    Public Sub PreviewDrawsInsideTheHostWindowAtItsSize()
        Dim host As New Form() With {.FormBorderStyle = FormBorderStyle.None, .StartPosition = FormStartPosition.Manual,
                                     .Location = New Point(100, 100), .Size = New Size(400, 300), .BackColor = Color.White}
        Dim shot As Bitmap

        host.Show()
        shot = TestScreen.RunAndShoot(New ssCPUPowerForm(), {"ssCPUPower.exe", "/p", host.Handle.ToString()},
                                      Function() New Rectangle(host.PointToScreen(Point.Empty), host.ClientSize))
        host.Close()
        ' The saver's black covers the host to its far corner, and its bands are drawn on it.
        Assert.Equal(Color.Black.ToArgb(), shot.GetPixel(shot.Width - 2, shot.Height - 2).ToArgb())
        Assert.True(TestScreen.HasDrawing(shot, New Rectangle(Point.Empty, shot.Size)))
    End Sub

End Class
