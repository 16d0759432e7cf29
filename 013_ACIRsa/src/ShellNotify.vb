''' <summary>
''' The agent's tray icon. Like a shell notify icon with WM_MOUSEMOVE as its callback message, a
''' double click or right click on the icon reaches the owner window as WM_MOUSEMOVE whose lParam
''' names the mouse message (the form reads it as e.X). The icon goes when the application exits too:
''' under Mono, Application.Exit raises no FormClosed for the hidden form, where the form deletes it.
''' </summary>
Friend Class ShellNotify
    Private WithEvents m_oNotifyIcon As New NotifyIcon
    Private m_hWnd As IntPtr

    Public Sub New(ByVal hIcon As IntPtr, ByVal hWnd As IntPtr, ByVal strTip As String)
        m_hWnd = hWnd
        m_oNotifyIcon.Icon = Icon.FromHandle(hIcon)
        m_oNotifyIcon.Text = strTip
        m_oNotifyIcon.Visible = True
        AddHandler Application.ApplicationExit, Sub() Delete()
    End Sub

    Public Sub ModifyToolTip(ByVal strTip As String)
        ' A tray tip holds at most 63 characters.
        m_oNotifyIcon.Text = If(strTip.Length > 63, strTip.Substring(0, 63), strTip)
    End Sub

    Public Sub ModifyIcon(ByVal hIcon As IntPtr)
        m_oNotifyIcon.Icon = Icon.FromHandle(hIcon)
    End Sub

    Public Sub Delete()
        m_oNotifyIcon.Visible = False
        m_oNotifyIcon.Dispose()
    End Sub

    Private Sub m_oNotifyIcon_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles m_oNotifyIcon.MouseDoubleClick
        If e.Button = MouseButtons.Left Then
            PostMessage(m_hWnd, Messages.WM_MOUSEMOVE, IntPtr.Zero, New IntPtr(Messages.WM_LBUTTONDBLCLK))
        End If
    End Sub

    Private Sub m_oNotifyIcon_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles m_oNotifyIcon.MouseUp
        If e.Button = MouseButtons.Right Then
            PostMessage(m_hWnd, Messages.WM_MOUSEMOVE, IntPtr.Zero, New IntPtr(Messages.WM_RBUTTONUP))
        End If
    End Sub
End Class
