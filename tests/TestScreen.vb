Friend Module TestScreen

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
