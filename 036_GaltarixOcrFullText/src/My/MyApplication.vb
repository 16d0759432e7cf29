Imports Galtarix.RENLETEC.Error
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.UnattendedModules
Imports System.Text.RegularExpressions

Namespace My

    ''' <summary>
    ''' The start of the OCR Full Text module on the unattended-modules framework: /install,
    ''' /uninstall [/all], /stop [/all] go to the service manager; else it logs in and reads the
    ''' waiting batches (or /batch:N) once, stays open with /gui, or runs as a service (/SERVICE).
    ''' </summary>
    Partial Friend Class MyApplication

        ''' <summary>
        ''' Returning False ends the program without showing the main form; every action switch and
        ''' a plain run finish that way, while /gui and service runs return True and keep running.
        ''' </summary>
        Protected Overrides Function OnStartup(ByVal eventArgs As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) As Boolean
            ' Listeners and application state come first, since every step below may log or show a
            ' message.
            VerifyApplicationListeners()
            InitializeApplicationState()

            ' /v or -v lowers the filter of every listener, including the two just added, to
            ' verbose.
            If Regex.IsMatch(Command(), "[/-]v\b", RegexOptions.IgnoreCase) Then
                For Each oTraceListener As TraceListener In Application.Log.TraceSource.Listeners
                    oTraceListener.Filter = New EventTypeFilter(SourceLevels.Verbose)
                Next
            End If

            ' The framework's own startup can cancel the run before any switch is read.
            If Not MyBase.OnStartup(eventArgs) Then
                Return False
            End If
            Try
                ' The instance number is read before any action, so install, uninstall, stop and
                ' the run all see it; a number too large for Integer fails in Integer.Parse and
                ' goes to the general handler.
                Dim oMatch As Match = Regex.Match(Command(), "[-/]instance:(?<id>\d+)\b", RegexOptions.IgnoreCase)
                If oMatch.Success Then
                    AscentInfo.InstanceID = Integer.Parse(oMatch.Groups("id").Value)
                End If

                ' The slash or dash right before the word keeps /install from matching inside
                ' /uninstall; install is tried first, then uninstall, then stop.
                If Regex.IsMatch(Command(), "[-/]install\b", RegexOptions.IgnoreCase) Then
                    Try
                        Utilities.InstallService()
                    Catch oException As MaxServicesInstalledException
                        ' Only the limit on installed services is reported here; other install
                        ' failures reach the general handler.
                        Utilities.DisplayMessage(oException.Message, MessageBoxIcon.Error)
                    End Try
                    Return False
                ElseIf Regex.IsMatch(Command(), "[-/]uninstall\b", RegexOptions.IgnoreCase) Then
                    ' /all counts only when it follows /uninstall with nothing but whitespace
                    ' between them.
                    If Regex.IsMatch(Command(), "[-/]uninstall\s+[-/]all", RegexOptions.IgnoreCase) Then
                        Utilities.UninstallAllServices()
                    Else
                        Utilities.UninstallService()
                    End If
                    Return False
                ElseIf Regex.IsMatch(Command(), "[/-]stop\b", RegexOptions.IgnoreCase) Then
                    If Regex.IsMatch(Command(), "[-/]stop\s+[-/]all", RegexOptions.IgnoreCase) Then
                        Utilities.StopAllServices()
                    Else
                        Utilities.StopService()
                    End If
                    Return False
                End If

                If ApplicationState.Instance.Service Then
                    ' The service object exists before the command line is read; its constructor
                    ' already starts the service thread.
                    AppStateHolder.SetService(New OCRFullTextService(frmAscent))
                End If
                ' Reads /gui, /poll and /batch and shows the window unless running as a service.
                frmAscent.ProcessCommandLine()
                If Not Regex.IsMatch(Command(), "[-/]noboost\b", RegexOptions.IgnoreCase) Then
                    Utilities.BoostSecurity()
                End If
                If ApplicationState.Instance.Service Then
                    Utilities.CheckLicenseRequiredForService()
                End If
                frmAscent.Connect()

                ' A plain run reads the waiting batches once and ends.
                If Not Regex.IsMatch(Command(), "[-/]gui\b", RegexOptions.IgnoreCase) AndAlso Not ApplicationState.Instance.Service Then
                    ' A plain run works through the batches, closes the window and returns False,
                    ' so no message loop is entered.
                    frmAscent.ProcessBatches()
                    frmAscent.Close()
                    Return False
                End If
            Catch oError As CouldNotStartException
                ' A failed start only stops the service; nothing is logged here.
                StopThisService()
                Return False
            Catch oException As Exception
                ' Any other error is logged and shown, the window closed and the service stopped.
                ProcessUnhandledException(oException)
                If frmAscent IsNot Nothing Then
                    frmAscent.Close()
                End If
                StopThisService()
                Return False
            End Try
            Return True
        End Function

        Private Sub StopThisService()
            ' Nothing outside a service run, where SetService is never called.
            If AppStateHolder.GetService() IsNot Nothing Then
                AppStateHolder.GetService().Stop()
            End If
        End Sub

        Protected Overrides Function OnUnhandledException(ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) As Boolean
            ' Logs the error the same way as a failed start before the framework's default
            ' handling.
            ProcessUnhandledException(e.Exception)
            Return MyBase.OnUnhandledException(e)
        End Function

        Private Sub ProcessUnhandledException(ByVal ex As Exception)
            ' Action and service runs write to the event log, other runs to the application log;
            ' both then go to the capture log and to DisplayMessage.
            If Regex.IsMatch(Command(), "[/-](install|uninstall|stop|service)\b", RegexOptions.IgnoreCase) Then
                Utilities.LogToEvent(ex.Message)
            Else
                My.Application.Log.WriteException(ex, TraceEventType.Critical, String.Format("{0} was thrown {1}", ex.GetType, ex.StackTrace))
            End If
            Utilities.LogToCapture(System.Reflection.MethodBase.GetCurrentMethod.Name, KmMessage.Default, ex.Message)
            Utilities.DisplayMessage(ex.Message, MessageBoxIcon.Error)
        End Sub

        ''' <summary>
        ''' The module's log goes to its window's list and to its standard output.
        ''' </summary>
        Private Sub VerifyApplicationListeners()
            Dim oListLogTraceListener As New ListLogTraceListener("ListLogTraceListener")
            ' Information level by default; /v lowers it in OnStartup.
            oListLogTraceListener.Filter = New EventTypeFilter(SourceLevels.Information)
            My.Application.Log.TraceSource.Listeners.Add(oListLogTraceListener)
            Dim oMonitoringTraceListener As New MonitoringTraceListener("MonitoringTraceListener")
            oMonitoringTraceListener.Filter = New EventTypeFilter(SourceLevels.Information)
            My.Application.Log.TraceSource.Listeners.Add(oMonitoringTraceListener)
        End Sub

        Private Sub InitializeApplicationState()
            ApplicationState.Instance.ApplicationName = DorvolinResourceManager.ReplaceProductTokens("{ProductName} OCR Full Text")
            ApplicationState.Instance.AutoScrollLog = True
            ApplicationState.Instance.ProjectInstaller = New ProjectInstaller()

            ' Message boxes only for /install, /uninstall or /gui in an interactive, non-silent session.
            If Regex.IsMatch(Command(), "[/-](install|uninstall|gui)\b", RegexOptions.IgnoreCase) _
             AndAlso Environment.UserInteractive AndAlso Not ApplicationState.Instance.Silent Then
                ' Replaces Utilities.DisplayMessage with a message box titled with the application
                ' name.
                Utilities.DisplayMessage = _
                    Sub(ByVal message As String, ByVal icon As Windows.Forms.MessageBoxIcon)
                        Windows.Forms.MessageBox.Show(message, ApplicationState.Instance.ApplicationName, Windows.Forms.MessageBoxButtons.OK, icon)
                    End Sub
            End If
        End Sub

        <System.Diagnostics.DebuggerStepThrough()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            ' Several copies of the program may run at once.
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            ' Closing the window ends the program, also in /gui and service runs.
            Me.ShutDownStyle = Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <System.Diagnostics.DebuggerStepThrough()> _
        Protected Overrides Sub OnCreateMainForm()
            ' The default instance of frmAscent, the same form OnStartup already set up and
            ' connected.
            Me.MainForm = frmAscent
        End Sub

    End Class

End Namespace
