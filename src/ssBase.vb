' Provides a form that runs as a full-screen saver, as a child inside a host preview window, or as
' an ordinary test window. ScreenSaver, Preview or Test each set the mode and then run the form's
' own message loop. The mode kept in _ssm drives both the window styles returned by CreateParams
' and which input closes the form, so it must be set before the window handle exists. While the
' form is loaded, a mouse hook reports clicks, moves and wheel turns. In screen saver mode those,
' a key press or a loss of focus close the form, and display changes resize it to cover all
' monitors again.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Public Class ssBase

    <StructLayout(LayoutKind.Sequential)>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
        <System.Diagnostics.DebuggerNonUserCode()>
        Public Function Size() As System.Drawing.Size
            Return New System.Drawing.Size(Me.Right - Me.Left, Me.Bottom - Me.Top)
        End Function
    End Structure

    Private Declare Auto Function PostMessage Lib "user32.dll" (ByVal hWnd As System.IntPtr, ByVal Msg As UInteger, ByVal wParam As System.IntPtr, ByVal lParam As System.IntPtr) As Boolean

    <DllImport("user32.dll", EntryPoint:="GetWindowRect")>
    Private Shared Function GetWindowRect(ByVal hWnd As IntPtr, ByRef lpRect As RECT) As Boolean
    End Function

    Public Declare Auto Function SetParent Lib "user32.dll" (ByVal hWndChild As System.IntPtr, ByVal hWndNewParent As System.IntPtr) As System.IntPtr

    ' ウィンドウメッセージ
    Const WM_DISPLAYCHANGE As Integer = 126
    Const WM_APP As Integer = &H8000
    Const UM_DISPLAYCHANGED As Integer = (WM_APP + 1)

    ' ウィンドウスタイル
    Const WS_CHILD As Integer = &H40000000
    Const WS_POPUP As Integer = &H80000000
    Const WS_EX_TOOLWINDOW As Integer = &H80

    ''' <summary>
    ''' Current run mode, read by CreateParams, WndProc and every input handler, so it must be set
    ''' before the handle is created.
    ''' </summary>
    Private _ssm As SS_MODE
    ''' <summary>
    ''' Last pointer position seen by the hook in screen saver mode; -1 means nothing has been
    ''' recorded since load or the last display change.
    ''' </summary>
    Private _oldX As Integer
    Private _oldY As Integer
    Private WithEvents _mhook As LLMouseHook

    Public Overridable Sub ScreenSaver()
        Dim r As System.Drawing.Rectangle

        ' Set before the window is shown, so CreateParams adds the tool window style when the
        ' handle is created.
        _ssm = SS_MODE.SCREEN_SAVER

        System.Windows.Forms.Cursor.Hide()

        With Me
            .SuspendLayout()
            ' Covers the bounding box of all monitors and stays above other windows.
            r = ssMain.GetTotalScreenRect()
            .Location = r.Location
            .Size = r.Size
            .TopMost = True
            .ResumeLayout(False)
        End With

        ' Blocks until the form closes; the cursor is shown again only afterwards.
        System.Windows.Forms.Application.Run(Me)

        System.Windows.Forms.Cursor.Show()
    End Sub

    Public Overridable Sub Preview(h As System.IntPtr)
        _ssm = SS_MODE.PREVIEW

        ' Reading Handle here creates the window, so _ssm must already be PREVIEW for CreateParams
        ' to add WS_CHILD before the form is reparented under the host.
        SetParent(Me.Handle, h)

        With Me
            Dim s As System.Windows.Forms.AutoScaleMode = .AutoScaleMode
            Dim r As RECT

            ' AutoScaleMode is switched to Dpi only while the size is applied, then restored to
            ' the saved value.
            .AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            .SuspendLayout()
            .Location = New System.Drawing.Point(0, 0)
            ' The size comes from the host window's rectangle, so the child fills the host from
            ' its top-left corner.
            GetWindowRect(h, r)
            .Size = r.Size()
            .ResumeLayout(False)
            .AutoScaleMode = s
        End With
        System.Windows.Forms.Application.Run(Me)
    End Sub

    Public Overridable Sub Test()
        Dim ayi As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo = My.Application.Info
        Dim t As String

        _ssm = SS_MODE.TEST

        With Me
            .SuspendLayout()
            ' The caption uses the assembly title, or the assembly file name without extension
            ' when the title is blank.
            If Not (String.IsNullOrWhiteSpace(ayi.Title)) Then
                t = ayi.Title
            Else
                t = System.IO.Path.GetFileNameWithoutExtension(ayi.AssemblyName)
            End If
            .Text = t & " スクリーン セーバー"
            .StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultLocation
            ' A fixed-size 640 by 480 window that shows in the taskbar and can be minimised but
            ' not maximised.
            .Size = New System.Drawing.Size(640, 480)
            .MinimizeBox = True
            .MaximizeBox = False
            .ControlBox = True
            .ShowIcon = True
            .ShowInTaskbar = True
            .FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            .ResumeLayout(False)
        End With
        System.Windows.Forms.Application.Run(Me)
    End Sub

    Protected Overrides ReadOnly Property CreateParams As System.Windows.Forms.CreateParams
        Get
            Dim cp As System.Windows.Forms.CreateParams = MyBase.CreateParams
            ' The designer gets the parameters unchanged.
            If (Me.DesignMode) Then Return cp
            Select Case _ssm
                Case SS_MODE.SCREEN_SAVER
                    ' The tool window style keeps the full-screen form off the taskbar.
                    cp.ExStyle = cp.ExStyle Or WS_EX_TOOLWINDOW
                Case SS_MODE.PREVIEW
                    ' The child style lets the form live inside the host window given to Preview.
                    cp.Style = cp.Style Or WS_CHILD
                Case Else
            End Select
            Return cp
        End Get
    End Property

    Private Sub ssBase_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' -1 marks that no pointer position has been recorded yet.
        _oldX = -1
        _oldY = -1
        _mhook = LLMouseHook.GetInstance()
        _mhook.Start()
    End Sub

    Private Sub ssBase_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles _
        Me.FormClosed
        ' Stops the hook started on Load.
        _mhook.Quit()
    End Sub

    Private Sub ssBase_LostFocus(sender As Object, e As System.EventArgs) Handles Me.LostFocus
        ' Losing focus ends the screen saver unless the form is already being disposed.
        If (_ssm = SS_MODE.SCREEN_SAVER) And Not Me.Disposing Then
            Me.Close()
        End If
    End Sub

    Private Sub ssBase_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (_ssm = SS_MODE.SCREEN_SAVER) Then
            Me.Close()
        End If
    End Sub

    Private Sub _mhook_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles _
        _mhook.MouseDown
        If (_ssm = SS_MODE.SCREEN_SAVER) Then
            Me.Close()
        End If
    End Sub

    Private Sub _mhook_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles _
        _mhook.MouseMove
        If (_ssm = SS_MODE.SCREEN_SAVER) Then
            ' Any change in X or Y closes the form, e.g. stored (100,200) and new (101,200).
            ' Because the stored position starts at -1, the first report with a coordinate other
            ' than -1 also closes it.
            If (Math.Abs(e.X - _oldX) > 0) Or (Math.Abs(e.Y - _oldY) > 0) Then
                Me.Close()
            End If
            _oldX = e.X
            _oldY = e.Y
        End If
    End Sub

    Private Sub _mhook_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles _
        _mhook.MouseWheel
        If (_ssm = SS_MODE.SCREEN_SAVER) Then
            Me.Close()
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            ' When the display layout changes, the full-screen form is resized to the new combined
            ' monitor area, and the stored pointer position is reset.
            Case WM_DISPLAYCHANGE
                If (_ssm = SS_MODE.SCREEN_SAVER) Then
                    With Me
                        Dim r As System.Drawing.Rectangle

                        .SuspendLayout()
                        r = ssMain.GetTotalScreenRect()
                        .Location = r.Location
                        .Size = r.Size
                        .ResumeLayout(False)

                        _oldX = -1
                        _oldY = -1
                    End With
                End If
        End Select
        ' Every message, including a handled display change, still reaches the base handler.
        MyBase.WndProc(m)
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''
    ''       フォームデザイナーサポート関数
    ''

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
