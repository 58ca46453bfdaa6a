Partial Public Class ssMain

    ''' <summary>
    ''' The program's start. argv(0) is the program itself, as in C, and the return value is the
    ''' process's exit code.
    ''' </summary>
    <System.STAThread()>
    Public Shared Function Main() As Integer
        Dim argv As String() = Environment.GetCommandLineArgs()

        ' There is no options form: the notice of MainProc serves the configuration mode.
        Return New ssMain(New ssCPUPowerForm(), Nothing).MainProc(argv.Length, argv)
    End Function

    ''' <summary>
    ''' Reads the Windows screen-saver arguments into the mode and the owner or preview window.
    ''' Switches are a slash and one letter in either case; a handle follows after ":" or as the
    ''' next argument, e.g. "/p:1234" or "/p 1234". False rejects the arguments.
    ''' </summary>
    Private Function CheckOpt(argc As Integer, argv As String()) As Boolean
        Dim sw As String
        Dim hs As String = String.Empty
        Dim h As Long

        ' No argument at all is Windows' request to configure with no owner.
        If (argc < 2) Then
            _ssm = SS_MODE.CONFIG
            _handle = System.IntPtr.Zero
            Return True
        End If

        sw = argv(1)
        If (StrMid(sw, 2, 1) = ":") Then
            hs = StrMid(sw, 3)
            sw = StrMid(sw, 0, 2)
        ElseIf (argc > 2) Then
            hs = argv(2)
        End If

        Select Case sw.ToLower()
            Case "/c"
                _ssm = SS_MODE.CONFIG
            Case "/s"
                _ssm = SS_MODE.SCREEN_SAVER
                Return True
            Case "/p"
                _ssm = SS_MODE.PREVIEW
                ' The preview cannot start without the window to draw in.
                If (hs = String.Empty) Then
                    Return False
                End If
            Case "/t"
                _ssm = SS_MODE.TEST
                Return True
            Case Else
                Return False
        End Select

        ' The owner of the configuration notice is optional.
        If (hs <> String.Empty) Then
            If Not (Long.TryParse(hs, h)) Then
                Return False
            End If
            _handle = New System.IntPtr(h)
        End If

        Return True
    End Function

End Class
