Imports System.Runtime.InteropServices

''' <summary>The agent's three processes: the main one (tray and window) and its two workers.</summary>
Public Enum ACITaskType
    MainProcess = 1
    DownloadingProcess = 2
    UploadingProcess = 3
End Enum

''' <summary>What a message between the processes, or an UpdateUIEvent, asks for.</summary>
Public Enum EventTypeEnum
    ACIRsaReady = 1
    ACIRsaExit = 2
    ACIRsaStartDownload = 3
    ACIRsaStartUpload = 4
    ACIRsaTransfered = 5
    ACIRsaLastSend = 6
    ACIRsaLastStatus = 7
    ACIRsaSetTip = 8
    ACIRsaSetStatus = 9
    ''' <summary>
    ''' This event carries a control and a flag instead of a Value, and it is built with the
    ''' three-argument constructor.
    ''' </summary>
    EnableControl = 10
End Enum

''' <summary>The buttons of the main window that an EnableControl event names.</summary>
Public Enum ControlID
    ''' <summary>
    ''' These numbers travel between processes in an EnableControl payload such as "3,True" and are
    ''' cast back on the other side. Both processes must therefore use the same values.
    ''' </summary>
    BtnSync = 1
    BtnDwnldCls = 2
    BtnDwnldBatch = 3
    BtnCrdtl = 4
    BtnHide = 5
    BtnHelp = 6
    BtnCheckNow = 7
    BtnCheckLater = 8
End Enum

Public Delegate Sub UpdateUIEventHandler(Of T)(ByVal args As T)

''' <summary>
''' Each constructor fills only its own fields. An instance built with a Value has Control 0, which
''' names no ControlID, and Enabled False.
''' </summary>
Public Class UpdateUIEventArgs
    Inherits EventArgs

    Private m_nEventType As EventTypeEnum
    Private m_oValue As Object
    Private m_nControl As ControlID
    Private m_bEnabled As Boolean

    Public Sub New(ByVal nEventType As EventTypeEnum, ByVal oValue As Object)
        m_nEventType = nEventType
        m_oValue = oValue
    End Sub

    Public Sub New(ByVal nEventType As EventTypeEnum, ByVal nControl As ControlID, ByVal bEnabled As Boolean)
        m_nEventType = nEventType
        m_nControl = nControl
        m_bEnabled = bEnabled
    End Sub

    Public ReadOnly Property EventType() As EventTypeEnum
        Get
            Return m_nEventType
        End Get
    End Property

    Public ReadOnly Property Value() As Object
        Get
            Return m_oValue
        End Get
    End Property

    Public ReadOnly Property Control() As ControlID
        Get
            Return m_nControl
        End Get
    End Property

    Public ReadOnly Property Enabled() As Boolean
        Get
            Return m_bEnabled
        End Get
    End Property
End Class

''' <summary>The data a WM_COPYDATA message carries.</summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure COPYDATASTRUCT
    ''' <summary>
    ''' Sequential layout keeps the fields in the order of the Win32 COPYDATASTRUCT. dwData and
    ''' lpData are pointer-sized, and cbData is the byte count of the data at lpData.
    ''' </summary>
    Public dwData As IntPtr
    Public cbData As Integer
    Public lpData As IntPtr
End Structure

''' <summary>The remote site has no central site to talk to.</summary>
Public Class ServerNotSetException
    Inherits Exception

    Public Sub New(ByVal strMessage As String, ByVal oInner As Exception)
        MyBase.New(strMessage, oInner)
    End Sub
End Class

Friend NotInheritable Class Messages
    ''' <summary>
    ''' ShellNotify posts WM_MOUSEMOVE with WM_LBUTTONDBLCLK or WM_RBUTTONUP as the lParam.
    ''' </summary>
    Public Const WM_MOUSEMOVE As Integer = Globals_Renamed.WM_MOUSEMOVE
    Public Const WM_LBUTTONDBLCLK As Integer = Globals_Renamed.WM_LBUTTONDBLCLK
    Public Const WM_RBUTTONUP As Integer = Globals_Renamed.WM_RBUTTONUP
End Class

Friend NotInheritable Class WindowMessage
    Public Const WM_COPYDATA As Integer = Globals_Renamed.WM_COPYDATA
    ''' <summary>
    ''' The worker's status timer sends this with SendMessageTimeout. Only an answer of 1 keeps the
    ''' worker running.
    ''' </summary>
    Public Const WM_CHECK_ACISTATUS As Integer = Globals_Renamed.WM_CHECK_ACISTATUS
End Class
