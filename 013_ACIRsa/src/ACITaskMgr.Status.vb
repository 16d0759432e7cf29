Imports System.Timers

Partial Public Class ACITaskMgr
    ''' <summary>
    ''' A worker's check, every m_nACIStateTimer ms, that the main process's window still answers.
    ''' While it does, the worker reports in, so the main window brings its controls up to date;
    ''' when it does not, the check stops and the worker is told to exit. Only the main process's window answers 1
    ''' (a worker's answers 0 or -1): under Mono a worker that opens its display after the main process has closed
    ''' its own may get the main window's handle for its own window.
    ''' </summary>
    Private Sub OnACIStatusTimerEvent(ByVal sender As Object, ByVal e As ElapsedEventArgs)
        Dim result As UIntPtr = UIntPtr.Zero
        If SendMessageTimeout(MainProcessHandle, WindowMessage.WM_CHECK_ACISTATUS, IntPtr.Zero, IntPtr.Zero, 0, m_nMessageTimeout, result) = IntPtr.Zero OrElse result.ToUInt64() <> 1 Then
            m_oACICheckingTimer.Enabled = False
            RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaExit, Nothing))
        Else
            RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
        End If
    End Sub
End Class
