' Coordinates a main process with a downloading and an uploading helper process by tracking each
' one's readiness flag and window handle, and by exchanging text messages through WM_COPYDATA. The
' main process calls InitMasterTask to launch both helpers, each given a -task: argument built
' from a role letter and MainProcessHandle. Messages are formatted as "task,command,payload",
' marshalled into unmanaged memory and sent with SendMessageTimeout, and ParseMessage splits them
' back apart on receipt. AllTaskReady reads the shared task table, and a repeating timer drives
' periodic status checks.
Imports System.Timers
Imports System.Runtime.InteropServices

Partial Public Class ACITaskMgr
    Private m_oACICheckingTimer As Timers.Timer
    ''' <summary>
    ''' Holds one entry per role, all created in the constructor; Ready and Handle index it
    ''' directly, so any other key throws KeyNotFoundException.
    ''' </summary>
    Private m_oACITaskList As Dictionary(Of ACITaskType, ACIProcess)
    Private Const m_nACIStateTimer As Integer = 5000
    ''' <summary>
    ''' Per-attempt SendMessageTimeout limit in milliseconds, so with nRetry attempts the worst-case
    ''' wait is about nRetry seconds.
    ''' </summary>
    Private Const m_nMessageTimeout As Integer = 1000

    Public Event UpdateUIEvent As UpdateUIEventHandler(Of UpdateUIEventArgs)

    Public Sub New()
        m_oACITaskList = New Dictionary(Of ACITaskType, ACIProcess)
        m_oACITaskList.Add(ACITaskType.MainProcess, New ACIProcess(ACITaskType.MainProcess))
        m_oACITaskList.Add(ACITaskType.DownloadingProcess, New ACIProcess(ACITaskType.DownloadingProcess))
        m_oACITaskList.Add(ACITaskType.UploadingProcess, New ACIProcess(ACITaskType.UploadingProcess))
    End Sub

    Public Sub InitMasterTask(ByVal sAciFileName As String)
        ' The caller counts as ready at once; the two helper flags keep their initial value until
        ' set through Ready.
        m_oACITaskList(ACITaskType.MainProcess).Ready = True
        Dim proc As Process
        Dim psi As New ProcessStartInfo
        ' The same executable is launched for both helpers and only Arguments differs, so psi is
        ' reused and its Arguments overwritten before the second start.
        psi.FileName = sAciFileName
        psi.UseShellExecute = False
        'start downloading process
        psi.Arguments = "-task:" + ConvertString2HexString(EncryptDecrypt(String.Format("d{0}", MainProcessHandle), True))
        proc = Process.Start(psi)
        'start uploading process
        psi.Arguments = "-task:" + ConvertString2HexString(EncryptDecrypt(String.Format("u{0}", MainProcessHandle), True))
        Process.Start(psi)
    End Sub

    Public ReadOnly Property AllTaskReady() As Boolean
        Get
            ' Only an instance running as the main process evaluates readiness; in any other role
            ' this is False.
            If TaskType <> ACITaskType.MainProcess Then
                Return False
            Else
                ' OrElse stops at the first entry that is not ready; all three flags must be True.
                If Not Me.Ready(ACITaskType.MainProcess) OrElse _
                       Not Me.Ready(ACITaskType.DownloadingProcess) OrElse _
                       Not Me.Ready(ACITaskType.UploadingProcess) _
                Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Get
    End Property

    Public Sub StartACIStatusCheckingTimer()
        ' Once the timer exists, further calls do nothing, so only one Elapsed handler is ever
        ' attached.
        If m_oACICheckingTimer Is Nothing Then
            m_oACICheckingTimer = New Timers.Timer
            ' AutoReset repeats the event every 5000 ms; with no SynchronizingObject set, Elapsed
            ' runs on a thread-pool thread, not the UI thread.
            m_oACICheckingTimer.AutoReset = True
            m_oACICheckingTimer.Interval = m_nACIStateTimer
            AddHandler m_oACICheckingTimer.Elapsed, AddressOf OnACIStatusTimerEvent
            m_oACICheckingTimer.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Encodes the text as UTF-8 with no terminating zero and copies it into newly allocated
    ''' unmanaged memory; cbData is the byte count, e.g. "é1" gives 3. The caller owns lpData and
    ''' must free it with FreeHGlobal.
    ''' </summary>
    Public Shared Function GenerateMessageParam(ByVal strMsg As String) As COPYDATASTRUCT
        Dim copyData As New COPYDATASTRUCT

        Dim byteString() As Byte = Nothing
        Dim myEncoder As New System.Text.UTF8Encoding
        byteString = myEncoder.GetBytes(strMsg)

        Dim buffer As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(byteString.Length)
        System.Runtime.InteropServices.Marshal.Copy(byteString, 0, buffer, byteString.Length)

        copyData.cbData = byteString.Length
        copyData.lpData = buffer
        Return copyData
    End Function
    ''' <summary>
    ''' Reverses GenerateMessageParam on the receiving side by reading cbData bytes from lpData and
    ''' decoding them as UTF-8; it does not free that memory.
    ''' </summary>
    Public Shared Function GetMessageData(ByVal lParam As Object) As String
        Dim msgData As COPYDATASTRUCT
        msgData = DirectCast(lParam, COPYDATASTRUCT)
        Dim myEncoder As New System.Text.UTF8Encoding
        Dim val(msgData.cbData - 1) As [Byte]
        System.Runtime.InteropServices.Marshal.Copy(msgData.lpData, val, 0, msgData.cbData)
        Dim str As String = myEncoder.GetString(val)
        Return str
    End Function
    Private Function SendToServer(ByVal hWnd As IntPtr, ByVal strMsg As String, Optional ByVal nRetry As Integer = 1) As Integer
        Dim copyData As COPYDATASTRUCT = GenerateMessageParam(strMsg)
        Dim result As UIntPtr = UIntPtr.Zero
        ' The structure itself goes into a second unmanaged block because WM_COPYDATA takes a
        ' pointer to it as lParam; both blocks are freed after the loop.
        Dim lParam As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(Marshal.SizeOf(copyData))
        System.Runtime.InteropServices.Marshal.StructureToPtr(copyData, lParam, False)
        Dim fRet As Integer
        ' The body runs at least once even when nRetry is 0, and repeats only while the last error
        ' is ERROR_TIMEOUT and attempts remain; nRetry = 3 with three timeouts makes three calls
        ' and returns ERROR_TIMEOUT.
        Do
            ' The target is MainProcessHandle, and hWnd travels in wParam as the sender's window.
            SendMessageTimeout(MainProcessHandle, WindowMessage.WM_COPYDATA, hWnd, lParam, 0, m_nMessageTimeout, result)
            fRet = Marshal.GetLastWin32Error()
            nRetry -= 1
        Loop Until fRet = 0 OrElse nRetry <= 0 OrElse fRet <> ERROR_TIMEOUT
        Marshal.FreeHGlobal(copyData.lpData)
        Marshal.FreeHGlobal(lParam)
        Return fRet

    End Function
    Private Function SendToClient(ByVal hWnd As IntPtr, ByVal oTaskType As ACITaskType, ByVal strMsg As String, Optional ByVal nRetry As Integer = 1) As Integer
        Dim copyData As COPYDATASTRUCT = GenerateMessageParam(strMsg)
        Dim result As UIntPtr = UIntPtr.Zero
        Dim lParam As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(Marshal.SizeOf(copyData))
        System.Runtime.InteropServices.Marshal.StructureToPtr(copyData, lParam, False)
        Dim fRet As Integer
        Do
            ' Same retry loop as SendToServer, but the target is the handle stored for oTaskType.
            SendMessageTimeout(Handle(oTaskType), WindowMessage.WM_COPYDATA, hWnd, lParam, 0, m_nMessageTimeout, result)
            fRet = Marshal.GetLastWin32Error()
            nRetry -= 1
        Loop Until fRet = 0 OrElse nRetry <= 0 OrElse fRet <> ERROR_TIMEOUT
        Marshal.FreeHGlobal(copyData.lpData)
        Marshal.FreeHGlobal(lParam)
        Return fRet
    End Function
    Private Function GenerateStringMsg(ByVal taskType As ACITaskType, ByVal oCommand As EventTypeEnum, ByVal strMsg As String) As String
        ' Enums are written as integers, e.g. values 1 and 4 with payload "x" give "1,4,x".
        Return String.Format("{0},{1},{2}", CInt(taskType).ToString, CInt(oCommand).ToString, strMsg)
    End Function

    Public Shared Function ParseMessage(ByVal strMsg As String, ByRef nTaskType As ACITaskType, ByRef nEventType As EventTypeEnum, ByRef strVal As String) As Boolean
        Try
            ' The limit of 3 keeps commas inside the payload, so "1,4,a,b" yields "a,b"; fewer
            ' than three fields or a non-numeric field throws and returns False, leaving any
            ' earlier ByRef values already assigned.
            Dim strVals() As String = strMsg.Split(New Char() {","c}, 3)
            nTaskType = Integer.Parse(strVals(0))
            nEventType = Integer.Parse(strVals(1))
            strVal = strVals(2)
            Return True
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return False
        End Try
    End Function

    Public Function SendToServer(ByVal hWnd As IntPtr, ByVal procType As ACITaskType, ByVal oCommand As EventTypeEnum, ByVal strMsg As String, Optional ByVal nRetry As Integer = 1) As Integer
        ' The message is tagged with the sender's own procType.
        Dim msg As String = GenerateStringMsg(procType, oCommand, strMsg)
        Return SendToServer(hWnd, msg, nRetry)
    End Function

    Public Function SendToClient(ByVal hWnd As IntPtr, ByVal oTaskType As ACITaskType, ByVal oCommand As EventTypeEnum, ByVal strMsg As String, Optional ByVal nRetry As Integer = 1) As Integer
        ' Messages to a helper are tagged as coming from MainProcess whatever oTaskType is;
        ' oTaskType only selects the target handle.
        Dim msg As String = GenerateStringMsg(ACITaskType.MainProcess, oCommand, strMsg)
        Return SendToClient(hWnd, oTaskType, msg, nRetry)
    End Function

    ''' <summary>
    ''' Default property, so an instance can be indexed directly by task type.
    ''' </summary>
    Default Public Property Ready(ByVal oTaskType As ACITaskType) As Boolean
        Get
            Return m_oACITaskList.Item(oTaskType).Ready
        End Get
        Set(ByVal Value As Boolean)
            m_oACITaskList.Item(oTaskType).Ready = Value
        End Set
    End Property

    Public Property Handle(ByVal oTaskType As ACITaskType) As IntPtr
        Get
            Return m_oACITaskList.Item(oTaskType).Handle
        End Get
        Set(ByVal value As IntPtr)
            m_oACITaskList.Item(oTaskType).Handle = value
        End Set
    End Property
End Class
