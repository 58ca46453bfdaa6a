Imports System.Drawing

''' <summary>
''' Base level meter (speana) of a value on 0 to the scale max inside Rect; the defaults give a
''' zero value, zero scale and Color.Empty, so subclasses must override them.
''' </summary>
Public Class clsSpeana
    Const NORMAL_BRIGHTNESS_RATE As Integer = 100
    ' A level that does not follow at once moves this percent of the scale per Draw.
    Const STEP_RATE As Integer = 10

    Public Enum EDIR
        VERTICAL
        HORIZONTAL
    End Enum

    ' prop
    Private _rct As Rectangle = Rectangle.Empty
    Private _dir As EDIR = EDIR.VERTICAL
    Private _inc As Boolean = True
    Private _dec As Boolean = True
    Private _peekKeep As Boolean = False
    Private _lvl As Integer = 0
    Private _peek As Integer = 0

    ' prop(def) : pure
    Protected Overridable ReadOnly Property _value As Integer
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
    Public Overridable Property Direction As EDIR
        Get
            Return _dir
        End Get
        Set(ByVal value As EDIR)
            _dir = value
        End Set
    End Property
    ' True: a rise of the value is shown at once; False: the level climbs a step per Draw.
    Public Overridable Property Increase As Boolean
        Get
            Return _inc
        End Get
        Set(ByVal value As Boolean)
            _inc = value
        End Set
    End Property
    ' True: a fall of the value is shown at once; False: the level drops a step per Draw.
    Public Overridable Property Decrease As Boolean
        Get
            Return _dec
        End Get
        Set(ByVal value As Boolean)
            _dec = value
        End Set
    End Property
    ' True: a line marks the highest level shown so far.
    Public Overridable Property PeekKeep As Boolean
        Get
            Return _peekKeep
        End Get
        Set(ByVal value As Boolean)
            _peekKeep = value
        End Set
    End Property

    ' mtd
    Public Overridable Sub Draw(ByVal g As Graphics)
        Dim v As Integer = _value
        Dim stp As Integer = Math.Max(1, _scaleMax * STEP_RATE \ 100)

        ' The level moves toward the value, at once or a step at a time, and never past it.
        If v > _lvl Then
            If Increase Then
                _lvl = v
            Else
                _lvl = Math.Min(v, _lvl + stp)
            End If
        ElseIf v < _lvl Then
            If Decrease Then
                _lvl = v
            Else
                _lvl = Math.Max(v, _lvl - stp)
            End If
        End If
        ' The peak only rises.
        If _peek < _lvl Then
            _peek = _lvl
        End If

        DrawBar(g, _lvl, False)
        If PeekKeep Then
            DrawBar(g, _peek, True)
        End If
    End Sub

    ' mtd : rct -> p0
    Private Sub DrawBar(ByVal g As Graphics, ByVal v As Integer, ByVal line As Boolean)
        Dim r As Rectangle = Rect
        Dim vp As Integer

        ' A scale max of 0 or less draws nothing and avoids dividing by zero.
        If _scaleMax <= 0 Or v <= 0 Then Return

        ' A line is the last pixel row or column that the bar of the same level fills.
        If Direction = EDIR.VERTICAL Then
            vp = r.Height * v \ _scaleMax
            If line Then
                r = New Rectangle(r.Left, r.Bottom - vp, r.Width, 1)
            Else
                r = New Rectangle(r.Left, r.Bottom - vp, r.Width, vp)
            End If
        Else
            vp = r.Width * v \ _scaleMax
            If line Then
                r = New Rectangle(r.Left + vp - 1, r.Top, 1, r.Height)
            Else
                r = New Rectangle(r.Left, r.Top, vp, r.Height)
            End If
        End If
        Using bru As New SolidBrush(_getColor(v, _scaleMax, NORMAL_BRIGHTNESS_RATE))
            g.FillRectangle(bru, r)
        End Using
    End Sub
End Class
