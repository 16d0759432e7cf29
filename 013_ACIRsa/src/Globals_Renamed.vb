' Holds shared helpers for the program: verbose logging, launch arguments parsed on first use, hex
' and encryption conversions, and thin wrappers over window-messaging calls. The three launch
' properties share ParseParam, which runs when a field is still unset and fills all three fields
' together. ParseParam relies on ConvertHexString2String and then EncryptDecrypt to turn the task
' argument back into text before reading the task kind and the main process handle from it.
Option Strict On

Imports System.Text

Module Globals_Renamed

    Friend Sub LogVariable(ByVal strName As String, ByVal oValue As Object)
        ' String values are wrapped in angle brackets so an empty or space-only value still shows
        ' in the log, e.g. name "Path" with value "" is written as "Path = <>".
        If TypeOf oValue Is String Then
            My.Application.Log.WriteEntry(String.Format("{0} {1} = <{2}>", Date.Now, strName, oValue), TraceEventType.Verbose)
        Else
            My.Application.Log.WriteEntry(String.Format("{0} {1} = {2}", Date.Now, strName, oValue), TraceEventType.Verbose)
        End If
    End Sub

    Friend Sub LogMessage(ByVal strMsg As String)
        My.Application.Log.WriteEntry(strMsg, TraceEventType.Verbose)
    End Sub

    ''' <summary>
    ''' Nullable so an unset value can be told apart from False; the getter parses the command line
    ''' on the first read.
    ''' </summary>
    Private m_bIsChildProcess As Boolean?
    Public Property IsChildProcess() As Boolean
        Get
            If Not m_bIsChildProcess.HasValue Then ParseParam()
            Return CBool(m_bIsChildProcess)
        End Get
        Set(ByVal value As Boolean)
            m_bIsChildProcess = value
        End Set
    End Property

    Private m_nMainProcessHandle As IntPtr = IntPtr.Zero
    Public Property MainProcessHandle() As IntPtr
        Get
            ' Zero is the unset marker here, but ParseParam also stores zero for the main process,
            ' so in that case every read parses the command line again.
            If m_nMainProcessHandle = IntPtr.Zero Then ParseParam()
            Return m_nMainProcessHandle
        End Get
        Set(ByVal value As IntPtr)
            m_nMainProcessHandle = value
        End Set
    End Property

    Private m_nTaskType As ACITaskType?
    Public ReadOnly Property TaskType() As ACITaskType
        Get
            ' ParseParam assigns m_nTaskType on both of its branches, so Value holds a task type
            ' after this line.
            If Not m_nTaskType.HasValue Then ParseParam()
            Return m_nTaskType.Value
        End Get
    End Property


    ''' <summary>
    ''' Assigns all three launch fields together, replacing any values given earlier through the
    ''' setters.
    ''' </summary>
    Private Sub ParseParam()
        Dim objMatch As Text.RegularExpressions.Match
        ' Matches /task or -task in any letter case, with an optional colon, followed by word
        ' characters, e.g. "-TASK:4142" captures "4142".
        objMatch = Text.RegularExpressions.Regex.Match(Command(), "[/-]task:?(?<task>\w+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If objMatch.Success Then
            Dim strTaskType As String
            ' The captured text is hex-encoded UTF-8; it is decoded and then decrypted, the
            ' decrypted first character picks the task kind and the remainder must be a decimal
            ' number.
            strTaskType = ConvertHexString2String(objMatch.Groups("task").Value)
            Dim strTemp As String
            strTemp = EncryptDecrypt(strTaskType, False)
            strTaskType = strTemp.Substring(1)

            m_bIsChildProcess = True

            Dim nTempTaskType As Integer
            ' Worked example: decrypted text "d1234" gives DownloadingProcess and handle 1234; any
            ' other first character gives UploadingProcess.
            If strTemp(0) = "d" Then
                nTempTaskType = ACITaskType.DownloadingProcess
            Else
                nTempTaskType = ACITaskType.UploadingProcess
            End If

            m_nTaskType = CType(nTempTaskType, ACITaskType)

            ' Int32.Parse throws if the remainder is not a plain integer, and by then the child
            ' flag and task type are already set.
            m_nMainProcessHandle = CType(Int32.Parse(strTaskType), IntPtr)
        Else
            ' Without a task argument the process counts as the main process with no handle.
            m_bIsChildProcess = False
            m_nTaskType = ACITaskType.MainProcess
            m_nMainProcessHandle = System.IntPtr.Zero
        End If

    End Sub


#Region "Encryption and Description"
    Private cm_strInit As String = "SECRET_INIT_PLACEHOLDER"
    Private cm_strHexDigit As String = "0123456789ABCDEF"
    ' Encrypt or decrypt string
    Public Function EncryptDecrypt(ByVal strSrouce As String, ByVal bIsEncrypt As Boolean) As String
        ' Mode 1 encrypts and 0 decrypts, in both cases with the init string in cm_strInit; a new
        ' utility object is created on each call.
        Dim obj As Galtarix.ACConfiguration.ACConfigUtil = New Galtarix.ACConfiguration.ACConfigUtil

        Return obj.ACUtilExtended(If(bIsEncrypt, 1, 0), cm_strInit, strSrouce)
    End Function

    ''' <summary>
    ''' Emits two uppercase hex digits per UTF-8 byte, e.g. "A" becomes "41" and "é" (bytes C3 A9)
    ''' becomes "C3A9"; ConvertHexString2String reverses it.
    ''' </summary>
    Public Function ConvertString2HexString(ByVal strSrc As String) As String
        Dim objEncoding As New System.Text.UTF8Encoding
        'Encode the string.
        Dim encodedBytes As [Byte]() = objEncoding.GetBytes(strSrc)
        Dim strReturnValue As String = String.Empty
        For Each b As Byte In encodedBytes
            strReturnValue += String.Format("{0:X2}", b)
        Next

        Return strReturnValue
    End Function

    Public Function ConvertHexString2String(ByVal strHexValue As String) As String
        Dim objEncoding As New System.Text.UTF8Encoding
        ' One byte per digit pair, so the input must hold an even number of hex digits; e.g.
        ' "4142" gives bytes 41 and 42, which decode to "AB", and an empty string gives an empty
        ' result.
        Dim value(CInt(((strHexValue.Length >> 1) - 1))) As Byte
        Dim strReturnValue As String = String.Empty
        Dim i As Integer
        For i = 0 To strHexValue.Length - 1 Step 2
            ' Upper-casing lets lowercase digits through; IndexOf returns -1 for any character
            ' outside 0-9 and A-F.
            Dim digit1 As Integer = cm_strHexDigit.IndexOf(Char.ToUpperInvariant(strHexValue.Chars(i)))
            Dim digit2 As Integer = cm_strHexDigit.IndexOf(Char.ToUpperInvariant(strHexValue.Chars(i + 1)))

            If digit1 < 0 OrElse digit2 < 0 Then
                Throw New ArgumentException("The string contains an invalid digit.", "s")
            End If

            ' The first digit fills the upper four bits, e.g. "4" and "1" give (4 << 4) Or 1 = 65.
            value(i >> 1) = CByte((digit1 << 4) Or digit2)
        Next i

        strReturnValue = objEncoding.GetString(value)
        Return strReturnValue
    End Function

    ''' <summary>
    ''' Window message and error codes used with the wrappers below; WM_CHECK_ACISTATUS is WM_USER
    ''' (&amp;H400) plus 21.
    ''' </summary>
    Public Const WM_MOUSEMOVE As Short = &H200S
    Public Const WM_LBUTTONDBLCLK As Short = &H203S
    Public Const WM_RBUTTONUP As Short = &H205S
    Public Const WM_COPYDATA As Short = 74
    Public Const WM_CHECK_ACISTATUS As Short = &H400 + 21
    Public Const ACISTATUS_PROCESSERROR As Short = &HA
    Public Const ERROR_INSUFFICIENT_BUFFER As Short = 122
    Public Const ERROR_TIMEOUT As Short = 1460

    ''' <summary>
    ''' Each wrapper passes its arguments unchanged to WindowMessaging.User32 and returns that
    ''' call's result.
    ''' </summary>
    Public Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Int32, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        Return WindowMessaging.User32.SendMessage(hWnd, Msg, wParam, lParam)
    End Function
    Public Function SendMessageTimeout( _
        ByVal hWnd As IntPtr, _
        ByVal Msg As Int32, _
        ByVal wParam As IntPtr, _
        ByVal lParam As IntPtr, _
        ByVal fuFlags As UInteger, _
        ByVal uTimeout As UInteger, _
        ByRef lpMsgResult As UIntPtr _
    ) As IntPtr
        Return WindowMessaging.User32.SendMessageTimeout(hWnd, Msg, wParam, lParam, fuFlags, uTimeout, lpMsgResult)
    End Function
    Public Function RegisterWindowMessage(ByVal strMsg As String) As Integer
        Return WindowMessaging.User32.RegisterWindowMessage(strMsg)
    End Function
    Public Function PostMessage(ByVal hWnd As IntPtr, ByVal Msg As Int32, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        Return WindowMessaging.User32.PostMessage(hWnd, Msg, wParam, lParam)
    End Function
    ''' <summary>
    ''' A direct kernel32 import with an empty body; the runtime routes each call to the native
    ''' function.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32.dll", SetLastError:=True)> _
    Public Sub SetLastError(ByVal errorCode As Int32)
    End Sub

    Public Function SetForegroundWindow(ByVal hwnd As IntPtr) As Integer
        Return WindowMessaging.User32.SetForegroundWindow(hwnd)
    End Function
#End Region


End Module
