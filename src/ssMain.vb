' Dispatches the screen saver to its run mode. CheckOpt is consulted first, and if it fails
' MainProc returns 255; otherwise _ssm selects configuration, full-screen, preview or test. The
' ssBase form and the optional configuration form arrive through the constructor. The ssBase
' methods run their own message loops, so MainProc returns only after they close.
' GetTotalScreenRect is shared with ssBase to size the full-screen window across all monitors.
Imports System.Reflection
Imports System.Windows.Forms

Partial Public Class ssMain

    ''' <summary>
    ''' Defaults to configuration mode when nothing changes it.
    ''' </summary>
    Private _ssm As SS_MODE = SS_MODE.CONFIG
    ''' <summary>
    ''' Window handle used as the dialog owner in configuration mode and as the host in preview
    ''' mode; zero means none.
    ''' </summary>
    Private _handle As System.IntPtr = System.IntPtr.Zero
    Private _ss As ssBase = Nothing
    Private _cnf As System.Windows.Forms.Form = Nothing

    Public Sub New(ss As ssBase, cnf As System.Windows.Forms.Form)
        _ss = ss
        _cnf = cnf
    End Sub

    Public Function MainProc(argc As Integer, argv As String()) As Integer
        Dim h As IWin32Window
        Dim t As String
        Dim m As String

        ' An option failure exits with 255 before anything is shown.
        If (Not CheckOpt(argc, argv)) Then
            Return &HFF
        End If

        Select Case _ssm
            Case SS_MODE.CONFIG
                Dim ayi As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo = My.Application.Info

                ' A nonzero handle is wrapped so that the dialog or message box is owned by that
                ' window.
                If (_handle <> System.IntPtr.Zero) Then
                    h = New ssWin32Form(_handle)
                Else
                    h = Nothing
                End If

                If (_cnf IsNot Nothing) Then
                    If (h IsNot Nothing) Then
                        _cnf.ShowDialog(h)
                    Else
                        _cnf.ShowDialog()
                    End If
                    ' ShowDialog does not dispose the form, so it is disposed here once it closes.
                    _cnf.Dispose()
                Else
                    ' Without a configuration form, a message box says there are no options,
                    ' titled from the assembly title or file name.
                    If Not (String.IsNullOrWhiteSpace(ayi.Title)) Then
                        t = ayi.Title
                    Else
                        t = System.IO.Path.GetFileNameWithoutExtension(ayi.AssemblyName)
                    End If
                    t = t & " スクリーン セーバー"

                    m = "オプションなし" & ControlChars.NewLine & _
                        ControlChars.NewLine & _
                        "このスクリーンセーバーには、設定できるオプションはありません。"

                    If (h IsNot Nothing) Then
                        MessageBox.Show(h, m, t, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show(m, t, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If

            Case SS_MODE.SCREEN_SAVER
                ' Each running mode does nothing when no ssBase was supplied, and MainProc still
                ' returns 0.
                If (_ss IsNot Nothing) Then
                    _ss.ScreenSaver()
                End If

            Case SS_MODE.PREVIEW
                If (_ss IsNot Nothing) Then
                    _ss.Preview(_handle)
                End If

            Case SS_MODE.TEST
                If (_ss IsNot Nothing) Then
                    _ss.Test()
                End If

            Case Else
        End Select

        Return 0
    End Function

    ''' <summary>
    ''' Union of all monitor bounds, starting from the primary screen. E.g. a primary screen at 0,0
    ''' to 1920,1080 and a second at -1280,0 to 0,1024 give a rectangle at (-1280,0) sized 3200 by
    ''' 1080.
    ''' </summary>
    Public Shared Function GetTotalScreenRect() As System.Drawing.Rectangle
        Dim l, t, r, b As Integer

        l = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Left
        t = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Top
        r = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Right
        b = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Bottom

        For Each s As System.Windows.Forms.Screen In System.Windows.Forms.Screen.AllScreens
            l = Math.Min(l, s.Bounds.Left)
            t = Math.Min(t, s.Bounds.Top)
            r = Math.Max(r, s.Bounds.Right)
            b = Math.Max(b, s.Bounds.Bottom)
        Next

        Return New System.Drawing.Rectangle(l, t, (r - l), (b - t))
    End Function

    ''' <summary>
    ''' Returns an empty string instead of throwing for a negative index or length or a range past
    ''' the end; e.g. "abcdef", 2, 3 gives "cde", but 4, 3 gives empty.
    ''' </summary>
    Private Function StrMid(strbuff As String, index As Integer, length As Integer) As String
        If ((index < 0) Or (length < 0)) Then
            Return String.Empty
        End If

        If (strbuff.Length < (index + length)) Then
            Return String.Empty
        End If

        Return strbuff.Substring(index, length)
    End Function

    Private Function StrMid(strbuff As String, index As Integer) As String
        ' Takes the rest of the string. An index past the end makes the length negative and yields
        ' empty, and an index equal to the length yields an empty substring.
        Return StrMid(strbuff, index, strbuff.Length - index)
    End Function

End Class
