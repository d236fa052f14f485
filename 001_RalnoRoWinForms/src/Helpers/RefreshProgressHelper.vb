Namespace Helpers
''' <summary>
''' A small "please wait" window shown while a screen reloads its data: ShowHelper shows it (not
''' modal) over the current window with the hour glass, CloseHelper closes it.
''' </summary>
Public Class RefreshProgressHelper
    Private _window As Form

    Public Sub ShowHelper(message As String, title As String)
        CloseHelper()
        _window = New Form With {
            .Text = title,
            .FormBorderStyle = FormBorderStyle.FixedToolWindow,
            .ControlBox = False,
            .ShowInTaskbar = False,
            .StartPosition = FormStartPosition.CenterScreen,
            .ClientSize = New Size(320, 70),
            .TopMost = True
        }
        _window.Controls.Add(New System.Windows.Forms.Label With {.Text = message, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
        _window.Show()
        ' The caller goes on loading on this thread, so the window is painted now.
        _window.Refresh()
        MousePointerHelper.ShowUIHourGlass()
    End Sub

    Public Sub CloseHelper()
        If _window Is Nothing Then Return
        MousePointerHelper.HideUIHourGlass()
        _window.Close()
        _window.Dispose()
        _window = Nothing
    End Sub
End Class
End Namespace
