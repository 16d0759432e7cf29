' Manages one client connection to a server: it sends single batches and polls their status,
' synchronizes batches and classes, and works out when the next scheduled connection is due.
' Public operations first set shared state: the transfer flag, the one-shot credential-prompt
' flag, and the last-attempt time and status. They then go through the ACIClient wrappers, which
' turn one COM error code into ServerNotSetException. After an InvalidOperationException, a
' wrapper may ask for credentials and repeat the call once. Synchronization loops call
' SynchronizeStart before they begin and again after each absorbed failure. Progress reaches the
' UI through UpdateUIEvent, the main form's update delegate and SetTip.
Option Strict On
Imports Galtarix.ACIClient
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports Galtarix.RENLETEC.Configuration
Friend Class ServerConnect
    Implements IDisposable

    ''' <summary>
    ''' The client is created with each instance and released in Dispose. WithEvents wires its
    ''' Status and LogUpdated events to the handlers below, which forward them as UpdateUIEvent.
    ''' </summary>
    Private WithEvents m_oACIClient As Client = New Client
    ''' <summary>
    ''' Starts as Never, so GetLastAttempt shows the None resource until a transfer or
    ''' SetLastAttemptStatus records Success, Warning or Fail.
    ''' </summary>
    Private m_nLastConnectStatus As dorvolinLastConnectStatus
    Private m_dtLastConnect As Date
    ''' <summary>
    ''' Base for the retry schedule in GetNextConnectTime. It is set to the current minute in the
    ''' constructor and otherwise changed only in SyncBatchClass's error path.
    ''' </summary>
    Private m_dtFirstConnectFail As Date
    Private m_dtFinalRetry As Date
    ''' <summary>
    ''' Read once when the object is built, and only the exact string "1" turns it on. When on, the
    ''' synchronization loops rethrow the first failure instead of recording it and carrying on.
    ''' </summary>
    Private m_bThrowOnFirstSynchError As Boolean = (CStr(AscentInfo.GetRegistrySetting("RsaThrowOnFirstSynchError")) = "1")
    ''' <summary>
    ''' Returned as-is by StatusCheckWaitPeriod; nothing in this class changes it.
    ''' </summary>
    Private m_lStatusCheckInterval As Integer = 300
    ''' <summary>
    ''' Length of SendBatch2's countdown, counted down one step per one-second sleep. It is
    ''' refreshed from the server's polling settings on each call.
    ''' </summary>
    Private m_lInteractiveInterval As Integer = 10
    ''' <summary>
    ''' One-shot permission to prompt for credentials. Public operations set it, and
    ''' GetAuthenticationAfterError clears it before showing the dialog, so one operation prompts at
    ''' most once. DownloadBatch and UploadBatch clear it to suppress the prompt.
    ''' </summary>
    Private m_bShowAuthDialogOnAuthError As Boolean
    Private m_bHasAuthError As Boolean
    Private m_nMaxRetry As Integer = 10
    ''' <summary>
    ''' Guards DownloadBatch, UploadBatch and SyncBatchClass, which return early while it is set;
    ''' every method that sets it resets it in a Finally.
    ''' </summary>
    Private m_bIsTransferring As Boolean
    ''' <summary>
    ''' ACIRsaTransfered carries no payload and is raised at both the start and the end of a
    ''' transfer, so a handler tells them apart only through IsTranferring.
    ''' </summary>
    Public Event UpdateUIEvent As UpdateUIEventHandler(Of UpdateUIEventArgs)
    Private m_dtRSAStartTime As New Date

    Public Sub New()
        m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectNever
        ' Setting the first-fail time here gives GetNextConnectTime a retry base even when a
        ' failure is recorded by a path that does not set it, such as SendBatch2.
        m_dtFirstConnectFail = GetTimeMinute(Date.Now)
    End Sub

    Public ReadOnly Property StatusCheckWaitPeriod() As Integer
        Get
            Return m_lStatusCheckInterval
        End Get
    End Property

    Public Sub SynchronizeStart()
        m_oACIClient.SynchronizeStart()
    End Sub

    ''' <summary>
    ''' Sends one batch, then polls its status until the server reports 0 or the user defers. UI
    ''' updates go through Invoke on the main form, so the one-second sleeps block only the calling
    ''' thread. Returns True on success or on deferral.
    ''' </summary>
    Public Function SendBatch2(ByVal lBatchID As Integer, ByVal bDialogsVisible As Boolean) As Boolean
        Dim bResult As Boolean
        Dim lRetryInterval As Integer

        With frmMain.g_oMainForm
            'Always show authorization dialog on send batch
            m_bShowAuthDialogOnAuthError = True
            ' This runs before the Try, so a failure here propagates without recording an attempt.
            m_lInteractiveInterval = ACIClientGetPollingSettings().InteractivePollingInterval
            Try
                ' If the credential prompt is refused, ACIClientSendBatch sets g_bCheckLater and
                ' yields False. The loop is then entered, but its first countdown step breaks out
                ' and the deferral exits with bResult True.
                bResult = ACIClientSendBatch(lBatchID, bDialogsVisible)
                Do Until bResult
                    lRetryInterval = m_lInteractiveInterval
                    .Invoke(.m_oUpdateDelegate, 1, 0)
                    ' WaitOne(0, False) only tests the signal without waiting, so a signaled
                    ' m_oSendSingleBatchThread skips the rest of the countdown and goes straight
                    ' to a status check. With an interval of 10, the body runs for 10, 9 … 0:
                    ' eleven steps of about a second each.
                    While lRetryInterval >= 0 And Not (.m_oSendSingleBatchThread.WaitOne(0, False))
                        .Invoke(.m_oUpdateDelegate, 2, String.Format(My.Resources.StatCheckInSeconds, lRetryInterval))
                        lRetryInterval -= 1
                        'Force to break if requested immediately
                        If .g_bCheckNow Or .g_bCheckLater Then
                            ' Clearing CheckNow lets the next countdown run in full. CheckLater is
                            ' left set because the test after the loop relies on it.
                            .g_bCheckNow = False
                            Exit While
                        End If
                        Threading.Thread.Sleep(1000)
                    End While
                    If .g_bCheckLater Then
                        ' A deferral counts as success, so the Finally records Success rather than
                        ' Fail.
                        bResult = True
                        Exit Do
                    End If
                    .Invoke(.m_oUpdateDelegate, 3, 0)
                    ' Only status 0 counts as success; any other code starts another countdown.
                    bResult = (ACIClientCheckStatus(lBatchID) = 0)
                Loop
                Return bResult
            Finally
                ' Runs on success, exception or deferral, so every attempt that reached the send
                ' updates the last-attempt time and status shown to the user.
                m_dtLastConnect = Date.Now
                If bResult Then
                    m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectSuccess
                Else
                    m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectFail
                End If
                .Invoke(.m_oUpdateDelegate, 3, GetLastAttempt())
            End Try
        End With
    End Function

    ''' <summary>
    ''' Checks status for batch ID 0 directly on the client, so there is no credential retry; only
    ''' the one COM code is translated. The Finally restores the last-attempt text, because this
    ''' method changes neither m_dtLastConnect nor the status.
    ''' </summary>
    Public Function CheckBatchStatus() As Integer
        RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaLastSend, Date.Now.ToString))
        RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaLastStatus, My.Resources.InProcess))
        RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.EnableControl, ControlID.BtnCheckNow, False))
        RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.EnableControl, ControlID.BtnCheckLater, False))
        Try
            RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaSetTip, My.Resources.CheckingStatus))
            Return m_oACIClient.CheckStatus(0)
        Catch ex As COMException
            If ex.ErrorCode = &H800A132F Then
                Throw New ServerNotSetException(ex.Message, ex)
            Else
                Throw
            End If
        Finally
            RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaLastSend, GetLastAttempt()))
            RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaLastStatus, String.Empty))
        End Try
    End Function

    ''' <summary>
    ''' Returns the earlier of the regular slot and the retry slot. The retry slot counts only after
    ''' a failed last attempt with retry enabled, and only while it is not past the timeout.
    ''' Example: first failure at 10:00, retry every 5 minutes, timeout 30, now 10:12. The final
    ''' retry is 10:30 and the retry slot is 10:15, so with a regular slot at 11:00 the result is
    ''' 10:15.
    ''' </summary>
    Public Function GetNextConnectTime(ByRef dtNow As Date) As Date
        Dim bUseInterval As Boolean
        Dim bRetry As Boolean
        Dim dtInterval As TimeSpan
        Dim dtStart As Date
        Dim dtRetrynterval As TimeSpan
        Dim dtRetryTimeout As TimeSpan
        Dim dtNextInterval As Date
        Dim dtNextRetry As Date

        GetConnectParams(dtStart, bUseInterval, dtInterval, bRetry, dtRetrynterval, dtRetryTimeout)
        dtNextInterval = GetNextInterval(dtStart, bUseInterval, dtInterval, dtNow)
        If m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectFail And bRetry Then
            LogMessage("Failed to connect last time and they want to retry")
            ' The timeout is measured from the first failure, so retries stop at the same time
            ' however many have run.
            m_dtFinalRetry = GetTimeMinute(m_dtFirstConnectFail + dtRetryTimeout)
            dtNextRetry = GetNextInterval(m_dtFirstConnectFail, bRetry, dtRetrynterval, dtNow)
            ' Once the retry slot is past m_dtFinalRetry, the regular schedule alone decides.
            If dtNextRetry <= m_dtFinalRetry Then
                If dtNextInterval > dtNextRetry Then
                    dtNextInterval = dtNextRetry
                End If
            End If
        Else
        End If
        Return dtNextInterval
    End Function

    Public Function GetTimeMinute(ByRef dtIn As Date) As Date
        ' Drops seconds and fractions so the schedule compares whole minutes; 09:14:59.9 becomes
        ' 09:14:00.
        Return New DateTime(dtIn.Year, dtIn.Month, dtIn.Day, dtIn.Hour, dtIn.Minute, 0)
    End Function

    ''' <summary>
    ''' Finds the first slot at or after the current minute on a grid of dtStart plus whole
    ''' multiples of dtInterval. A start still ahead is returned as is. Without an interval, a past
    ''' start yields Date.MaxValue.
    ''' </summary>
    Private Function GetNextInterval(ByVal dtStart As Date, ByVal bUseInterval As Boolean, _
       ByVal dtInterval As TimeSpan, ByVal dtNow As Date) As Date
        Dim lIntervals As Integer
        LogVariable("dtStart = ", dtStart)
        LogVariable("dtInterval = ", dtInterval)
        LogVariable("dtNow = ", dtNow)

        Dim dtStartMinute As Date = GetTimeMinute(dtStart)
        Dim dtMinuteNow As Date = GetTimeMinute(dtNow)
        Dim dtNextDate As Date
        If dtStartMinute >= dtMinuteNow Then
            dtNextDate = dtStartMinute
        Else
            If bUseInterval Then
                ' CInt rounds to the nearest whole number, and either way the result lands on the
                ' next slot. Start 08:00, 30-minute interval, now 09:10: 2.33 rounds to 2, giving
                ' 09:00, which the check below advances to 09:30. Now 09:20: 2.67 rounds to 3,
                ' giving 09:30 directly.
                lIntervals = CInt((dtMinuteNow - dtStartMinute).TotalSeconds / dtInterval.TotalSeconds)
                Dim dtNextStart As Date = dtStartMinute.AddSeconds(dtInterval.TotalSeconds * lIntervals)
                If dtMinuteNow > dtNextStart Then
                    dtNextDate = dtNextStart + dtInterval
                Else
                    dtNextDate = dtNextStart
                End If
            Else
                ' Date.MaxValue loses to any retry slot in GetNextConnectTime, so without a
                ' regular interval only a retry can give an earlier time.
                dtNextDate = Date.MaxValue
            End If
        End If
        ' Date.MaxValue truncates to 23:59 on its last day, so even this result comes back
        ' minute-aligned.
        dtNextDate = GetTimeMinute(dtNextDate)
        Return dtNextDate
    End Function

    Public Function GetTooltipConnectTime() As Date
        ' Evaluates the schedule as if one minute had passed, so a slot in the current minute is
        ' not shown. At 09:30:10, with half-hour slots from 08:00, the tooltip shows 10:00 rather
        ' than 09:30.
        Return GetNextConnectTime(Date.Now.AddMinutes(1))
    End Function

    Public Function GetLastAttempt() As String
        If m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectNever Then
            Return My.Resources.None
        Else
            ' CStr formats the date with the current culture.
            Return CStr(m_dtLastConnect)
        End If
    End Function

    Public Sub SetLastAttemptStatus(ByVal dtLastConnect As Date, ByVal nStatus As dorvolinLastConnectStatus)
        ' A Never status is ignored, so this can restore a recorded outcome but cannot reset one.
        If nStatus <> dorvolinLastConnectStatus.dorvolinLastConnectNever Then
            m_nLastConnectStatus = nStatus
            m_dtLastConnect = dtLastConnect
        End If
    End Sub

    Public Sub GetLastAttemptStatus(ByRef dtLastConnect As Date, ByRef nStatus As dorvolinLastConnectStatus)

        dtLastConnect = m_dtLastConnect
        nStatus = m_nLastConnectStatus
    End Sub

    Public Function GetLastAttemptStatus() As String
        Dim strBuilder As New Text.StringBuilder(50)
        ' Reverses the order of the client's status lines by inserting each one at the front:
        ' lines "a" then "b" come back as "b", newline, "a", newline.
        With New IO.StringReader(m_oACIClient.ReadStatus(50))
            Do Until .Peek = -1
                strBuilder.Insert(0, Environment.NewLine)
                strBuilder.Insert(0, .ReadLine)
            Loop
        End With
        Return strBuilder.ToString
    End Function

    Public Sub LogErrorMessage(ByRef lNum As Integer, ByRef strMsg As String)
        m_oACIClient.LogMessage(lNum, strMsg)
    End Sub

    Private Sub m_oACIClient_Status(ByRef strMessage As String) Handles m_oACIClient.Status
        ' Each status message from the client goes both to the last-status display and to the tip.
        RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaLastStatus, strMessage))
        RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaSetTip, strMessage))
    End Sub

    Private Sub m_oACIClient_LogUpdated() Handles m_oACIClient.LogUpdated
        ' Every log update is answered by re-reading the whole status text, newest line first.
        RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaSetStatus, GetLastAttemptStatus()))
    End Sub

    Public Sub GetClasses()
        ' Unlike the transfer methods below, this does not check IsTranferring first. It sets and
        ' clears the flag around the call, and any error passes on after the Finally resets it.
        ' The class count is discarded.
        Try
            m_bIsTransferring = True
            RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))

            m_bShowAuthDialogOnAuthError = True
            ACIClientGetClasses()
        Catch ex As Exception
            Throw
        Finally
            m_bIsTransferring = False
            RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
        End Try
    End Sub

    Public Sub SynchronizeAdminIfNeed()
        ' Brackets the call like GetClasses: the flag and two ACIRsaTransfered events surround it
        ' whether it succeeds or throws.
        Try
            m_bIsTransferring = True
            RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
            'Always show authorization dialog on send batch
            m_bShowAuthDialogOnAuthError = True
            ACIClientSynchronizeAdminIfNeeded()
        Catch ex As Exception
            Throw
        Finally
            m_bIsTransferring = False
            RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
        End Try
    End Sub

    Public Sub SynchronizeVolume()
        'Always show authorization dialog on send batch
        m_bShowAuthDialogOnAuthError = True
        ' Allows one credential prompt; unlike GetClasses, it leaves the transfer flag alone.
        Me.ACIClientSynchronizeVolume()
    End Sub

    ''' <summary>
    ''' Repeats upload, class download and batch download until all three report done. With
    ''' bDownloadBatchesOnly, the other two start as done, so only the batch download repeats. After
    ''' each download another upload runs, and a False from ACIClientSendBatches repeats the upload
    ''' on the next pass.
    ''' </summary>
    Private Sub SynchronizeBatchesAndClasses(ByVal bDownloadBatchesOnly As Boolean)
        Dim bUploadDone As Boolean = bDownloadBatchesOnly
        Dim bGetClassesDone As Boolean = bDownloadBatchesOnly
        Dim bDownloadDone As Boolean
        ' Holds the latest absorbed failure; each new one replaces the last. It is rethrown only
        ' after all steps and the primary-site change have run.
        Dim ex As Exception = Nothing
        'Always show authorization dialog on send batch
        m_bShowAuthDialogOnAuthError = True
        Dim bResendAttempted As Boolean
        Dim bReDownloadAttempted As Boolean

        SynchronizeStart()
        Do
            If Not bDownloadBatchesOnly AndAlso Not bResendAttempted Then
                Try
                    frmMain.SetTip(My.Resources.SendingBatches)
                    bUploadDone = ACIClientSendBatches()
                Catch e As Exception
                    If m_bThrowOnFirstSynchError Then
                        Throw
                    Else
                        ex = e
                        ' A failed step is marked done and not retried in this call, so a step
                        ' that keeps throwing cannot keep the loop going.
                        bUploadDone = True
                        bResendAttempted = True
                        ' Each absorbed failure restarts synchronization before the loop
                        ' continues.
                        SynchronizeStart()
                    End If
                End Try
            End If
            If Not bDownloadBatchesOnly AndAlso Not bGetClassesDone Then
                Try
                    frmMain.SetTip(My.Resources.GettingClasses)
                    ACIClientGetClasses()
                Catch e As Exception
                    If m_bThrowOnFirstSynchError Then
                        Throw
                    Else
                        ex = e
                        SynchronizeStart()
                    End If
                End Try

                ' Classes are fetched at most once per call, whether or not the fetch threw.
                bGetClassesDone = True

            End If
            If Not bReDownloadAttempted Then
                Try
                    frmMain.SetTip(My.Resources.DownloadingBatches)
                    bDownloadDone = ACIClientGetBatches()
                Catch e As Exception
                    If m_bThrowOnFirstSynchError Then
                        Throw
                    Else
                        ex = e
                        bDownloadDone = True
                        bReDownloadAttempted = True
                        SynchronizeStart()
                    End If
                End Try
                If Not bDownloadBatchesOnly Then
                    ' Skipped after an upload returned False, since the next pass uploads at the
                    ' top anyway.
                    If bUploadDone AndAlso Not bResendAttempted Then
                        Try
                            frmMain.SetTip(My.Resources.SendingBatches)
                            bUploadDone = ACIClientSendBatches()
                        Catch e As Exception
                            If m_bThrowOnFirstSynchError Then
                                Throw
                            Else
                                ex = e
                                bUploadDone = True
                                bResendAttempted = True
                                SynchronizeStart()
                            End If
                        End Try
                    End If
                End If
            End If
        Loop Until bUploadDone AndAlso bGetClassesDone AndAlso bDownloadDone

        ' Runs even after a failed step; an exception here propagates before the stored one is
        ' thrown.
        ACIClientChangePrimaryIfNeeded()
        If ex IsNot Nothing Then
            Throw ex
        End If

    End Sub

    Public Sub SetCancelInACIClient(ByRef bCancel As Boolean)
        m_oACIClient.InterruptSynchronization = bCancel
    End Sub

    Public Function CheckLicense(ByVal lLicType As Integer) As Boolean
        Return m_oACIClient.CheckFeatureLicense(lLicType)
    End Function

    Friend Function ShowCredentialsDialog(ByVal nHwndParent As Integer) As AuthDialogResult
        ' Command$ is the process command line. The pattern matches "/s" or "-s" as a whole word,
        ' or "silent" at a word end, ignoring case, so "app.exe /S" never prompts. The Cancelled
        ' result makes GetAuthenticationAfterError return False.
        If Not Regex.IsMatch(Command$, "[/-]s\b|silent\b", RegexOptions.IgnoreCase) Then
            Return m_oACIClient.ShowCredentialsDialog(nHwndParent, "")
        Else
            Return AuthDialogResult.AuthenticationDialogCancelled
        End If
    End Function

#Region "ACIClient methods"

    ''' <summary>
    ''' Returns True only when the dialog ends with OK, which tells the caller to repeat its client
    ''' call once. With bCheckLastErr, the prompt appears only if the client's last HTTP error was
    ''' unauthorized; any other cause returns False.
    ''' </summary>
    Private Function GetAuthenticationAfterError(Optional ByVal bCheckLastErr As Boolean = True) As Boolean
        If m_bShowAuthDialogOnAuthError Then
            Dim bCorrectErr As Boolean
            If bCheckLastErr Then
                bCorrectErr = m_oACIClient.IsLastHTTPErrorUnauthorized
            Else
                bCorrectErr = True
            End If
            If bCorrectErr Then
                ' Cleared before the dialog, so a repeated call that fails again cannot prompt a
                ' second time.
                m_bShowAuthDialogOnAuthError = False
                Dim nResult As AuthDialogResult = AuthDialogResult.AuthenticationDialogFailed
                ' A Failed result reopens the dialog; any other result ends the loop.
                Do While nResult = AuthDialogResult.AuthenticationDialogFailed
                    nResult = Me.ShowCredentialsDialog(frmMain.g_oMainForm.Handle.ToInt32)
                Loop
                If nResult = AuthDialogResult.AuthenticationDialogOK Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Pattern shared by the wrappers below. COM error &amp;H800A132F becomes ServerNotSetException
    ''' and other COM errors pass through; an InvalidOperationException leads to one prompt and one
    ''' repeat. Refused credentials are handled per wrapper: here the original exception is
    ''' rethrown.
    ''' </summary>
    Public Function ACIClientGetPollingSettings() As clsPollingSettings
        Try
            Return m_oACIClient.GetPollingSettings()
        Catch ex As COMException
            If ex.ErrorCode = &H800A132F Then
                Throw New ServerNotSetException(ex.Message, ex)
            Else
                Throw
            End If
        Catch ioex As InvalidOperationException
            If GetAuthenticationAfterError() Then
                Return m_oACIClient.GetPollingSettings()
            Else
                Throw
            End If
        End Try
    End Function

    Public Function ACIClientSendBatch(ByVal lBatchID As Integer, Optional ByVal bDialogsVisible As Boolean = True) As Boolean
        Try
            Return m_oACIClient.SendBatch(lBatchID, bDialogsVisible)
        Catch ex As COMException
            If ex.ErrorCode = &H800A132F Then
                Throw New ServerNotSetException(ex.Message, ex)
            Else
                Throw
            End If
        Catch ioex As InvalidOperationException
            If GetAuthenticationAfterError() Then
                Return m_oACIClient.SendBatch(lBatchID, bDialogsVisible)
            Else
                ' Without credentials, this sets the main form's g_bCheckLater and returns False,
                ' which SendBatch2 treats as a deferral.
                frmMain.g_oMainForm.g_bCheckLater = True
            End If
        End Try
    End Function

    Public Function ACIClientCheckStatus(ByVal lBatchID As Integer) As Integer
        Try
            Return m_oACIClient.CheckStatus(lBatchID)
        Catch ex As COMException
            If ex.ErrorCode = &H800A132F Then
                Throw New ServerNotSetException(ex.Message, ex)
            Else
                Throw
            End If
        Catch ioex As InvalidOperationException
            If GetAuthenticationAfterError() Then
                Return m_oACIClient.CheckStatus(lBatchID)
            End If
        End Try
    End Function

    Public Function ACIClientSendBatches() As Boolean
        Try
            Return m_oACIClient.SendBatches(False)
        Catch ex As COMException
            If ex.ErrorCode = &H800A132F Then
                Throw New ServerNotSetException(ex.Message, ex)
            Else
                Throw
            End If
        Catch ioex As InvalidOperationException
            If GetAuthenticationAfterError() Then
                Return m_oACIClient.SendBatches(False)
            Else
                ' Without credentials the upload counts as done, as the download does.
                Return True
            End If
        End Try
    End Function

    Public Function ACIClientGetClasses() As Integer
        Dim nRes As Integer
        Try
            nRes = m_oACIClient.GetClasses
        Catch ex As COMException
            If ex.ErrorCode = &H800A132F Then
                Throw New ServerNotSetException(ex.Message, ex)
            Else
                Throw
            End If
        Catch ioex As InvalidOperationException
            If GetAuthenticationAfterError() Then
                nRes = m_oACIClient.GetClasses
            End If
        End Try
        Return nRes
    End Function

    'returns true if HTTP error when get batches
    Public Function ACIClientGetBatches() As Boolean
        Try
            Return m_oACIClient.GetBatches
        Catch ex As COMException
            If ex.ErrorCode = &H800A132F Then
                Throw New ServerNotSetException(ex.Message, ex)
            Else
                Throw
            End If
        Catch ioex As InvalidOperationException
            If GetAuthenticationAfterError() Then
                Return m_oACIClient.GetBatches
            Else
                ' Returning True without credentials ends the callers' download loops instead of
                ' repeating the download.
                Return True
            End If
        End Try
    End Function

    Public Sub ACIClientSynchronizeVolume()
        Try
            m_oACIClient.SynchronizeVolume()
        Catch ex As COMException
            If ex.ErrorCode = &H800A132F Then
                Throw New ServerNotSetException(ex.Message, ex)
            Else
                Throw
            End If
        Catch ioex As InvalidOperationException
            ' Refused credentials skip the repeat, and no error reaches the caller.
            If GetAuthenticationAfterError() Then
                m_oACIClient.SynchronizeVolume()
            End If
        End Try
    End Sub

    Public Sub ACIClientSynchronizeAdminIfNeeded()
        Try
            m_oACIClient.SynchronizeAdminIfNeeded(True)
        Catch ex As COMException
            If ex.ErrorCode = &H800A132F Then
                Throw New ServerNotSetException(ex.Message, ex)
            Else
                Throw
            End If
        Catch ioex As InvalidOperationException
            ' As with SynchronizeVolume, refused credentials end the call without an error.
            If GetAuthenticationAfterError() Then
                m_oACIClient.SynchronizeAdminIfNeeded(True)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' There is no COMException branch here, so COM errors from the primary-site change reach the
    ''' caller unchanged.
    ''' </summary>
    Public Sub ACIClientChangePrimaryIfNeeded()
        Try
            m_oACIClient.ChangeToNewPrimarySite()
        Catch ioex As InvalidOperationException
            If GetAuthenticationAfterError() Then
                m_oACIClient.ChangeToNewPrimarySite()
            End If
        End Try
    End Sub

#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue makes repeated calls do nothing; the client is released only when
        ' disposing is True.
        If Not Me.disposedValue Then
            If disposing Then
                m_oACIClient.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    'User Now button - download batches
    Public Sub DownloadBatch()
        ' Another transfer is running, so this refreshes the UI and leaves without starting a
        ' second one.
        If m_bIsTransferring Then
            RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
            Return
        End If
        Dim bDownloadDone As Boolean
        Dim bReDownloadAttempted As Boolean
        Dim ex As Exception
        m_bIsTransferring = True
        RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
        ' Never prompts for credentials. Without them, ACIClientGetBatches returns True and the
        ' run is recorded as Success.
        m_bShowAuthDialogOnAuthError = False 'do not shows authentication dialog.
        SynchronizeStart()
        Do
            Try
                frmMain.SetTip(My.Resources.DownloadingBatches)
                bDownloadDone = Me.ACIClientGetBatches()
            Catch e As Exception
                ' Any exception is absorbed: the loop ends, and the status recorded after it is
                ' Warning.
                If m_bThrowOnFirstSynchError Then
                    m_bIsTransferring = False
                    m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectFail
                    m_dtLastConnect = Now
                    RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
                    ex = e
                End If
                bReDownloadAttempted = True
                bDownloadDone = True
                SynchronizeStart()
            End Try
        Loop Until bDownloadDone
        ' The Finally clears the flag even if the primary-site change throws. In that case the
        ' time and status below are not updated and no closing event is raised.
        Try
            Me.ACIClientChangePrimaryIfNeeded()
        Finally
            m_bIsTransferring = False
        End Try
        m_dtLastConnect = Now
        m_nLastConnectStatus = If(bReDownloadAttempted, _
                                  dorvolinLastConnectStatus.dorvolinLastConnectWarning, _
                                  dorvolinLastConnectStatus.dorvolinLastConnectSuccess)

        RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
    End Sub

    Public Sub UploadBatch()
        ' Works like DownloadBatch but for uploads: no credential prompt, one guarded loop, and
        ' Warning instead of Success after an absorbed exception.
        If m_bIsTransferring Then
            RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
            Return
        End If
        Dim bSendDone As Boolean
        Dim bResendAttempted As Boolean
        m_bIsTransferring = True
        RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
        m_bShowAuthDialogOnAuthError = False 'do not shows authentication dialog.
        SynchronizeStart()
        Do
            Try
                frmMain.SetTip(My.Resources.SendingBatches)
                bSendDone = Me.ACIClientSendBatches()
            Catch e As Exception
                If m_bThrowOnFirstSynchError Then
                    m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectFail
                    m_dtLastConnect = Now
                    m_bIsTransferring = False
                    RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
                End If
                bResendAttempted = True
                bSendDone = True
                SynchronizeStart()
            End Try
        Loop Until bSendDone
        Try
            Me.ACIClientChangePrimaryIfNeeded()
        Finally
            m_bIsTransferring = False
        End Try
        m_dtLastConnect = Now
        m_nLastConnectStatus = If(bResendAttempted, _
                                  dorvolinLastConnectStatus.dorvolinLastConnectWarning, _
                                  dorvolinLastConnectStatus.dorvolinLastConnectSuccess)

        RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
    End Sub

    'call from auto-polling. returns number of batches received.
    Public Function SyncBatchClass() As Integer
        ' Another transfer is running, so this reports zero received without contacting the
        ' server.
        If m_bIsTransferring Then
            RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
            Return 0
        End If
        Dim lRet As Integer
        Dim bGetClassesDone As Boolean
        Dim bResendAttempted As Boolean
        Dim ex As Exception
        m_bIsTransferring = True
        RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))

        'Always show authorization dialog on send batch
        m_bShowAuthDialogOnAuthError = True

        SynchronizeStart()
        Do
            Try
                frmMain.SetTip(My.Resources.GettingClasses)
                lRet = Me.ACIClientGetClasses()
                m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectSuccess
            Catch e As Exception
                ex = e
                If m_bThrowOnFirstSynchError Then
                    m_bIsTransferring = False
                    m_dtLastConnect = Now
                    ' The failure time, cut to the minute, becomes the base from which
                    ' GetNextConnectTime counts retry slots and the retry timeout.
                    m_dtFirstConnectFail = GetTimeMinute(Date.Now)
                    m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectFail
                    RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
                End If
                bResendAttempted = True
                bGetClassesDone = True
                SynchronizeStart()
            End Try

            ' Set unconditionally, so the loop body runs exactly once.
            bGetClassesDone = True

        Loop Until bGetClassesDone

        ' Assigning to the function name sets the return value while the code below still runs. An
        ' absorbed exception leaves it at 0.
        SyncBatchClass = lRet
        Try
            Me.ACIClientChangePrimaryIfNeeded()
        Finally
            m_bIsTransferring = False
        End Try
        m_dtLastConnect = Now
        m_nLastConnectStatus = If(bResendAttempted, _
                                  dorvolinLastConnectStatus.dorvolinLastConnectWarning, _
                                  dorvolinLastConnectStatus.dorvolinLastConnectSuccess)

        RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
    End Function

    Public ReadOnly Property IsTranferring() As Boolean
        Get
            Return m_bIsTransferring
        End Get
    End Property

    Private Function RandomDate(ByVal oStartDate As DateTime, ByVal oEndDate As DateTime) As DateTime
        ' The offset is a whole number of minutes from 0 up to one less than the difference, since
        ' Random.Next excludes its upper bound. 10:00 to 10:30 gives 10:00 through 10:29, and
        ' equal dates give the start itself.
        Dim lRange As Integer = CInt(DateDiff(DateInterval.Minute, oStartDate, oEndDate))
        Dim oRandom As New Random(Now.Millisecond)
        Dim lRandomNumber As Integer = oRandom.Next(0, lRange)
        oStartDate = DateAdd(DateInterval.Minute, lRandomNumber, oStartDate)
        Return oStartDate
    End Function

End Class 'ServerConnect
