<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests

    ' The program's arguments as one line, argv(0) first; without an ssBase the display modes
    ' only parse and return.
    <Theory>
    <InlineData("/x", &HFF)>
    <InlineData("/p", &HFF)>
    <InlineData("/p:abc", &HFF)>
    <InlineData("/S", 0)>
    <InlineData("/p:42", 0)>
    <InlineData("/p 42", 0)>
    Public Sub MainProcReadsTheSaverSwitches(line As String, expected As Integer)
        Dim argv As String() = ("ssCPUPower.exe " & line).Split(" "c)

        Assert.Equal(expected, New ssMain(Nothing, Nothing).MainProc(argv.Length, argv))
    End Sub

End Class
