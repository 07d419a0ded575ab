''' <summary>
''' Shows a small "busy" window (title, message and a LoadingCircle, or a progress bar) over the
''' owner form or the given parent bounds while a long task runs, until EndProgress.
''' Call it on the UI thread; each call repaints the window at once.
''' </summary>
Public Class ProgressManager
    Private m_Form As Form
    Private m_Label As Label
    Private m_Bar As ProgressBar

    ''' <summary>
    ''' Opens the window (closing one still open). It is centred on owner, else on parentBounds
    ''' when given (a host window's screen rectangle), else on the screen. With showProgressBar a
    ''' bar shows value (0-100) instead of the spinner.
    ''' </summary>
    Public Sub StartProgress(ByVal owner As Form, ByVal title As String, ByVal message As String, ByVal value As Integer, ByVal showProgressBar As Boolean, ByVal showInTaskbar As Boolean, ByVal topMost As Boolean, Optional ByVal parentBounds As Rectangle = Nothing)
        EndProgress()
        m_Form = New Form With {.Text = title, .FormBorderStyle = FormBorderStyle.FixedToolWindow, .ControlBox = False,
            .ShowInTaskbar = showInTaskbar, .TopMost = topMost, .StartPosition = FormStartPosition.Manual, .ClientSize = New Size(300, 70)}
        m_Label = New Label With {.Text = message, .AutoEllipsis = True, .Bounds = New Rectangle(50, 12, 240, 40)}
        m_Form.Controls.Add(m_Label)
        If showProgressBar Then
            m_Bar = New ProgressBar With {.Bounds = New Rectangle(10, 50, 280, 12), .Value = Math.Max(0, Math.Min(100, value))}
            m_Form.Controls.Add(m_Bar)
        Else
            m_Form.Controls.Add(New LoadingCircle With {.StylePreset = LoadingCircle.StylePresets.MacOSX, .Bounds = New Rectangle(10, 14, 32, 32), .Active = True})
        End If
        Dim around As Rectangle = If(owner IsNot Nothing, owner.Bounds, If(parentBounds.IsEmpty, Screen.PrimaryScreen.WorkingArea, parentBounds))
        m_Form.Location = New Point(around.X + (around.Width - m_Form.Width) \ 2, around.Y + (around.Height - m_Form.Height) \ 2)
        m_Form.Show(owner)
        m_Form.Refresh()
    End Sub

    ''' <summary>
    ''' Shows message, and value (0-100) on the bar when there is one. Does nothing when no window
    ''' is open.
    ''' </summary>
    Public Sub UpdateMessage(ByVal message As String, ByVal value As Integer)
        If m_Form Is Nothing Then Return
        m_Label.Text = message
        If m_Bar IsNot Nothing Then m_Bar.Value = Math.Max(0, Math.Min(100, value))
        m_Form.Refresh()
    End Sub

    Public Sub EndProgress()
        If m_Form Is Nothing Then Return
        m_Form.Close()
        m_Form.Dispose()
        m_Form = Nothing : m_Label = Nothing : m_Bar = Nothing
    End Sub
End Class
