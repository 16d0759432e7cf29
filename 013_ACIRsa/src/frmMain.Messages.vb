Partial Friend Class frmMain
    ''' <summary>
    ''' A message from another process of the agent ("task,command,payload"). The main process
    ''' learns a worker's window from its Ready message and shows what the workers report; a
    ''' worker runs the transfer it is asked for, or exits.
    ''' </summary>
    Private Sub ProcessMessage(ByVal strMessage As String)
        Dim nTaskType As ACITaskType
        Dim nEventType As EventTypeEnum
        Dim strValue As String = Nothing
        If Not ACITaskMgr.ParseMessage(strMessage, nTaskType, nEventType, strValue) Then Return
        Try
            Select Case nEventType
                Case EventTypeEnum.ACIRsaReady
                    m_oACITaskMgr.Handle(nTaskType) = New IntPtr(Long.Parse(strValue))
                    m_oACITaskMgr.Ready(nTaskType) = True
                    UpdateControls()
                    StartSyncTimer()
                Case EventTypeEnum.ACIRsaStartDownload
                    m_serverConnect.DownloadBatch()
                Case EventTypeEnum.ACIRsaStartUpload
                    m_serverConnect.UploadBatch()
                Case EventTypeEnum.ACIRsaExit
                    Application.Exit()
                Case EventTypeEnum.EnableControl
                    Dim astrValues() As String = strValue.Split(","c)
                    UpdateUIEventHandling(New UpdateUIEventArgs(nEventType, CType(Integer.Parse(astrValues(0)), ControlID), Boolean.Parse(astrValues(1))))
                Case Else
                    UpdateUIEventHandling(New UpdateUIEventArgs(nEventType, strValue))
            End Select
        Catch ex As ServerNotSetException
            LogErrorMessage(ex)
        Catch ex As Exception
            LogUnexpectedError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows an event of the transfers on the window. A worker has no window to show: it hands the
    ''' event on to the main process, and ends when its task manager finds the main process gone.
    ''' </summary>
    Private Sub UpdateUIEventHandling(ByVal args As UpdateUIEventArgs)
        If IsChildProcess Then
            If args.EventType = EventTypeEnum.ACIRsaExit Then
                ' The status timer raises this on its own thread; Application.Exit ends the window's loop from the window's thread.
                BeginInvoke(New MethodInvoker(AddressOf Application.Exit))
            ElseIf args.EventType = EventTypeEnum.EnableControl Then
                m_oACITaskMgr.SendToServer(Me.Handle, TaskType, args.EventType, String.Format("{0},{1}", CInt(args.Control), args.Enabled))
            Else
                m_oACITaskMgr.SendToServer(Me.Handle, TaskType, args.EventType, CStr(args.Value))
            End If
            Return
        End If
        Select Case args.EventType
            Case EventTypeEnum.ACIRsaLastSend
                lblLastSend.Text = CStr(args.Value)
            Case EventTypeEnum.ACIRsaLastStatus
                lblLastStatus.Text = CStr(args.Value)
            Case EventTypeEnum.ACIRsaSetTip
                SetTip(CStr(args.Value))
            Case EventTypeEnum.ACIRsaSetStatus
                SetStatus(CStr(args.Value))
            Case EventTypeEnum.EnableControl
                GetControlByID(args.Control).Enabled = args.Enabled
            Case EventTypeEnum.ACIRsaTransfered
                UpdateControls()
                SetStatus(m_serverConnect.GetLastAttemptStatus())
        End Select
    End Sub
End Class
