''' <summary>
''' Presents a raw window handle as an IWin32Window, so a native window can be passed where Windows
''' Forms expects an owner.
''' </summary>
Public Class WindowWrapper
    Implements System.Windows.Forms.IWin32Window

    Public Sub New(ByVal handle As IntPtr)
        _hwnd = handle
    End Sub

    Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return _hwnd
        End Get
    End Property
    Private _hwnd As IntPtr
End Class
