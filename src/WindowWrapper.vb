''' <summary>
''' Wraps a raw native window handle so it can be passed wherever an IWin32Window is expected.
''' </summary>
Public Class WindowWrapper
    Implements IWin32Window

    Private _handle As IntPtr
    Public Sub New(ByVal hWnd As IntPtr)
        ' The handle is stored unchecked, so IntPtr.Zero is kept and returned by Handle.
        _handle = hWnd
    End Sub

    Public ReadOnly Property Handle As System.IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return _handle
        End Get
    End Property
End Class
