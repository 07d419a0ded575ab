Imports System.Runtime.InteropServices

Namespace Windows
    ''' <summary>
    ''' Windows 7 taskbar grouping: processes with the same application id share one taskbar button.
    ''' </summary>
    Public Class Taskbar
        <DllImport("shell32.dll", CharSet:=CharSet.Unicode)>
        Private Shared Function SetCurrentProcessExplicitAppUserModelID(ByVal appID As String) As Integer
        End Function

        ''' <summary>
        ''' True on Windows 7 (NT 6.1) or later; False elsewhere, e.g. under Mono on Linux.
        ''' </summary>
        Public Shared ReadOnly Property RunningOnWin7 As Boolean
            Get
                Return Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso Environment.OSVersion.Version >= New Version(6, 1)
            End Get
        End Property

        ''' <summary>
        ''' Sets this process's application id; callers check RunningOnWin7 first.
        ''' </summary>
        Public Shared Sub SetCurrentProcessAppId(ByVal appId As String)
            Marshal.ThrowExceptionForHR(SetCurrentProcessExplicitAppUserModelID(appId))
        End Sub
    End Class

    ''' <summary>
    ''' A raw window handle as an IWin32Window, so it can own a dialog.
    ''' </summary>
    Public Class WindowWrapper
        Implements System.Windows.Forms.IWin32Window
        Public Sub New(ByVal handle As IntPtr)
            Me.Handle = handle
        End Sub
        Public ReadOnly Property Handle As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
    End Class
End Namespace
