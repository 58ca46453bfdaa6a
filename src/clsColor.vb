' Maps values to display colours: a green-to-yellow-to-red ramp by percentage, and a dimming step
' that scales each channel.
Imports System.Drawing

Public Class clsColor
    Public Shared Function Brightness(ByVal co As Color, ByVal br As Integer) As Color
        ' At 100 or more the colour is returned unchanged; at 50, (200, 100, 50) becomes (100, 50,
        ' 25).
        If br < 100 Then
            Dim r As Integer = co.R
            Dim g As Integer = co.G
            Dim b As Integer = co.B
            r = r * br \ 100
            g = g * br \ 100
            b = b * br \ 100
            co = Color.FromArgb(r, g, b)
        End If
        Return co
    End Function

    '(Value, Maxvalue) -> Color (Green->Yellow->Red)
    Public Shared Function GradationGYR(ByVal v As Integer, ByVal m As Integer) As Color
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer
        If m > 0 Then
            r = v * 100 \ m
        Else
            r = 0
        End If
        ' With m at 100, v of 30 gives (153, 204, 0), 75 gives (255, 128, 0), 100 gives pure red
        ' and 0 gives (0, 128, 0).
        If r > 50 Then
            g = 255 - (255 * (r - 50) \ 50)
            r = 255
            b = 0
        Else
            g = 128 + (127 * r \ 50)
            r = 255 * r \ 50
            b = 0
        End If
        Return Color.FromArgb(r, g, b)
    End Function
End Class
