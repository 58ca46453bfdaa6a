Friend Module TestScreen

    ' Runs the mode that argv names as the program does, takes a shot of area after 2.5 s, once
    ' the counters have been read, and closes the saver; MainProc must return 0.
    Function RunAndShoot(f As ssBase, argv As String(), area As Func(Of Rectangle)) As Bitmap
        Dim bmp As Bitmap = Nothing
        Using tmr As New Timer() With {.Interval = 2500}
            AddHandler tmr.Tick, Sub()
                                     tmr.Stop()
                                     bmp = Shot(area())
                                     f.Close()
                                 End Sub
            tmr.Start()
            Assert.Equal(0, New ssMain(f, Nothing).MainProc(argv.Length, argv))
        End Using
        Return bmp
    End Function

    ' What the screen shows inside r, as a person would see it.
    Function Shot(r As Rectangle) As Bitmap
        Dim bmp As New Bitmap(r.Width, r.Height)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.CopyFromScreen(r.Location, Point.Empty, r.Size)
        End Using
        Return bmp
    End Function

    ' True when some pixel inside r is neither black nor white.
    Function HasDrawing(bmp As Bitmap, r As Rectangle) As Boolean
        For y As Integer = r.Top To r.Bottom - 1
            For x As Integer = r.Left To r.Right - 1
                Dim c As Color = bmp.GetPixel(x, y)
                If c.ToArgb() <> Color.Black.ToArgb() And c.ToArgb() <> Color.White.ToArgb() Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function

End Module
