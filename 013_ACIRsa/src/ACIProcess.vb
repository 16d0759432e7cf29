''' <summary>
''' Holds three mutable values for one process entry: a ready flag, the task type given at
''' construction, and a window handle. The constructor sets the ready flag to False, and the handle
''' starts as IntPtr.Zero. Each property reads or replaces its field directly, with no checks.
''' </summary>
Public Class ACIProcess
    Private m_bIsReady As Boolean
    Private m_nTaskType As ACITaskType
    Private m_hWnd As IntPtr = IntPtr.Zero

    Public Sub New(ByVal oTaskType As ACITaskType)
        m_nTaskType = oTaskType
        m_bIsReady = False
    End Sub

    Public Property Ready() As Boolean
        Get
            Return m_bIsReady
        End Get
        Set(ByVal value As Boolean)
            m_bIsReady = value
        End Set
    End Property

    Public Property TaskType() As ACITaskType
        Get
            Return m_nTaskType
        End Get
        Set(ByVal value As ACITaskType)
            m_nTaskType = value
        End Set
    End Property

    Public Property Handle() As IntPtr
        Get
            Return m_hWnd
        End Get
        Set(ByVal value As IntPtr)
            m_hWnd = value
        End Set
    End Property

End Class
