' Posts a window message chosen on the command line and runs a form as a Windows service. The
' module's Post method reads the target window handle and message number from the command line and
' posts that message to the window. The service class wraps a form: constructing it starts a
' thread that hands the service to the service control manager. Pause and continue stop and
' restart the form's timer, and stop also ends the process with the service's exit code.
Imports System.ServiceProcess
Imports System.Threading

Module clsAscentMsg

    Private Declare Unicode Sub PostMessage Lib "user32" Alias "PostMessageW" (ByVal hwnd As Int32, ByVal msg As Int32, ByVal wp As Int32, ByVal lp As Int32)

    Public Sub Post()
        Dim oMatch As Text.RegularExpressions.Match
        ' Accepts switches such as /w:1234 or -w1234, ignoring case; the colon is optional.
        oMatch = Text.RegularExpressions.Regex.Match(Command(), "[-/]w:?(?<window>\d+)\b", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim intWindow, intMessage As Integer
        If oMatch.Success Then
            intWindow = Integer.Parse(oMatch.Groups("window").Value)
        End If

        oMatch = Text.RegularExpressions.Regex.Match(Command(), "[-/]m:?(?<message>\d+)\b", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If oMatch.Success Then
            intMessage = Integer.Parse(oMatch.Groups("message").Value)
        End If

        ''If a window handle was parsed
        If intWindow Then
            ' If no /m switch matched, intMessage stays 0 and message 0 is posted.
            PostMessage(intWindow, intMessage, 0, 0)
        End If
    End Sub

End Module

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Friend Class AutoImportService
    Inherits ServiceBase

    Private components As System.ComponentModel.IContainer

    Private Const m_cStrServiceName As String = "Galtarix Capture Import Connector - XML [Obsolete]"
    Private m_oAscView As frmAscent

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        CanPauseAndContinue = True
        ServiceName = My.Resources.ApplicationName
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If (m_oAscView IsNot Nothing) Then
            m_oAscView.Dispose()
        End If
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Public Sub New(ByVal oAscView As frmAscent)
        InitializeComponent()
        ' Replaces the name set in InitializeComponent, so the constant is the name the service
        ' runs under.
        Me.ServiceName = m_cStrServiceName
        m_oAscView = oAscView

        ' ServiceBase.Run blocks until the service stops, so it runs on its own thread and the
        ' constructor returns at once.
        Dim oThread As System.Threading.Thread = New System.Threading.Thread(AddressOf RunServiceDelegate)
        oThread.Start()
    End Sub

    Private Sub RunServiceDelegate()
        ServiceBase.Run(Me)
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
    End Sub

    Protected Overrides Sub OnPause()
        m_oAscView.StopTimer()
    End Sub

    Protected Overrides Sub OnContinue()
        m_oAscView.StartTimer()
    End Sub

    ''' <summary>
    ''' Stopping the service, by the service manager or by the program itself, ends the program.
    ''' </summary>
    Protected Overrides Sub OnStop()
        m_oAscView.StopTimer()
        ' Ends the whole process, including the thread blocked in ServiceBase.Run.
        Environment.Exit(ExitCode)
    End Sub


End Class
