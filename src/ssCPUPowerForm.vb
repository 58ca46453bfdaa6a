''' <summary>
''' The saver itself: one band for the total and one per processor, each with the counter's
''' value, graph and level meter, redrawn once a second in every display mode.
''' </summary>
Public Class ssCPUPowerForm
    Inherits ssBase

    ' One sample a second, so the graph spans a minute.
    Const HIST_MAX As Integer = 60
    Const UPDATE_INTERVAL As Integer = 1000

    Private _pis As New List(Of clsProInfo)()
    Private WithEvents _tmr As New System.Windows.Forms.Timer()

    Public Sub New()
        MyBase.New()

        Me.DoubleBuffered = True

        ' INSTANCE_TOTAL is -1, so the total comes first and the processors follow in order.
        For i As Integer = clsProTime.INSTANCE_TOTAL To Environment.ProcessorCount - 1
            Dim pi As New clsProInfo()
            pi.ProTime.Create(i, HIST_MAX)
            _pis.Add(pi)
        Next
        _tmr.Interval = UPDATE_INTERVAL
    End Sub

    Private Sub ssCPUPowerForm_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        _tmr.Start()
    End Sub

    Private Sub ssCPUPowerForm_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles _
        Me.FormClosed
        _tmr.Stop()
    End Sub

    Private Sub _tmr_Tick(sender As Object, e As System.EventArgs) Handles _tmr.Tick
        For Each pi As clsProInfo In _pis
            pi.ProTime.Update()
        Next
        Me.Invalidate()
    End Sub

    Private Sub ssCPUPowerForm_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim r As System.Drawing.Rectangle = Me.ClientRectangle
        Dim n As Integer = _pis.Count

        For i As Integer = 0 To n - 1
            ' Bands split the client height evenly, top to bottom; each keeps a 2 px margin.
            Dim b As New System.Drawing.Rectangle(r.Left, r.Top + r.Height * i \ n, r.Width, r.Height \ n)
            Dim vw As Integer
            Dim sw As Integer

            b.Inflate(-2, -2)
            ' The value takes the left quarter, the meter a sixteenth at the right, the graph the
            ' rest between them.
            vw = b.Width \ 4
            sw = b.Width \ 16
            With _pis(i)
                .Value.FontName = Me.Font.Name
                .Value.Rect = New System.Drawing.Rectangle(b.Left, b.Top, vw, b.Height)
                .Graph.Rect = New System.Drawing.Rectangle(b.Left + vw, b.Top, b.Width - vw - sw, b.Height)
                .Speana.Rect = New System.Drawing.Rectangle(b.Right - sw, b.Top, sw, b.Height)
                .Graph.Draw(e.Graphics)
                .Speana.Draw(e.Graphics)
                .Value.Draw(e.Graphics)
            End With
        Next
    End Sub

End Class
