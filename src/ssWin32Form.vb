' Wraps a raw window handle as an IWin32Window so dialogs and message boxes can use it as their
' owner.
Imports System.Windows.Forms

Public NotInheritable Class ssWin32Form
Implements IWin32Window

    Private _handle As System.IntPtr

    Public ReadOnly Property Handle As System.IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return _handle
        End Get
    End Property

    Public Sub New(ByVal h As System.IntPtr)
        _handle = h
    End Sub

End Class
