' Maps a usage percentage to a green-to-yellow-to-red color, with an overload that also darkens it
' by a second percentage.
Imports System.Drawing

Module mdlCommon

    Public Function GetPowerColor(ByVal v As Integer, ByVal p As Integer) As Color

        Dim c As Color
        Dim r, g, b As Integer

        c = GetPowerColor(v)

        ' A p of 100 or more leaves the color unchanged. For v=100 and p=50, red becomes
        ' 255*50\100=127, giving (127,0,0).
        If p < 100 Then
            r = c.R * p \ 100
            g = c.G * p \ 100
            b = c.B * p \ 100
            c = Color.FromArgb(r, g, b)
        End If

        Return c

    End Function

    Public Function GetPowerColor(ByVal v As Integer) As Color

        Dim r, g, b As Integer

        If v > 50 Then
            ' For v=75, g=255-(255*25\50)=128, giving (255,128,0).
            g = 255 - (255 * (v - 50) \ 50)
            r = 255
            b = 0
        Else
            g = 128 + (127 * v \ 50)
            r = (255 * v) \ 50
            b = 0
        End If

        ' v=0 gives (0,128,0), v=50 gives (255,255,0) and v=100 gives (255,0,0).
        Return Color.FromArgb(r, g, b)

    End Function


End Module
