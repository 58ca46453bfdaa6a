Imports System.Drawing

''' <summary>
''' Base value display that writes the formatted value inside Rect through a clsAutoLabel; the
''' defaults give an empty text, zero scale and Color.Empty, so subclasses must override them.
''' </summary>
Public Class clsValue
    Const NORMAL_BRIGHTNESS_RATE As Integer = 100

    ' prop
    Private _lbl As New clsAutoLabel()

    ' prop(def) : pure
    Protected Overridable ReadOnly Property _fontMaxString As String
        Get
            Return String.Empty
        End Get
    End Property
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
    Protected Overridable Function _format(ByVal v As Integer) As String
        Return String.Empty
    End Function

    ' prop : R/W
    Public Overridable Property Rect As Rectangle
        Get
            Return _lbl.Rect
        End Get
        Set(ByVal value As Rectangle)
            _lbl.Rect = value
        End Set
    End Property
    Public Overridable Property FontName As String
        Get
            Return _lbl.FontName
        End Get
        Set(ByVal value As String)
            _lbl.FontName = value
        End Set
    End Property

    ' mtd
    Public Overridable Sub Draw(ByVal g As Graphics)
        Dim v As Integer = _value
        ' The label keeps its font until the max string, font name or rectangle size changes.
        _lbl.MaxString = _fontMaxString
        _lbl.ForeColor = _getColor(v, _scaleMax, NORMAL_BRIGHTNESS_RATE)
        _lbl.Draw(g, _format(v))
    End Sub
End Class
