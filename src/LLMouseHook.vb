Imports System.Runtime.InteropServices

''' <summary>
''' Low-level mouse hook (WH_MOUSE_LL) that reports the mouse anywhere on the screen, in screen
''' coordinates, whichever window it is over. One instance serves the whole program.
''' </summary>
Public Class LLMouseHook

    <StructLayout(LayoutKind.Sequential)>
    Private Structure MSLLHOOKSTRUCT
        Public X As Integer
        Public Y As Integer
        Public mouseData As Integer
        Public flags As Integer
        Public time As Integer
        Public dwExtraInfo As System.IntPtr
    End Structure

    Private Delegate Function LowLevelMouseProc(ByVal nCode As Integer, ByVal wParam As System.IntPtr, ByVal lParam As System.IntPtr) As System.IntPtr

    Private Declare Auto Function SetWindowsHookEx Lib "user32.dll" (ByVal idHook As Integer, ByVal lpfn As LowLevelMouseProc, ByVal hMod As System.IntPtr, ByVal dwThreadId As UInteger) As System.IntPtr
    Private Declare Auto Function CallNextHookEx Lib "user32.dll" (ByVal hhk As System.IntPtr, ByVal nCode As Integer, ByVal wParam As System.IntPtr, ByVal lParam As System.IntPtr) As System.IntPtr
    Private Declare Auto Function UnhookWindowsHookEx Lib "user32.dll" (ByVal hhk As System.IntPtr) As Boolean

    ' フック
    Const WH_MOUSE_LL As Integer = 14

    ' マウスメッセージ
    Const WM_MOUSEMOVE As Integer = &H200
    Const WM_LBUTTONDOWN As Integer = &H201
    Const WM_RBUTTONDOWN As Integer = &H204
    Const WM_MBUTTONDOWN As Integer = &H207
    Const WM_MOUSEWHEEL As Integer = &H20A
    Const WM_XBUTTONDOWN As Integer = &H20B

    Private Shared _instance As LLMouseHook = Nothing
    ' The delegate is kept here so that it is not collected while the hook calls it.
    Private _proc As LowLevelMouseProc = Nothing
    Private _hhk As System.IntPtr = System.IntPtr.Zero

    Public Event MouseDown As MouseEventHandler
    Public Event MouseMove As MouseEventHandler
    Public Event MouseWheel As MouseEventHandler

    Public Shared Function GetInstance() As LLMouseHook
        If (_instance Is Nothing) Then
            _instance = New LLMouseHook()
        End If
        Return _instance
    End Function

    Public Sub Start()
        _proc = New LowLevelMouseProc(AddressOf HookProc)
        _hhk = SetWindowsHookEx(WH_MOUSE_LL, _proc, Marshal.GetHINSTANCE(GetType(LLMouseHook).Module), 0)
    End Sub

    Public Sub Quit()
        ' No call of HookProc comes after the hook is removed.
        If (_hhk <> System.IntPtr.Zero) Then
            UnhookWindowsHookEx(_hhk)
            _hhk = System.IntPtr.Zero
        End If
    End Sub

    Private Function HookProc(ByVal nCode As Integer, ByVal wParam As System.IntPtr, ByVal lParam As System.IntPtr) As System.IntPtr
        ' A negative code must go on to the next hook untouched.
        If (nCode >= 0) Then
            Dim ms As MSLLHOOKSTRUCT = CType(Marshal.PtrToStructure(lParam, GetType(MSLLHOOKSTRUCT)), MSLLHOOKSTRUCT)

            Select Case wParam.ToInt32()
                Case WM_MOUSEMOVE
                    RaiseEvent MouseMove(Me, New MouseEventArgs(MouseButtons.None, 0, ms.X, ms.Y, 0))
                Case WM_LBUTTONDOWN
                    RaiseEvent MouseDown(Me, New MouseEventArgs(MouseButtons.Left, 1, ms.X, ms.Y, 0))
                Case WM_RBUTTONDOWN
                    RaiseEvent MouseDown(Me, New MouseEventArgs(MouseButtons.Right, 1, ms.X, ms.Y, 0))
                Case WM_MBUTTONDOWN
                    RaiseEvent MouseDown(Me, New MouseEventArgs(MouseButtons.Middle, 1, ms.X, ms.Y, 0))
                Case WM_XBUTTONDOWN
                    RaiseEvent MouseDown(Me, New MouseEventArgs(If((ms.mouseData >> 16) = 2, MouseButtons.XButton2, MouseButtons.XButton1), 1, ms.X, ms.Y, 0))
                Case WM_MOUSEWHEEL
                    ' The wheel's delta is the signed high word, e.g. 120 for one notch away from
                    ' the user.
                    RaiseEvent MouseWheel(Me, New MouseEventArgs(MouseButtons.None, 0, ms.X, ms.Y, ms.mouseData >> 16))
            End Select
        End If
        Return CallNextHookEx(_hhk, nCode, wParam, lParam)
    End Function

End Class
