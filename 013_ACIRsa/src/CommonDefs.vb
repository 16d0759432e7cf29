''' <summary>
''' Defines four error codes numbered consecutively from 20000, and a class that posts one fixed
''' window message, with zero parameters, to a window handle given at construction.
''' </summary>
Friend Module Errors

Public Const absErrorUnattendedClient As Integer = 20000 + 0
Public Const absErrorInvalidSettings As Integer = 20000 + 1
Public Const absErrorInvalidPeriod As Integer = 20000 + 2
Public Const absErrorRunRSAOnCentralSite As Integer = 20000 + 3

End Module
Friend Class clsAscentMsg
    ''' <summary>
    ''' Handles are kept as Integer and widened to IntPtr here; PostMessage queues the message and
    ''' returns without waiting for it to be handled.
    ''' </summary>
    Private Sub PostMessage(ByVal hwnd As Integer, ByVal msg As Integer, ByVal wp As Integer, ByVal lp As Integer)
        WindowMessaging.User32.PostMessage(New IntPtr(hwnd), msg, New IntPtr(wp), New IntPtr(lp))
    End Sub
    Private m_lWindowHandle As Integer
    Private m_lMessageNum As Integer
    Public ReadOnly Property WindowHandle() As Integer
        Get
            Return m_lWindowHandle
        End Get
    End Property
    Public ReadOnly Property MessageNum() As Integer
        Get
            Return m_lMessageNum
        End Get
    End Property
    Public Sub Post()
        ' An Integer used as a condition is True when nonzero, so a zero handle posts nothing.
        If WindowHandle Then
            Dim lParam As Integer
            lParam = 0
            PostMessage(WindowHandle, MessageNum, 0, lParam)
        End If
    End Sub
    ''' <summary>
    ''' Handle and message number are fixed here and exposed read-only afterwards.
    ''' </summary>
    Public Sub New(ByVal windowHandle As Integer, ByVal messageNum As Integer)
        m_lWindowHandle = windowHandle
        m_lMessageNum = messageNum

    End Sub

End Class
