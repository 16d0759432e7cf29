Imports System.Runtime.InteropServices
Imports Galtarix.RENLETEC.Error
Imports Galtarix.RENLETEC.Configuration
Imports ACXMLAIP.LimitedResourceStrings
Imports Galtarix.UnattendedModules
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.ServiceProcess
Imports System.Text.RegularExpressions

Namespace My

    Partial Friend Class MyApplication

#Region "Private Members"

        ''' <summary>
        ''' An object representing the service so that it can be stopped.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_oService As AutoImportService

        ''' <summary>
        ''' The splash form.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_oSplashForm As Galtarix.AscentCapture.UserInterface.SplashForm

#End Region

#Region "Application Framework"

        ''' <summary>
        ''' This method is executed after the Startup but before the Startup Form is created
        ''' Override it to handle application startup (initialization, dealing with splash screens, login forms...).
        ''' </summary>
        ''' <param name="eventArgs">The event arguments.</param>
        ''' <returns>True if the startup of the application should continue, else false.</returns>
        ''' <remarks>Overrrides</remarks>
        Protected Overrides Function OnStartup(ByVal eventArgs As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) As Boolean
            'Make sure that we have at least one listener of each type within the application.
            VerifyApplicationListeners()
            'Initialize the ApplicationState class with values from the applciation configuration file.
            InitializeApplicationState()

            'Turn on tracing if the command-line parameter "/v" is used
            If Regex.IsMatch(Command(), "[/-]v\b", RegexOptions.IgnoreCase) Then
                ' Runs after VerifyApplicationListeners, so the listeners added there also lose
                ' their Information or Error filters and pass everything.
                For Each oTraceListener As TraceListener In Application.Log.TraceSource.Listeners
                    oTraceListener.Filter = New EventTypeFilter(SourceLevels.Verbose)
                Next
            End If

            ''STANDARD STARTUP CASE
            If Not MyBase.OnStartup(eventArgs) Then
                'If OnStartup() returned false then don't start the application.
                Return False
            Else
                Try
                    Dim oMatch As Match
                    'Check for instance commandline. This could specify which INI file to read.
                    oMatch = Regex.Match(Command(), "[-/]instance:(?<id>\d+)\b", RegexOptions.IgnoreCase)
                    If oMatch.Success Then
                        AscentInfo.InstanceID = Integer.Parse(oMatch.Groups("id").Value)
                    End If

                    'Check for polling time in seconds
                    oMatch = Regex.Match(Command(), "[-/]poll:(?<seconds>\d+)\b", RegexOptions.IgnoreCase)
                    If oMatch.Success Then
                        ' "/poll:30" sets a 30-second interval. The value is stored before
                        ' frmAscent.ProcessCommandLine runs.
                        frmAscent.CmdlnPollingInterval = Integer.Parse(oMatch.Groups("seconds").Value)
                    End If

                    'Check if the application needs to be installed as a service
                    Dim bInstall As Boolean = Regex.IsMatch(Command(), "[-/]install\b", RegexOptions.IgnoreCase)
                    'Check if the application needs to be uninstalled as a service
                    Dim bUninstall As Boolean = Regex.IsMatch(Command(), "[-/]uninstall\b", RegexOptions.IgnoreCase)
                    'Check if application services need to be stopped
                    Dim bStop As Boolean = Regex.IsMatch(Command(), "[/-]stop\b", RegexOptions.IgnoreCase)

                    'Beginning with Vista and Server 2008, an application must be running in "Administrator" mode
                    'in order to install, uninstall or stop a service.
                    If Regex.IsMatch(Command(), "[-/](install\b|uninstall\b|stop\b)", RegexOptions.IgnoreCase) Then
                        ' This check comes before any install, uninstall or stop work.
                        ' MessageBox.Show is called directly because DisplayMessage may be an
                        ' empty delegate at this point.
                        If Not User.IsInRole(BuiltInRole.Administrator) Then
                            MessageBox.Show(My.Resources.MustBeAdministrator, AppDomain.CurrentDomain.FriendlyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return False
                        End If
                    End If

                    ' If several switches are given, install wins over uninstall, and uninstall
                    ' wins over stop. Each branch returns False, so no main form is created.
                    If bInstall Then
                        ' Install the Windows Service.
                        Try
                            ' Only MaxServicesInstalledException is reported here. Any other
                            ' exception goes to the outer Catch.
                            Utilities.InstallService()
                        Catch oException As MaxServicesInstalledException
                            Utilities.DisplayMessage(oException.Message, MessageBoxIcon.Error)
                        End Try

                        Return False
                    ElseIf bUninstall Then
                        ' Uninstall the existing Windows Service.
                        If Regex.IsMatch(Command(), "[-/]uninstall\s+[-/]all", RegexOptions.IgnoreCase) Then
                            Utilities.UninstallAllServices()
                        Else
                            Utilities.UninstallService()
                        End If

                        Return False
                    ElseIf bStop Then
                        If Regex.IsMatch(Command(), "[-/]stop\s+[-/]all", RegexOptions.IgnoreCase) Then
                            Utilities.StopAllServices()
                        Else
                            Utilities.StopService()
                        End If

                        frmAscent.Dispose()
                        Return False
                    Else
                        ' Created before ProcessCommandLine and Connect, so a failure there can
                        ' still reach m_oService through StopThisService. The constructor already
                        ' starts the service dispatcher thread.
                        If ApplicationState.Instance.Service Then
                            'We need to create the service object when kicking off the application
                            m_oService = New AutoImportService(frmAscent)
                        End If

                        frmAscent.ProcessCommandLine()
                        ' Passing "/noboost" skips BoostSecurity.
                        If Not Regex.IsMatch(Command(), "[-/]noboost\b", RegexOptions.IgnoreCase) Then
                            Utilities.BoostSecurity()
                        End If

                        If ApplicationState.Instance.Service Then
                            ' The license check only applies in service mode and always happens
                            ' before Connect.
                            Utilities.CheckLicenseRequiredForService()
                        End If
                        frmAscent.Connect()


                        Dim bGui As Boolean
                        Dim bService As Boolean
                        'Check if the Gui has been requested.
                        bGui = Regex.IsMatch(Command(), "[-/]gui\b", RegexOptions.IgnoreCase)

                        'Check if the application is running as a service.
                        bService = ApplicationState.Instance.Service

                        ' This is one-shot mode, with no /gui and no service: process the batches
                        ' once, then return False so the framework never shows the main form and
                        ' the process exits.
                        If Not bGui AndAlso Not bService Then
                            frmAscent.ProcessBatches()
                            frmAscent.Dispose()
                            Return False
                        End If
                    End If
                Catch oError As CouldNotStartException
                    'The program was unable to successfully connect to AC and so must shut down.
                    StopThisService()
                    ' In non-service mode m_oService is Nothing and StopThisService does nothing.
                    Return False
                Catch oException As Exception
                    'Something unexpected happened during startup. Write to the Windows Event Log and stop the application.
                    If m_oSplashForm IsNot Nothing Then
                        ' The splash is closed here whatever the switches are.
                        ' ProcessUnhandledException closes it only outside install, uninstall,
                        ' stop and service runs.
                        m_oSplashForm.Close()
                    End If
                    ProcessUnhandledException(oException)
                    StopThisService()
                    Return False
                End Try

                ' True lets the framework create frmAscent as the main form. The application then
                ' lives until that form closes.
                Return True
            End If
        End Function

        Private Sub StopThisService()
            If Not m_oService Is Nothing Then
                m_oService.Stop()
            End If
        End Sub

        ''' <summary>
        ''' Handles the OnCreateSplashScreen event of the application object so that the GUI 
        ''' will not be displayed if a Service is being used.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub OnCreateSplashScreen()
            ''If the Environment is set to NonInteractive or the Service parameter has been
            ''supplied in the config file do not display the splash screen.
            If Environment.UserInteractive AndAlso Not ApplicationState.Instance.Service Then
                ''Else, if the /nologo switch has been supplied, do not perform default start up behavior.
                If Not Regex.IsMatch(Command(), "[-/](nologo\b|install\b|uninstall\b)", RegexOptions.IgnoreCase) Then
                    ' The splash is shown only when the session is interactive, not in service
                    ' mode, the /gui switch is present, and there is no /nologo, /install or
                    ' /uninstall switch.
                    If Regex.IsMatch(Command(), "[-/]gui\b", RegexOptions.IgnoreCase) Then
                        'Display the splash screen
                        m_oSplashForm = New Galtarix.AscentCapture.UserInterface.SplashForm()
                        m_oSplashForm.Show()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Handles unhandled exceptions for the application.
        ''' </summary>
        ''' <param name="e">The UnhandledExceptionEventArgs.</param>
        ''' <returns>False.  Will not stop the application.</returns>
        ''' <remarks></remarks>
        Protected Overrides Function OnUnhandledException(ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) _
            As Boolean

            ProcessUnhandledException(e.Exception)

            ' The base implementation decides whether the application keeps running.
            Return MyBase.OnUnhandledException(e)

        End Function

        ''' <summary>
        ''' Must be shared since it's called from ACXMLAIS where it's not an instance of My.Application
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub StopCurrentService()

            'Stop timer so that FileWatcher doesn't fire and Batches don't keep getting processed
            If Not My.Application.m_oService Is Nothing Then
                ' Reached through My.Application because this method is Shared. It does nothing
                ' when no service object was created.
                My.Application.m_oService.Stop()
            End If
        End Sub

        ''' <summary>
        ''' Handles exception thrown within this application.
        ''' </summary>
        ''' <param name="ex">The Exception.</param>
        ''' <remarks></remarks>
        Private Sub ProcessUnhandledException(ByVal ex As Exception)
            ' "service" is in this list but not in the startup switches. For these switches the
            ' message goes to the Windows event log instead of the application log. LogToCapture
            ' and DisplayMessage run in every case.
            If Regex.IsMatch(Command(), "[/-](install|uninstall|stop|service)\b", RegexOptions.IgnoreCase) Then
                Utilities.LogToEvent(ex.Message)
            Else
                My.Application.Log.WriteException(ex, TraceEventType.Critical, String.Format("{0} was thrown {1}", ex.GetType, ex.StackTrace))

                If m_oSplashForm IsNot Nothing Then
                    m_oSplashForm.Close()
                End If
            End If

            Utilities.LogToCapture(System.Reflection.MethodBase.GetCurrentMethod.Name, KmMessage.Default, ex.Message)
            Utilities.DisplayMessage(ex.Message, MessageBoxIcon.Error)
        End Sub

        ''' <summary>
        ''' Verify that the application has one TraceListener of each custom tracelistener type and create them if necessary.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub VerifyApplicationListeners()
            ''Check for the presence of listeners.
            Dim bListLogListener As Boolean = False
            Dim bLogTraceListener As Boolean = False
            Dim bMonitoringTraceListener As Boolean = False
            Dim oFileLogTraceListener As TraceListener = Nothing

            Dim oTraceListener As TraceListener

            ' Listeners already set up from the configuration file are detected so they are not
            ' added twice.
            For Each oTraceListener In My.Application.Log.TraceSource.Listeners
                If TypeOf oTraceListener Is ListLogTraceListener Then
                    bListLogListener = True
                ElseIf TypeOf oTraceListener Is ACXMLAIS.LogTraceListener Then
                    bLogTraceListener = True
                ElseIf TypeOf oTraceListener Is MonitoringTraceListener Then
                    bMonitoringTraceListener = True
                ElseIf TypeOf oTraceListener Is Logging.FileLogTraceListener Then
                    oFileLogTraceListener = oTraceListener
                End If
            Next

            'If this type doesn't exist, create it and add listeners.
            If Not bListLogListener Then
                Dim oListLogTraceListener As New ListLogTraceListener("ListLogTraceListener")
                ' The list log gets Information and above, while LogTraceListener below gets only
                ' Error.
                oListLogTraceListener.Filter = New EventTypeFilter(SourceLevels.Information)
                My.Application.Log.TraceSource.Listeners.Add(oListLogTraceListener)
            End If

            If Not bLogTraceListener Then
                Dim oLogTraceListener As New ACXMLAIS.LogTraceListener("LogTraceListener")
                oLogTraceListener.Filter = New EventTypeFilter(SourceLevels.Error)
                My.Application.Log.TraceSource.Listeners.Add(oLogTraceListener)
                ' The file log listener is removed only when LogTraceListener is added here. If
                ' the configuration already supplies LogTraceListener, the file listener stays.
                If oFileLogTraceListener IsNot Nothing Then
                    Application.Log.TraceSource.Listeners.Remove(oFileLogTraceListener)
                End If
            End If

            If Not bMonitoringTraceListener Then
                Dim oMonitoringTraceListener As New MonitoringTraceListener("MonitoringTraceListener")
                oMonitoringTraceListener.Filter = New EventTypeFilter(SourceLevels.Information)
                My.Application.Log.TraceSource.Listeners.Add(oMonitoringTraceListener)
            End If
        End Sub

        ''' <summary>
        ''' Onitialize the ApplicationState object from settings in the configuration file.
        ''' Can add handlers for ApplicationState changes.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitializeApplicationState()
            ApplicationState.Instance.ApplicationName = DorvolinResourceManager.ReplaceProductTokens("{ProductName} Import Connector - XML")
            ApplicationState.Instance.AutoScrollLog = My.Settings.AutoScroll

            'Use a project installer in .NET2008
            ApplicationState.Instance.ProjectInstaller = New ProjectInstaller()

            'DisplayMessage of Utilities needs to be assigned to an Anonymous method.
            'This is because the method is static and several classes have access to it. 
            'This anonymous function is needed to display MessageBoxes.
            If Regex.IsMatch(Command(), "[/-](install|uninstall)\b", RegexOptions.IgnoreCase) _
             OrElse Regex.IsMatch(Command(), "[-/]gui\b", RegexOptions.IgnoreCase) Then
                ' Message boxes appear only for /install, /uninstall or /gui in an interactive,
                ' non-silent session. Every other case gets an empty delegate, so callers can
                ' always invoke DisplayMessage without checking for Nothing.
                If Environment.UserInteractive AndAlso Not ApplicationState.Instance.Silent Then
                    Utilities.DisplayMessage = _
                    Sub(ByVal message As String, ByVal icon As Windows.Forms.MessageBoxIcon)
                        Windows.Forms.MessageBox.Show(message, DorvolinResourceManager.ReplaceProductTokens("{ProductName} Import Connector - XML"), Windows.Forms.MessageBoxButtons.OK, icon)
                    End Sub
                Else
                    Utilities.DisplayMessage = _
                    Sub(ByVal message As String, ByVal icon As Windows.Forms.MessageBoxIcon)

                    End Sub
                End If
            Else
                Utilities.DisplayMessage = _
                    Sub(ByVal message As String, ByVal icon As Windows.Forms.MessageBoxIcon)

                    End Sub

            End If

            'Handle the ApplicationState.PropertyChanged event.
            AddHandler ApplicationState.Instance.PropertyChanged, AddressOf OnApplicationStateChanged
        End Sub

        ''' <summary>
        ''' Handles the PropertyChanged event for the ApplicationState.
        ''' </summary>
        ''' <param name="sender">The sender object.</param>
        ''' <param name="eventArgs">The PropertyChangedEventHandler.</param>
        ''' <remarks></remarks>
        Private Sub OnApplicationStateChanged(ByVal sender As Object, ByVal eventArgs As System.ComponentModel.PropertyChangedEventArgs)
            'Handle the ApplicationState.PropertyChanged event.
            Dim sPropertyName As String = eventArgs.PropertyName
            ' Only AutoScrollLog is persisted. SaveMySettingsOnExit writes it when the application
            ' exits.
            Select Case sPropertyName
                Case "AutoScrollLog"
                    My.Settings.AutoScroll = ApplicationState.Instance.AutoScrollLog
            End Select
        End Sub


        <System.Diagnostics.DebuggerStepThrough()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            ' Several processes of this application can run at the same time.
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            ' Closing frmAscent ends the application, including service mode, where the form is
            ' the main form.
            Me.ShutDownStyle = Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        ''' <summary>
        ''' Sets the main form of the application.
        ''' </summary>
        ''' <remarks></remarks>
        <System.Diagnostics.DebuggerStepThrough()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = frmAscent
        End Sub

#End Region

    End Class


End Namespace
