' Base for a line graph drawn into a rectangle. Subclasses override the protected data properties
' and the colour function, which return zero or Color.Empty here. Draw optionally draws a
' horizontal average line first, then draws the data line over it. Each value is scaled against
' _scaleMax to a height above the rectangle's bottom. A segment takes ForeColor when that is set,
' and otherwise the colour _getColor returns for its value.
Imports System.Drawing

Public Class clsGraph
    ''' <summary>
    ''' At 100, a subclass that passes this rate to clsColor.Brightness gets the colour undimmed.
    ''' </summary>
    Const NORMAL_BRIGHTNESS_RATE As Integer = 100
    Const AVERAGE_BRIGHTNESS_RATE As Integer = 100

    ' prop
    Private _rct As Rectangle = Rectangle.Empty
    Private _fco As Color = Color.Empty
    Private _aco As Color = Color.Empty
    Private _drawAvg As Boolean = False

    ' prop(def) : pure
    Protected Overridable ReadOnly Property _data(n As Integer) As Integer
        Get
            Return 0
        End Get
    End Property
    Protected Overridable ReadOnly Property _dataCount As Integer
        Get
            Return 0
        End Get
    End Property
    Protected Overridable ReadOnly Property _dataAverage As Integer
        Get
            Return 0
        End Get
    End Property
    Protected Overridable ReadOnly Property _scaleMax As Integer
        Get
            Return 0
        End Get
    End Property
    Protected Overridable Function _getColor(ByVal v As Integer, ByVal m As Integer, ByVal br As Integer) As Color
        Return Color.Empty
    End Function

    ' prop : R/W
    Public Overridable Property Rect As Rectangle
        Get
            Return _rct
        End Get
        Set(ByVal value As Rectangle)
            _rct = value
        End Set
    End Property
    Public Overridable Property ForeColor As Color
        Get
            Return _fco
        End Get
        Set(ByVal value As Color)
            _fco = value
        End Set
    End Property
    Public Overridable Property AverageColor As Color
        Get
            Return _aco
        End Get
        Set(ByVal value As Color)
            _aco = value
        End Set
    End Property
    Public Overridable Property DrawAverage As Boolean
        Get
            Return _drawAvg
        End Get
        Set(ByVal value As Boolean)
            _drawAvg = value
        End Set
    End Property

    ' mtd
    Public Overridable Sub Draw(ByVal g As Graphics)
        If DrawAverage Then
            DrawLineAvg(g)
        End If
        DrawLines(g)
    End Sub

    ' mtd : rct -> p0
    Protected Sub DrawLines(ByVal g As Graphics)
        Dim br0 As Integer = 0
        Dim br1 As Integer = _dataCount - 1
        Dim pos As Point ' rct -> p0
        Dim pen As Pen
        Dim bru As Brush
        Dim pp0 As Point
        ' With no data the loop never runs, and a single point draws nothing. Each later point
        ' draws a segment from the previous one.
        For i = br0 To br1
            ' Points are spaced by Width / count, so a width of 100 with 5 points puts x at 0, 20,
            ' 40, 60 and 80. The last point stops short of the right edge.
            Dim vp0 As Integer = Rect.Width * i \ _dataCount
            Dim vp1 As Integer
            If _scaleMax > 0 Then
                ' With height 50, scale 100 and value 40, the point sits 20 pixels above the
                ' bottom. A scale of zero or less pins the line to the bottom instead of dividing
                ' by zero.
                vp1 = Rect.Height * _data(i) \ _scaleMax
            Else
                vp1 = 0
            End If
            If i = br0 Then
                pp0 = New Point(Rect.Left + vp0, Rect.Bottom - vp1)
            Else
                pos = New Point(Rect.Left + vp0, Rect.Bottom - vp1)
                If ForeColor <> Color.Empty Then
                    bru = New SolidBrush(ForeColor)
                Else
                    ' Each segment takes the colour of the value at its right-hand end.
                    bru = New SolidBrush(_getColor(_data(i), _scaleMax, NORMAL_BRIGHTNESS_RATE))
                End If
                pen = New Pen(bru)
                g.DrawLine(pen, pp0, pos)
                ' The pen and brush are made for each segment and disposed at once.
                pen.Dispose()
                bru.Dispose()
                pp0 = pos
            End If
        Next

    End Sub

    ' mtd : rct -> p0
    Protected Sub DrawLineAvg(ByVal g As Graphics)
        Dim p0 As Point
        Dim p1 As Point
        Dim vp1 As Integer

        Dim pen As Pen
        Dim bru As Brush

        Dim r As Rectangle = Rect

        If _scaleMax > 0 Then
            ' The average uses the same scaling as the data, so the line matches points of equal
            ' value.
            vp1 = r.Height * _dataAverage \ _scaleMax
        Else
            vp1 = 0
        End If
        p0 = New Point(r.Left, r.Bottom - vp1)
        p1 = New Point(r.Right, r.Bottom - vp1)
        If AverageColor <> Color.Empty Then
            bru = New SolidBrush(AverageColor)
        Else
            bru = New SolidBrush(_getColor(_dataAverage, _scaleMax, AVERAGE_BRIGHTNESS_RATE))
        End If
        pen = New Pen(bru)
        g.DrawLine(pen, p0, p1)
        pen.Dispose()
        bru.Dispose()
    End Sub
End Class
