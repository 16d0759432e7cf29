' Runs a Windows Forms window with a notification-area icon, in one of two modes. When a batch ID
' is set, it sends one batch on a worker thread and then exits. Otherwise it polls on a timer and
' tells separate uploading and downloading processes when to start. ServerConnect supplies
' schedules, status text and logging. ACITaskMgr holds the window handles of the main, downloading
' and uploading processes and carries event messages between them. In a child process the form
' stays hidden and InitEx announces readiness, while in the main process OnLoad, Init and
' StartSyncTimer set up the icon and timer in that order. Strings from other processes arrive as
' WM_COPYDATA and are re-posted to this window for processing.
Imports System.Runtime.InteropServices
Imports System.Drawing

Imports System.Diagnostics

Imports Galtarix.RENLETEC

Imports System.ServiceProcess
Imports System.Threading
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Configuration.Install
Imports Galtarix.ACIClient

''' <summary>
'''  Main Process/UI form hidden on start
''' </summary>
Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Private Const"
    'Help Context, must follow Product Documentation for list reserved number
    Private Const c_lRSAHelpContext As Integer = 156801
    ''' <summary>
    ''' Help context used by the batch-send help button and by F1 during a command-line run;
    ''' c_lRSAHelpContext serves the tray window.
    ''' </summary>
    Private Const c_lBatchManagerContext As Integer = 156802
#End Region

#Region "Private fields"
    ''' <summary>
    ''' Created only in the main process when no batch ID is set, so every use checks it for Nothing
    ''' first.
    ''' </summary>
    Private m_shellNotify As ShellNotify

    ''' <summary>
    ''' Declared WithEvents so that OnUpdateUI receives its UpdateUIEvent; OnLoad and InitEx each
    ''' assign a new instance.
    ''' </summary>
    Private WithEvents m_serverConnect As ServerConnect

    Private m_SecurityBoost As Galtarix.ACSBST.IBst

    'password should be same as in RSAServicesInstaller.cs
    Private Const SB_INIT_PWD As String = "<SB_INIT_PASSWORD>"

    ''' <summary>
    ''' Minute of the previous ConnectIfTime call; m_dtLast_NextConnect holds the next-connect
    ''' minute computed at that call. Together they let ConnectIfTime skip a repeat within one
    ''' minute and catch a scheduled minute that fell between ticks.
    ''' </summary>
    Private m_dtLastFired As Date
    Private m_dtLast_NextConnect As Date
    Private m_lBatchID As Integer
    ''' <summary>
    ''' Grows by 60 on each qualifying timer tick until it reaches
    ''' ServerConnect.StatusCheckWaitPeriod, then returns to 60.
    ''' </summary>
    Private m_lStatusCheckInterval As Integer
    ''' <summary>
    ''' Call counters for SyncAdmin and VolumeSync; both start at zero.
    ''' </summary>
    Private m_lAdminSyncInterval As Integer
    Private m_lVolumeSyncInterval As Integer
    Public g_bCheckLater As Boolean
    Public g_bCheckNow As Boolean
    Private m_bSynchTimerNeeded As Boolean
    Private m_batchId As Integer
    ''' <summary>
    ''' Target window and message number for the completion message that DoSendBatchTask posts after
    ''' a single-batch send.
    ''' </summary>
    Private m_windowHandle As Integer
    Private m_messageNum As Integer
    Private m_oACITaskMgr As ACITaskMgr
    Private m_bInitialized As Boolean = False
    Private m_bTimerStarted As Boolean
    ''' <summary>
    ''' Message id registered per instance, used to re-post copied WM_COPYDATA payloads to this
    ''' window.
    ''' </summary>
    Private WM_PROCESS_COPYDATA As Integer
    ''' <summary>
    ''' Signalled by CancelSendBatchTask. The worker tests it only after sending, and then signals
    ''' m_oThreadIsCanceled in reply.
    ''' </summary>
    Public m_oSendSingleBatchThread As Threading.ManualResetEvent
    Public m_oThreadIsCanceled As Threading.ManualResetEvent
    Public Delegate Sub UpdateDelegate(ByRef nState As Integer, ByRef oValue As Object)
    ''' <summary>
    ''' Kept so that GUIUpdateEventHandler can re-invoke itself on the UI thread.
    ''' </summary>
    Public m_oUpdateDelegate As New UpdateDelegate(AddressOf GUIUpdateEventHandler)
    ''' <summary>
    ''' Path of the running assembly, passed to InitMasterTask; OnLoad sets it before it calls Init.
    ''' </summary>
    Private m_sAciFileName As String
#End Region

#Region "Public fields"
    ''' <summary>
    ''' Set in the constructor, giving other code access to this form instance.
    ''' </summary>
    Public Shared g_oMainForm As frmMain
    ''' <summary>
    ''' Becomes True in OnFormClosed and is never reset.
    ''' </summary>
    Public Shared m_bIsClosed As Boolean
#End Region

#Region "Constructor"
    Public Sub New()
        g_oMainForm = Me
        'preserve current language by setting it to current UI thread language,
        'so that it won't be changed to English by code lines executed later.
        'In .NET Framework 4, current language of main thread will not be passed to thread executing service. 
        'http://msdn.microsoft.com/en-us/library/ff650092.aspx, Configure the UI Culture
        Galtarix.RENLETEC.Configuration.AscentInfo.SetThreadUILanguage(System.Threading.Thread.CurrentThread)
        InitializeComponent()
        ' A fresh GUID string yields a message id that no other window registers, so only the
        ' copies re-posted by WndProc arrive under it.
        WM_PROCESS_COPYDATA = RegisterWindowMessage(Guid.NewGuid.ToString("N"))

        m_oACITaskMgr = New ACITaskMgr
        ' Task-manager UI events come here, and ServerConnect UI events reach the same handler
        ' through WithEvents.
        AddHandler m_oACITaskMgr.UpdateUIEvent, AddressOf OnUpdateUI
    End Sub
#End Region

#Region "Properties"
    Public Property BatchId() As Integer
        Get
            Return m_batchId
        End Get
        Set(ByVal value As Integer)
            m_batchId = value
        End Set
    End Property

    Public Property WindowHandle() As Integer
        Get
            Return m_windowHandle
        End Get
        Set(ByVal value As Integer)
            m_windowHandle = value
        End Set
    End Property

    Public Property MessageNum() As Integer
        Get
            Return m_messageNum
        End Get
        Set(ByVal value As Integer)
            m_messageNum = value
        End Set
    End Property

#End Region

#Region "Public methods"
    ''' <summary>
    ''' Logs only the message text, with error code 0; callers use it for ServerNotSetException.
    ''' </summary>
    Public Sub LogErrorMessage(ByVal ex As Exception)
        m_serverConnect.LogErrorMessage(0, ex.Message)
    End Sub

    ''' <summary>
    ''' A COM exception logs its HRESULT both as the code and inside the text. Any other exception
    ''' logs code 0 with Err.Description.
    ''' </summary>
    Public Sub LogUnexpectedError(ByVal ex As Exception)
        Dim strMessage As String
        If TypeOf ex Is System.Runtime.InteropServices.COMException Then
            strMessage = My.Resources.UnexpectedErrorIn + ex.Source + ":" + ControlChars.NewLine + CStr(CType(ex, COMException).ErrorCode) + " : " + ex.Message
            m_serverConnect.LogErrorMessage(CType(ex, COMException).ErrorCode, strMessage)
        Else
            strMessage = My.Resources.UnexpectedErrorIn + ex.Source + " : " + Err.Description
            m_serverConnect.LogErrorMessage(0, strMessage)
        End If
    End Sub

    ''' <summary>
    ''' Sets the check-later flag and asks the worker thread to stop.
    ''' </summary>
    Private Sub btnCheckLater_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCheckLater.Click
        g_bCheckLater = True
        CancelSendBatchTask()
    End Sub

    Private Sub btnCheckNow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCheckNow.Click
        g_bCheckNow = True
        CancelSendBatchTask()
    End Sub

    ''' <summary>
    ''' The credentials dialog is shown again for as long as it returns RETRY. Buttons, the timer
    ''' and the idle icon are restored in Finally, even if the dialog throws.
    ''' </summary>
    Private Sub btnCredentials_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCredentials.Click
        EnableButtons(False)
        Try
            Dim lRetVal As AuthDialogResult = AuthDialogResult.RETRY
            While lRetVal = AuthDialogResult.RETRY
                lRetVal = m_serverConnect.ShowCredentialsDialog(Me.Handle.ToInt32)
            End While
        Finally
            EnableButtons(True)
        End Try
    End Sub

    Private Sub btnGetBatchClasses_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnGetBatchClasses.Click
        Try
            m_serverConnect.GetClasses()
        Catch ex As ServerNotSetException
            LogErrorMessage(ex)
        Catch ex As Exception
            LogUnexpectedError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the run mode. A nonzero BatchId means a command-line single-batch send: only the
    ''' check and help buttons are shown, and the check buttons stay disabled until
    ''' GUIUpdateEventHandler receives state 1. It then creates fresh events, starts the worker and
    ''' returns False, so OnLoad skips the installation check and the timer. With BatchId 0, the
    ''' main process creates the icon once and registers its handle and assembly path with the task
    ''' manager, and a child process does neither. Both of these cases return True.
    ''' </summary>
    Public Function Init() As Boolean
        If BatchId <> 0 Then
            g_bFromCommandLine = True

            lblLastSend.Text = Date.Now.ToString()
            lblLastStatus.Text = My.Resources.InProcess

            btnCheckNow.Enabled = False
            btnCheckLater.Visible = True
            btnCheckLater.Enabled = False
            CancelButton = btnCheckLater

            btnCheckNow.Visible = True
            btnCheckNow.Enabled = False

            cmdHelpInteractive.Visible = True
            cmdHelpInteractive.Enabled = True

            btnSend.Visible = False
            btnSend.Enabled = False

            btnDownloadBatches.Visible = False
            btnDownloadBatches.Enabled = False

            btnGetBatchClasses.Visible = False
            btnGetBatchClasses.Enabled = False

            btnCredentials.Visible = False
            btnCredentials.Enabled = False

            btnHide.Visible = False
            btnHide.Enabled = False

            cmdHelpRSA.Visible = False
            cmdHelpRSA.Enabled = False

            SetTip(My.Resources.SendingBatches)
            Me.Refresh()

            ' The events must exist before StartSendBatchTask runs, because it resets them.
            m_oSendSingleBatchThread = New Threading.ManualResetEvent(False)
            m_oThreadIsCanceled = New Threading.ManualResetEvent(False)
            StartSendBatchTask()
            Return False
        Else
            g_bFromCommandLine = False
            If IsChildProcess = False Then
                If m_shellNotify Is Nothing Then
                    m_shellNotify = New ShellNotify(Me.Icon.Handle, Me.Handle, String.Empty)
                End If
            End If

            If Not IsChildProcess Then
                MainProcessHandle = Me.Handle
                m_oACITaskMgr.InitMasterTask(m_sAciFileName)
                m_oACITaskMgr.Handle(ACITaskType.MainProcess) = Me.Handle
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Child-process setup, run once from SetVisibleCore. It builds the ServerConnect, shows its
    ''' last status, sends ACIRsaReady with this window's handle as text, and then starts the task
    ''' manager's status-checking timer.
    ''' </summary>
    Private Sub InitEx()
        m_serverConnect = New ServerConnect
        SetStatus(m_serverConnect.GetLastAttemptStatus())
        m_oACITaskMgr.SendToServer(Me.Handle, TaskType, EventTypeEnum.ACIRsaReady, String.Format("{0}", Me.Handle.ToString), 5)
        m_oACITaskMgr.StartACIStatusCheckingTimer()
    End Sub
#End Region

#Region "Protected Functions"
    ''' <summary>
    ''' Main-process startup. m_sAciFileName must be set before Init passes it to InitMasterTask.
    ''' Init must run before StartSyncTimer, because the timer only starts once the process handles
    ''' are registered.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        m_serverConnect = New ServerConnect
        SetStatus(m_serverConnect.GetLastAttemptStatus())

        m_sAciFileName = System.Reflection.Assembly.GetExecutingAssembly().Location

        'run booster in Main Process/UI
        m_SecurityBoost = New Galtarix.ACSBST.CBstClass
        Call m_SecurityBoost.Init(SB_INIT_PWD)

        m_SecurityBoost.Boost()

        m_lStatusCheckInterval = 60

        lblLastSend.Text = m_serverConnect.GetLastAttempt()

        ' The flag is read here before Init assigns it, so the title follows whatever value the
        ' flag holds when loading begins.
        If g_bFromCommandLine Then
            MyBase.Text = My.Resources.BatchProcessing
        Else
            MyBase.Text = My.Resources.Rsa
        End If

        If Init() Then
            Dim bFound As Boolean = CheckRSAInstallation()
            ' Turns the timer flag on when this is neither a command-line run nor an installed
            ' service, and never clears a flag that is already True. Example: command-line False
            ' with the service key missing gives Not (False Or False) = True. With the key
            ' present, the earlier value is kept.
            SyncTimerNeeded = Not (g_bFromCommandLine Or bFound) Or SyncTimerNeeded
            ' Starts the timer only if all three process handles are already known.
            StartSyncTimer()
        End If
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)
        ' The X coordinate is compared with mouse message codes. The double-click code shows the
        ' window with fresh status. The right-button-up code brings the form forward and opens the
        ' context menu at the cursor.
        Select Case e.X
            Case Messages.WM_LBUTTONDBLCLK
                Me.Show()
                SetStatus(m_serverConnect.GetLastAttemptStatus())
            Case Messages.WM_RBUTTONUP
                SetForegroundWindow(Me.Handle)
                mainContextMenuStrip.Show(Cursor.Position)

        End Select
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        ' A user close never closes the form: the tray instance hides, and a command-line run sets
        ' g_bCheckLater instead. Any other reason, such as Application.Exit, stops the timer. In
        ' the main process it also tells the downloading and uploading processes to exit, then
        ' pumps pending messages.
        Select Case e.CloseReason
            Case CloseReason.UserClosing
                If g_bFromCommandLine = False Then
                    Me.Hide()
                Else
                    g_bCheckLater = True
                End If
                e.Cancel = True
            Case Else
                tmrStatusCheck.Enabled = False
                If Not IsChildProcess Then
                    m_oACITaskMgr.SendToClient(Me.Handle, ACITaskType.DownloadingProcess, EventTypeEnum.ACIRsaExit, "", 1)
                    m_oACITaskMgr.SendToClient(Me.Handle, ACITaskType.UploadingProcess, EventTypeEnum.ACIRsaExit, "", 1)
                End If
                Application.DoEvents()
        End Select
    End Sub

    ''' <summary>
    ''' Marks the form closed and removes the tray icon if one was created.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        m_bIsClosed = True
        If m_shellNotify IsNot Nothing Then
            m_shellNotify.Delete()
        End If
    End Sub

    ''' <summary>
    ''' A child process stays hidden. Its first visibility request forces a window handle, so the
    ''' form can receive messages, and runs InitEx once; every request then passes False. The main
    ''' process passes the value through unchanged.
    ''' </summary>
    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        If IsChildProcess AndAlso Not m_bInitialized Then
            m_bInitialized = True
            Me.CreateHandle()
            InitEx()
        End If
        MyBase.SetVisibleCore(If(IsChildProcess, False, value))
    End Sub

#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Admin settings are synchronised first. A failure there is logged, and StartWork still runs.
    ''' </summary>
    Private Sub btnSend_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSend.Click
        Try
            m_serverConnect.SynchronizeAdminIfNeed()
        Catch ex As ServerNotSetException
            LogErrorMessage(ex)
        Catch ex As Exception
            LogUnexpectedError(ex)
        End Try

        StartWork()

    End Sub

    ''' <summary>
    ''' Asks the downloading process to start only when the task manager reports a handle for it.
    ''' </summary>
    Private Sub btnDownloadBatches_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnDownloadBatches.Click
        If m_oACITaskMgr.Handle(ACITaskType.DownloadingProcess) Then
            m_oACITaskMgr.SendToClient(Me.Handle, ACITaskType.DownloadingProcess, EventTypeEnum.ACIRsaStartDownload, "", 1)
        End If
    End Sub
    Private Sub btnHide_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnHide.Click
        Me.Hide()
    End Sub

#Region "Contextmenu event handlers"
    '*******************************************************************************
    '* 	Subject:	Buttons on contextmenu
    '*******************************************************************************
    Private Sub aboutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles aboutToolStripMenuItem.Click
        Using dlg As New Galtarix.AscentCapture.UserInterface.AboutBoxForm(156803)
            dlg.ShowDialog(Me)
        End Using
    End Sub
#End Region
    ''' <summary>
    ''' The tooltip is the product text, with " - " and the message appended when the message is
    ''' non-empty. Without a tray icon, nothing happens.
    ''' </summary>
    Public Sub SetTip(ByRef strMsg As String)
        Dim strTip As String

        strTip = My.Resources.Rsa
        If strMsg <> Nothing Then
            strTip += " - " + strMsg
        End If
        If m_shellNotify IsNot Nothing Then
            m_shellNotify.ModifyToolTip(strTip)
        End If
    End Sub

    ''' <summary>
    ''' Switches the tray icon to the busy resource; SetIconIdle restores the form's own icon.
    ''' </summary>
    Private Sub SetIconBusy()
        If m_shellNotify IsNot Nothing Then
            m_shellNotify.ModifyIcon(My.Resources.DCTray2.Handle)
        End If
    End Sub

    Private Sub SetIconIdle()
        If m_shellNotify IsNot Nothing Then
            m_shellNotify.ModifyIcon(Me.Icon.Handle)
        End If
    End Sub

    ''' <summary>
    ''' Compares minute-rounded times to decide whether to start a send cycle. It then records the
    ''' current and next-connect minutes for the next call, whether or not it connected.
    ''' </summary>
    Public Sub ConnectIfTime()
        Dim bConnect As Boolean
        Dim dtCurrentMinute As Date
        Dim dtNextConnect As Date

        dtCurrentMinute = Me.m_serverConnect.GetTimeMinute(Date.Now)
        LogVariable("dtCurrentMinute", dtCurrentMinute)
        LogVariable("m_dtLastFired", m_dtLastFired)

        dtNextConnect = Me.m_serverConnect.GetNextConnectTime(Date.Now)

        LogVariable("dtNextConnect", dtNextConnect)

        bConnect = False

        ' Example: with the next connect at 10:05, now at 10:05 and the last call at 10:04, it
        ' connects. A later call still at 10:05 finds m_dtLastFired equal to 10:05 and skips.
        If dtNextConnect = dtCurrentMinute Then
            ' Time to connect. But first make sure we didn't already fire.
            If dtCurrentMinute = m_dtLastFired Then
                LogMessage("Skip connect since timer already fired this minute")
            Else
                bConnect = True
                LogMessage("Connect since the time matches (to the minute)")
            End If
        Else
            ' Typically this is not time to connect. Also, check to see if we missed a connect time.
            If ((m_dtLastFired < m_dtLast_NextConnect) And (m_dtLast_NextConnect < dtCurrentMinute)) Then
                bConnect = True
                LogMessage("Connect since we missed the last interval")
            End If
        End If

        ' An admin-sync error is logged and does not stop StartWork.
        If bConnect Then
            Try
                Me.m_serverConnect.SynchronizeAdminIfNeed()
            Catch ex As ServerNotSetException
                LogErrorMessage(ex)
            Catch ex As Exception
                LogUnexpectedError(ex)
            End Try

            StartWork()
        Else
            LogMessage("Not time to connect")
        End If

        m_dtLastFired = dtCurrentMinute
        m_dtLast_NextConnect = dtNextConnect
    End Sub

    ''' <summary>
    ''' Starts the uploading process first, then syncs batch classes. The downloading process is
    ''' started only when SyncBatchClass returns 0; any other code skips the download.
    ''' </summary>
    Private Sub StartWork()
        If m_oACITaskMgr.Handle(ACITaskType.UploadingProcess) Then
            m_oACITaskMgr.SendToClient(Me.Handle, ACITaskType.UploadingProcess, EventTypeEnum.ACIRsaStartUpload, "", 1)
        End If

        Dim nCode As Integer = m_serverConnect.SyncBatchClass()
        If (nCode = 0) Then
            If m_oACITaskMgr.Handle(ACITaskType.DownloadingProcess) Then
                m_oACITaskMgr.SendToClient(Me.Handle, ACITaskType.DownloadingProcess, EventTypeEnum.ACIRsaStartDownload, "", 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the tooltip from the next connect time. Date.MaxValue means no poll is scheduled.
    ''' Under 60 minutes away, it shows the minutes rounded by CInt, so 24.6 becomes 25. Under a day
    ''' away, it shows the short time; otherwise, the short date.
    ''' </summary>
    Private Sub SetPollTip()
        Dim dtNext As Date
        Dim tsNext As TimeSpan

        dtNext = m_serverConnect.GetTooltipConnectTime()
        tsNext = dtNext - Date.Now

        Dim strMsg As String
        If dtNext = Date.MaxValue Then
            strMsg = My.Resources.NoPoll
        ElseIf (tsNext.TotalMinutes < 60) Then
            strMsg = My.Resources.NextPoll & My.Resources.InString & (CInt(tsNext.TotalMinutes)).ToString() & My.Resources.Mins
        ElseIf (tsNext.TotalDays < 1) Then
            strMsg = My.Resources.NextPoll + My.Resources.At + dtNext.ToShortTimeString()
        Else
            strMsg = My.Resources.NextPoll + My.Resources.At + dtNext.ToShortDateString()
        End If
        SetTip(strMsg)

    End Sub

#Region "Timer event handlers"
    '*******************************************************************************
    '* 	Subject:	Status check timer
    '*******************************************************************************
    Private Sub tmrStatusCheck_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrStatusCheck.Tick

        ' The whole tick runs with the action buttons and the timer disabled and the busy icon
        ' shown. Nothing is done unless SyncTimerNeeded is set, and the status text is refreshed
        ' in Finally either way.
        EnableButtons(False)
        Try
            If SyncTimerNeeded Then
                ConnectIfTime()
                ' Perform a synchronization once per day
                VolumeSync()

                ' The counter moves in steps of 60. Example: with a wait period of 180, the ticks
                ' that find 60 and 120 only add 60. The tick that finds 180 restores the tray
                ' button layout, and Finally sets the counter back to 60.
                If m_lStatusCheckInterval >= m_serverConnect.StatusCheckWaitPeriod Then
                    Try
                        btnCheckLater.Visible = False
                        btnCheckLater.Enabled = False

                        btnCheckNow.Visible = False
                        btnCheckNow.Enabled = False

                        cmdHelpInteractive.Visible = False
                        cmdHelpInteractive.Enabled = False

                        btnSend.Visible = True
                        btnSend.Enabled = False

                        btnGetBatchClasses.Visible = True
                        btnGetBatchClasses.Enabled = False

                        btnDownloadBatches.Visible = True
                        btnDownloadBatches.Enabled = False

                        btnCredentials.Visible = True
                        btnCredentials.Enabled = False

                        btnHide.Enabled = True

                        cmdHelpRSA.Visible = True
                        cmdHelpRSA.Enabled = True

                        ' The tray buttons repaint in their disabled state before being enabled
                        ' below.
                        Me.Refresh()

                        btnSend.Enabled = True
                        btnGetBatchClasses.Enabled = True
                        btnDownloadBatches.Enabled = True
                        btnCredentials.Enabled = True

                    Catch ex As ServerNotSetException
                        LogErrorMessage(ex)
                    Catch ex As Exception
                        LogUnexpectedError(ex)


                    Finally
                        m_lStatusCheckInterval = 60
                    End Try
                    ' The first call in this tick already stored this minute in m_dtLastFired, so
                    ' this second call connects only if the minute has changed in between.
                    ConnectIfTime()
                Else
                    m_lStatusCheckInterval = m_lStatusCheckInterval + 60
                End If
            End If

        Catch ex As Exception
            LogUnexpectedError(ex)
        Finally
            SetStatus(m_serverConnect.GetLastAttemptStatus())
        End Try
    End Sub
#End Region

    Friend ReadOnly Property ServerConnect() As ServerConnect
        Get
            Return m_serverConnect
        End Get
    End Property
    ''' <summary>
    ''' Counts calls and synchronises admin settings once the counter has reached 60. Starting from
    ''' 0, calls 1 to 60 only count, and call 61 syncs. The counter returns to 0 even when the sync
    ''' throws.
    ''' </summary>
    Private Sub SyncAdmin()
        ' Perform a synchronization once per hour
        If m_lAdminSyncInterval >= 60 Then
            Try
                m_serverConnect.SynchronizeAdminIfNeed()
            Catch ex As ServerNotSetException
                LogErrorMessage(ex)
            Catch ex As Exception
                LogUnexpectedError(ex)
            Finally
                m_lAdminSyncInterval = 0
            End Try
        Else
            m_lAdminSyncInterval = m_lAdminSyncInterval + 1
        End If
    End Sub

    ''' <summary>
    ''' Same pattern with 1440: the first volume sync happens on call 1441. After each reset to 0,
    ''' another 1440 counting calls follow before the next sync.
    ''' </summary>
    Private Sub VolumeSync()
        ' Perform a synchronization once per day
        If m_lVolumeSyncInterval >= 1440 Then
            Try
                m_serverConnect.SynchronizeVolume()
            Catch ex As ServerNotSetException
                LogErrorMessage(ex)
            Catch ex As Exception
                LogUnexpectedError(ex)
            Finally
                m_lVolumeSyncInterval = 0
            End Try
        Else
            m_lVolumeSyncInterval = m_lVolumeSyncInterval + 1
        End If
    End Sub

    ''' <summary>
    ''' Switches the busy state as one unit: cursor, tray icon, timer and the four action buttons.
    ''' Enabling also refreshes the poll tooltip when the sync timer is in use. Errors are logged
    ''' rather than thrown, so callers' Finally blocks complete.
    ''' </summary>
    Private Sub EnableButtons(ByVal bEnabled As Boolean)
        Try
            If bEnabled Then
                Me.Cursor = Cursors.Default
                SetIconIdle()
                If SyncTimerNeeded Then
                    SetPollTip()
                End If
            Else
                Me.Cursor = Cursors.WaitCursor
                SetIconBusy()
            End If

            tmrStatusCheck.Enabled = bEnabled
            btnSend.Enabled = bEnabled
            btnGetBatchClasses.Enabled = bEnabled
            btnDownloadBatches.Enabled = bEnabled
            btnCredentials.Enabled = bEnabled

        Catch ex As Exception
            LogUnexpectedError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' True when the service's key exists under HKLM SYSTEM\CurrentControlSet\Services, using the
    ''' service name from ProjectInstaller. The key is opened read-only, and Using closes it.
    ''' </summary>
    Private Function CheckRSAInstallation() As Boolean
        Dim processInstaller As New ProjectInstaller
        Dim regPath As String = "SYSTEM\CurrentControlSet\Services\" + processInstaller.ServiceInstaller.ServiceName

        Using reg As RegistryKey = Registry.LocalMachine.OpenSubKey(regPath)
            Return If(reg Is Nothing, False, True)
        End Using
    End Function

#Region "Non-UI Thread"
    ' Send one batch.
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
    Private Sub DoSendBatchTask()
        ' Runs on the thread started by StartSendBatchTask. It sends the batch; a
        ' ServerNotSetException is only logged, and any other error is shown in a message box and
        ' logged. It then posts a completion message to WindowHandle and MessageNum, acknowledges
        ' a pending cancel, and ends the application in every case.
        Dim aMsg As clsAscentMsg

        Try
            Me.ServerConnect.SendBatch2(BatchId, True)
        Catch ex As ServerNotSetException
            LogErrorMessage(ex)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, My.Application.Info.Description)
            LogErrorMessage(ex)
        End Try


        ' send to server
        aMsg = New clsAscentMsg(WindowHandle, MessageNum)
        aMsg.Post()

        ' Non-blocking test: a cancel requested during the send is acknowledged by signalling
        ' m_oThreadIsCanceled.
        If m_oSendSingleBatchThread.WaitOne(0, False) Then
            m_oThreadIsCanceled.Set()
        Else

        End If
        Application.Exit()
    End Sub
    ''' <summary>
    ''' Resets both events before starting, so a signal left over from an earlier run is not read as
    ''' a new cancel. The thread is not marked as background, so it keeps the process alive until it
    ''' finishes.
    ''' </summary>
    Public Sub StartSendBatchTask()
        Dim thdSendSingleBatch As Threading.Thread

        thdSendSingleBatch = New Threading.Thread(AddressOf DoSendBatchTask)
        m_oSendSingleBatchThread.Reset() ' unsignal
        m_oThreadIsCanceled.Reset()
        thdSendSingleBatch.Start()
    End Sub
    Public Sub CancelSendBatchTask()

        ' Only signals the worker and does not wait for it. The worker notices the request only
        ' after SendBatch2 returns.
        m_oSendSingleBatchThread.Set() ' tell sendbatch thread to quit
        If m_oThreadIsCanceled.WaitOne(0, False) Then
        End If
    End Sub
    ''' <summary>
    ''' Callable from any thread; off the UI thread, it re-invokes itself synchronously through
    ''' m_oUpdateDelegate. State 1 enables the check buttons and makes Check Now the default button.
    ''' State 2 shows oValue as the status. State 3 disables the check buttons again. State 4 shows
    ''' oValue as the last send time and clears the status. Other values do nothing.
    ''' </summary>
    Public Sub GUIUpdateEventHandler(ByRef nState As Integer, ByRef oValue As Object)
        If Me.InvokeRequired Then
            Me.Invoke(Me.m_oUpdateDelegate, New Object() {nState, oValue})
        Else
            Select Case nState
                Case 1
                    btnCheckNow.Enabled = True
                    AcceptButton = btnCheckNow
                    btnCheckNow.Focus()
                    btnCheckLater.Enabled = True
                    Refresh()
                Case 2
                    lblLastStatus.Text = CStr(oValue)
                Case 3
                    btnCheckNow.Enabled = False
                    AcceptButton = Nothing
                    btnCheckLater.Enabled = False
                Case 4

                    btnCheckNow.Enabled = False
                    lblLastSend.Text = CStr(oValue)
                    lblLastStatus.Text = String.Empty
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Maps a ControlID to its button; an unknown ID returns Nothing.
    ''' </summary>
    Private Function GetControlByID(ByVal ctrlID As ControlID) As Control
        Select Case ctrlID
            Case ControlID.BtnSync
                Return btnSend
            Case ControlID.BtnDwnldCls
                Return btnGetBatchClasses
            Case ControlID.BtnDwnldBatch
                Return btnDownloadBatches
            Case ControlID.BtnCrdtl
                Return btnCredentials
            Case ControlID.BtnHide
                Return btnHide
            Case ControlID.BtnHelp
                Return cmdHelpRSA
            Case ControlID.BtnCheckNow
                Return btnCheckNow
            Case ControlID.BtnCheckLater
                Return btnCheckLater
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Uses the same retry loop and button handling as btnCredentials_Click.
    ''' </summary>
    Private Sub UpdateCredential()
        EnableButtons(False)
        Try
            Dim lRetVal As AuthDialogResult = AuthDialogResult.RETRY
            While lRetVal = AuthDialogResult.RETRY
                lRetVal = m_serverConnect.ShowCredentialsDialog(Me.Handle.ToInt32)
            End While
        Finally
            EnableButtons(True)
        End Try
    End Sub

    Private Sub UpdateControls()
        ' Connected means all three handles are known, and control-on means at least one is.
        ' Example: main and downloading known but uploading zero gives the busy icon, a running
        ' timer, Send, Get Classes and Download enabled, and Credentials disabled.
        Dim bConnected As Boolean = m_oACITaskMgr.Handle(ACITaskType.MainProcess) <> IntPtr.Zero And m_oACITaskMgr.Handle(ACITaskType.DownloadingProcess) <> IntPtr.Zero And m_oACITaskMgr.Handle(ACITaskType.UploadingProcess) <> IntPtr.Zero
        Dim bControlOn As Boolean = (m_oACITaskMgr.Handle(ACITaskType.MainProcess) <> IntPtr.Zero Or m_oACITaskMgr.Handle(ACITaskType.DownloadingProcess) <> IntPtr.Zero Or m_oACITaskMgr.Handle(ACITaskType.UploadingProcess) <> IntPtr.Zero)

        If bConnected Then
            SetIconIdle()
            Me.Cursor = Cursors.Default
        Else
            If SyncTimerNeeded Then
                SetPollTip()
            End If
            SetIconBusy()
            Me.Cursor = Cursors.WaitCursor
        End If

        tmrStatusCheck.Enabled = bControlOn
        btnSend.Enabled = (bControlOn And m_oACITaskMgr.Handle(ACITaskType.DownloadingProcess) <> IntPtr.Zero)
        btnGetBatchClasses.Enabled = (m_oACITaskMgr.Handle(ACITaskType.MainProcess) <> IntPtr.Zero And m_oACITaskMgr.Handle(ACITaskType.DownloadingProcess) <> IntPtr.Zero)
        btnDownloadBatches.Enabled = (m_oACITaskMgr.Handle(ACITaskType.DownloadingProcess) <> IntPtr.Zero And m_oACITaskMgr.Handle(ACITaskType.MainProcess) <> IntPtr.Zero)
        btnCredentials.Enabled = bConnected
    End Sub

    Public Delegate Sub ProcessUpdateUICallback(ByVal args As UpdateUIEventArgs)

    'no inter thread synchronization is needed
    Protected Sub OnUpdateUI(ByVal args As UpdateUIEventArgs) Handles m_serverConnect.UpdateUIEvent
        ' Runs the update on the UI thread through Invoke, which blocks the caller until it
        ' finishes. Errors are logged only once m_serverConnect exists, because logging goes
        ' through it.
        Try
            If Me.InvokeRequired Then
                Invoke(New ProcessUpdateUICallback(AddressOf UpdateUIEventHandling), args)
            Else
                UpdateUIEventHandling(args)
            End If

        Catch ex As Exception
            If m_serverConnect IsNot Nothing Then
                LogUnexpectedError(ex)
            End If
        End Try
    End Sub

#End Region

    Private Sub closeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles closeToolStripMenuItem.Click
        Dim ans As MsgBoxResult
        ' After confirmation, Application.Exit raises FormClosing with a non-user reason, and that
        ' is where the child processes are told to exit.
        ans = MsgBox(My.Resources.CheckOnClose, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.Rsa)
        If ans = MsgBoxResult.Yes Then
            tmrStatusCheck.Enabled = False
            Application.Exit()
        End If
    End Sub
    Private Sub statusToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles statusToolStripMenuItem.Click
        SetStatus(m_serverConnect.GetLastAttemptStatus())
        Me.Show()
    End Sub

    Public Sub SetStatus(ByVal status As String)
        txtStatus.Text = status
        ' Moves the caret to the start, so the status text does not appear selected.
        txtStatus.Select(0, 0)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        MyBase.OnShown(e)
        ' Shown and then hidden at once, unless this is a command-line batch run, so the tray
        ' instance starts out of view.
        Me.Show()
        If g_bFromCommandLine = False Then
            Me.Hide()
        End If
    End Sub

    Private Sub cmdHelpInteractive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelpInteractive.Click
        Help.Show(c_lBatchManagerContext)
    End Sub

    Private Sub cmdHelpRSA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHelpRSA.Click
        Help.Show(c_lRSAHelpContext)
    End Sub

    Protected Overrides Sub OnHelpRequested(ByVal hevent As HelpEventArgs)
        MyBase.OnHelpRequested(hevent)
        If hevent.Handled = False Then
            ' F1 with no modifier during a command-line run opens the batch help. Any modifier, or
            ' tray mode, opens the RSA help. Either way the request is marked as handled.
            If ModifierKeys = Keys.None And g_bFromCommandLine Then
                cmdHelpInteractive.PerformClick()
            Else
                cmdHelpRSA.PerformClick()
            End If
            hevent.Handled = True
        End If
    End Sub
    Public Property SyncTimerNeeded() As Boolean
        Get
            Return m_bSynchTimerNeeded
        End Get
        Set(ByVal value As Boolean)
            m_bSynchTimerNeeded = value
        End Set

    End Property
    Private Sub StartSyncTimer()
        ' Starts the timer at most once, and only when syncing is wanted and all three process
        ' handles are known. Otherwise m_bTimerStarted stays False, so a later call can try again.
        ' The direct tick call runs the first check without waiting a full interval.
        If m_bTimerStarted = False AndAlso _
            SyncTimerNeeded AndAlso _
            m_oACITaskMgr.Handle(ACITaskType.MainProcess) <> IntPtr.Zero AndAlso _
            m_oACITaskMgr.Handle(ACITaskType.DownloadingProcess) <> IntPtr.Zero AndAlso _
            m_oACITaskMgr.Handle(ACITaskType.UploadingProcess) <> IntPtr.Zero Then
            tmrStatusCheck.Enabled = True
            tmrStatusCheck.Start()
            m_bTimerStarted = True
            tmrStatusCheck_Tick(tmrStatusCheck, EventArgs.Empty)
        End If

    End Sub
#Region "Override"
    Protected Overrides Sub WndProc(ByRef msg As Message)
        Dim pCopyDataStruct As IntPtr

        ' The WM_COPYDATA buffer is valid only while the sender's SendMessage is in progress. So
        ' the payload is copied to unmanaged memory and posted back to this window as
        ' WM_PROCESS_COPYDATA, with the character count in wParam.
        If msg.Msg = WM_COPYDATA Then
            Dim oStruct As Object = Marshal.PtrToStructure(msg.LParam, GetType(COPYDATASTRUCT))
            Dim copyDataStruct As COPYDATASTRUCT = If(oStruct Is Nothing, Nothing, CType(oStruct, COPYDATASTRUCT))
            Dim sMsgData As String = String.Copy(ACITaskMgr.GetMessageData(copyDataStruct))
            ' Allocate memory for the data and copy
            Dim copyData As IntPtr = New IntPtr(sMsgData.Length)
            pCopyDataStruct = System.Runtime.InteropServices.Marshal.StringToHGlobalAuto(sMsgData)
            'in case execution environment is elevated, e.g. doubleclick launching AcINetClient.exe, using PostMessage instead.
            ' Send the message
            PostMessage(Me.Handle, WM_PROCESS_COPYDATA, copyData, pCopyDataStruct)
        ElseIf msg.Msg = WM_PROCESS_COPYDATA Then
            ' We received WM_PROCESS_COPYDATA message
            Dim len As Integer = msg.WParam.ToInt32()
            ' Reads exactly wParam characters, then frees the block that the WM_COPYDATA branch
            ' allocated, so each posted copy is released here once.
            Dim cd As String = System.Runtime.InteropServices.Marshal.PtrToStringAuto(msg.LParam, len)
            ProcessMessage(cd)
            System.Runtime.InteropServices.Marshal.FreeHGlobal(msg.LParam)
        ElseIf msg.Msg = WM_CHECK_ACISTATUS Then
            ' A process-error code ends the application. Otherwise the reply is 1 from the main
            ' process. From a child, it is -1 while transferring and 0 when idle.
            If msg.LParam = New IntPtr(ACISTATUS_PROCESSERROR) Then
                Application.Exit()
                Application.DoEvents()
            Else
                'Send WM_SERVICE_STOPPED=STOPPED|0(NotTransfer)|1(transferring).
                msg.Result = If(IsChildProcess, New IntPtr(-(If(m_serverConnect.IsTranferring, 1, 0))), CType(1, System.IntPtr))
            End If
        Else
            MyBase.WndProc(msg)
        End If
    End Sub
#End Region
#End Region
End Class
