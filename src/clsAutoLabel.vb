' Draws one line of text fitted to a rectangle, with an optional offset shadow beneath it.
' Changing the font name, the sizing string or the rectangle's size only raises a flag. The font
' is then rebuilt lazily on the next PreRender or Draw, sized so that MaxString fits the
' rectangle, and it is kept until the next such change. Setting a colour replaces its brush and
' disposes the old one, and a layer whose colour was never set is not drawn.
Imports System.Drawing

Public Class clsAutoLabel
    ' prop
    Private _fname As String = String.Empty
    Private _maxString As String = String.Empty
    Private _rct As Rectangle = Rectangle.Empty
    Private _drawShadow As Boolean = False
    Private _leftAlign As Boolean = True
    Private _fnt As Font = Nothing
    Private _fbr As Brush = Nothing
    Private _bbr As Brush = Nothing
    ''' <summary>
    ''' Raised when a change affects font size; PreRender and Draw rebuild the font and clear it.
    ''' </summary>
    Private _cfFlag As Boolean = False

    Public Property FontName As String
        Get
            Return _fname
        End Get
        Set(ByVal value As String)
            If _fname <> value Then
                _cfFlag = True
            End If
            _fname = value
        End Set
    End Property
    Public Property MaxString As String
        Get
            Return _maxString
        End Get
        Set(ByVal value As String)
            If _maxString <> value Then
                _cfFlag = True
            End If
            _maxString = value
        End Set
    End Property
    Public Property Rect As Rectangle
        Get
            Return _rct
        End Get
        Set(ByVal value As Rectangle)
            ' Only width and height affect the font size, so moving the rectangle keeps the
            ' current font.
            If _rct.Width <> value.Width Or _rct.Height <> value.Height Then
                _cfFlag = True
            End If
            _rct = value
        End Set
    End Property
    Public Property DrawShadow As Boolean
        Get
            Return _drawShadow
        End Get
        Set(ByVal value As Boolean)
            _drawShadow = value
        End Set
    End Property
    Public Property LeftAlign As Boolean
        Get
            Return _leftAlign
        End Get
        Set(ByVal value As Boolean)
            _leftAlign = value
        End Set
    End Property


    Public Property ForeColor As Color
        Get
            Return Color.Empty
        End Get
        Set(ByVal value As Color)
            If _fbr IsNot Nothing Then
                _fbr.Dispose()
            End If
            _fbr = New SolidBrush(value)
        End Set
    End Property
    Public Property ShadowColor As Color
        Get
            Return Color.Empty
        End Get
        Set(ByVal value As Color)
            If _bbr IsNot Nothing Then
                _bbr.Dispose()
            End If
            _bbr = New SolidBrush(value)
        End Set
    End Property


    ' mtd

    Public Function PreRender(ByVal g As Graphics) As Boolean
        ' The flag is cleared even when building fails, but the font is then null, so the next
        ' call tries again.
        Dim rst As Boolean
        If _cfFlag Then
            rst = CreateFont(g)
            _cfFlag = False
        Else
            If _fnt Is Nothing Then
                rst = CreateFont(g)
            Else
                rst = True
            End If
        End If
        Return rst
    End Function


    ' mtd
    Public Sub Draw(ByVal g As Graphics, ByVal s As String)
        Dim sft As Integer
        Dim rct As Rectangle
        Dim rst As Boolean

        If _cfFlag Then
            rst = CreateFont(g)
            _cfFlag = False
        Else
            If _fnt Is Nothing Then
                rst = CreateFont(g)
            Else
                rst = True
            End If
        End If

        If rst Then
            If DrawShadow Then
                ' The shadow offset grows with the font: above 48 points it is 3 pixels, above 16
                ' points it is 2, otherwise 1. A 20-point font puts the shadow 2 pixels right and
                ' down.
                Dim ptsz As Single = _fnt.SizeInPoints
                If ptsz > 48 Then
                    sft = 3
                ElseIf ptsz > 16 Then
                    sft = 2
                Else
                    sft = 1
                End If
                rct = Rect
                rct.Offset(sft, sft)
                ' The shadow goes first so that the main text, drawn next, covers it.
                DrawText(g, rct, _bbr, s)
            End If

            DrawText(g, _rct, _fbr, s)
        End If
    End Sub
    'mtd - private
    Private Sub DrawText(ByVal g As Graphics, ByVal rct As Rectangle, ByVal br As Brush, ByVal s As String)
        ' A brush exists only after ForeColor or ShadowColor is set, so an unset colour skips that
        ' layer.
        If br Is Nothing Then Return

        Using sf As New StringFormat()

            With sf
                If LeftAlign Then
                    .Alignment = StringAlignment.Near
                Else
                    .Alignment = StringAlignment.Far
                End If
                .LineAlignment = StringAlignment.Center
            End With
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
            g.DrawString(s, _fnt, br, rct, sf)
        End Using
    End Sub

    Private Function CreateFont(ByVal g As Graphics) As Boolean
        Dim ex As Exception
        Try
            If _fnt IsNot Nothing Then
                _fnt.Dispose()
            End If
            ' A computed size of zero makes the Font constructor throw. The Catch turns this into
            ' a null font and a False result, so nothing is drawn.
            _fnt = New Font(_fname, CalcFontSize(g, _fname, _rct.Size, _maxString))
            Return True
        Catch ex
            _fnt = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Text size scales about linearly with point size, so measuring at one point and dividing
    ''' gives the largest whole size that fits both ways. For example, a 100 by 40 rectangle and a
    ''' 2.5 by 1.2 measure give 40 across and 33 down, and the smaller, 33, is used.
    ''' </summary>
    Private Function CalcFontSize(ByVal g As Graphics, ByVal fname As String, ByVal siz As Size, ByVal buff As String) As Integer
        Dim ex As Exception
        Dim dsz As SizeF
        Dim pw As Integer
        Dim ph As Integer

        Try
            Using fnt As New Font(fname, 1)
                If Not String.IsNullOrEmpty(buff) Then
                    dsz = g.MeasureString(buff, fnt)
                Else
                    ' With no sizing string, or if measuring throws, a 1 by 1 measure makes the
                    ' size the smaller of the rectangle's width and height.
                    dsz = New SizeF(1.0, 1.0)
                End If
            End Using
        Catch ex
            dsz = New SizeF(1.0, 1.0)
        End Try

        pw = Fix(siz.Width / dsz.Width)
        ph = Fix(siz.Height / dsz.Height)
        If pw < ph Then
            Return pw
        Else
            Return ph
        End If
    End Function
End Class
