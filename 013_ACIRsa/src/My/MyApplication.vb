' Customizes Visual Basic application framework startup for a program that runs as a Windows
' service, as an interactive desktop app, or as a one-shot install, uninstall or stop command.
' OnStartup reads switches from the command line and refuses to start on a central site. It runs
' maintenance commands and then cancels startup. Otherwise it either hands the main form to the
' service after a license check, or validates the user's profile rights and passes batch, window
' and message ids to the form. InitializeApplicationState must run first because every error path
' uses the DisplayMessage delegate it sets. After a successful start, a file watcher shuts the app
' or service down when a trigger file appears.
Imports System.Text.RegularExpressions
Imports Galtarix.RENLETEC.ACLicClnt
Imports KC=Galtarix.RENLETEC.Configuration.AscentInfo
Imports ACICLNT=Galtarix.ACIClient
Imports KU=Galtarix.UnattendedModules
Imports System.Runtime.InteropServices
Imports RSAResources = ACIRsa.My.Resources

Namespace My
Partial Class MyApplication
    ''' <summary>
    ''' Set only when OnStartup runs in service mode. StopThisService and the trigger-file handler
    ''' rely on it, and it stays Nothing in desktop and command-line runs.
    ''' </summary>
    Private Shared m_oService As ACIRsaService
    ''' <summary>
    ''' Watches KC.LocalPath for the creation of RSAShutD.txt. It raises no events until OnStartup
    ''' sets Path, Filter and EnableRaisingEvents at the end of a successful startup.
    ''' </summary>
    Private WithEvents m_shutdownTriggerWatcher As New System.IO.FileSystemWatcher()
    Const SHUT_DOWN_TRIGGER_FILE As String = "RSAShutD.txt"

    ''' <summary>
    ''' Created only for interactive, non-child runs and released in MyApplication_Shutdown, which
    ''' sets it back to Nothing so cleanup happens once.
    ''' </summary>
    Private Shared m_oProfile As PFCaptureCom.ProfileCapture
    Private Shared Function LoadLibraryEx(ByVal lpLibFileName As String, ByVal hFile As Integer, ByVal dwFlags As Integer) As Integer
        Return WindowMessaging.Kernel32.LoadLibraryEx(lpLibFileName, hFile, dwFlags)
    End Function
    ''' <summary>
    ''' Loads ScannerConfig.dll through the Kernel32 wrapper with no special flags when the class's
    ''' shared fields are initialized, before OnStartup runs. The module handle is kept as an
    ''' Integer.
    ''' </summary>
    Private Shared scannerConfig As Integer = LoadLibraryEx("ScannerConfig.dll", 0, 0)


    ''' <summary>
    ''' Hides the base property, so any assignment, including the False set in the constructor, is
    ''' replaced by a value computed from the command line.
    ''' </summary>
    Protected Shadows Property IsSingleInstance As Boolean
        Get
            Return MyBase.IsSingleInstance
        End Get
        Set(ByVal value As Boolean)
            Dim bIsBatchMode As Boolean = Regex.IsMatch([Command](), "[/-]b:?(?<batch>\d+)", RegexOptions.IgnoreCase)
            Dim bIsScriptCommand As Boolean = Regex.IsMatch([Command](), "[-/](install|uninstall|stop)\b", RegexOptions.IgnoreCase)
            ' Single-instance mode is on only for a plain interactive launch. For example, "/b:12"
            ' matches the batch pattern, so a batch run can start beside an already running copy.
            ' The assigned value itself is ignored.
            MyBase.IsSingleInstance = Not (KU.ApplicationState.Instance.Service Or bIsBatchMode Or bIsScriptCommand Or IsChildProcess)
        End Set
    End Property

    Protected Overrides Function OnStartup(ByVal eventArgs As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) As Boolean
        ' A False return cancels startup. Because Or does not short-circuit, IsCentralSite runs,
        ' and may log and warn, even when the base call has already returned False.
        If MyBase.OnStartup(eventArgs) = False Or IsCentralSite() = True Then
            Return False
        End If

        Try
            'Set application state and utility functions
            InitializeApplicationState()
            'Retrieve the Instance Id
            Dim oMatch As Match = Regex.Match([Command](), "[/-]instance:(?<id>\d+)", RegexOptions.IgnoreCase)
            ' With no /instance switch the group value is empty, so TryParse fails and InstanceID
            ' is set to 0.
            Integer.TryParse(oMatch.Groups("id").Value, KC.InstanceID)

            'Retrieve Batch, Window and Message Id to use in dialog.
            Dim nBatchId As Integer
            Dim nWindowHandle As Integer
            Dim nMessageId As Integer
            Dim bDoInstall, bDoStop, bDoUninstall As Boolean

            oMatch = Regex.Match([Command](), "[/-]b:?(?<batch>\d+)", RegexOptions.IgnoreCase)
            If oMatch.Success Then
                ' The pattern accepts forms such as "/b12" and "-b:12". A digit string too large
                ' for Integer makes Parse throw, which lands in the general catch below.
                nBatchId = Integer.Parse(oMatch.Groups("batch").Value)
            End If

            oMatch = Regex.Match([Command](), "[/-]w:?(?<window>\d+)", RegexOptions.IgnoreCase)
            If oMatch.Success Then
                nWindowHandle = Integer.Parse(oMatch.Groups("window").Value)
            End If

            oMatch = Regex.Match([Command](), "[/-]m:?(?<message>\d+)", RegexOptions.IgnoreCase)
            ' Unlike batch and window, a missing /m switch is handled by TryParse, which leaves
            ' nMessageId at 0.
            Integer.TryParse(oMatch.Groups("message").Value, nMessageId)

            oMatch = Regex.Match([Command](), "[/-]uninstall\b", RegexOptions.IgnoreCase)
            If oMatch.Success Then bDoUninstall = True

            oMatch = Regex.Match([Command](), "[/-]stop\b", RegexOptions.IgnoreCase)
            If oMatch.Success Then bDoStop = True

            oMatch = Regex.Match([Command](), "[/-]install(?: (?<serviceparams>.*))?", RegexOptions.IgnoreCase)
            ' The install pattern needs "install" directly after / or -, so "/uninstall" does not
            ' set this flag. Any text after a following space is captured but not used here.
            If oMatch.Success Then bDoInstall = True

            ' One administrator check guards all three maintenance commands. Non-administrators
            ' get a warning and startup is cancelled.
            If Regex.IsMatch([Command](), "[-/](install|uninstall|stop)\b", RegexOptions.IgnoreCase) Then
                If My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) = False Then
                    MessageBox.Show(RSAResources.Resources.MustBeAdministrator, System.AppDomain.CurrentDomain.FriendlyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            End If

            ' Install is handled first, then uninstall, then stop. Each is a one-shot action that
            ' returns False, so no form or service runs.
            If bDoInstall Then
                Try
                    KU.Utilities.InstallService()
                Catch ex As Exception
                    KU.Utilities.DisplayMessage(ex.Message, MessageBoxIcon.Error)
                End Try

                ' Dispose the main form since we don't need it.
                frmMain.Dispose()
                Return False
            End If

            If bDoUninstall Then
                ' "/uninstall /all" removes every service, while plain "/uninstall" removes only
                ' this one. The stop branch below follows the same rule with "/stop /all".
                If Regex.IsMatch([Command](), "[-/]uninstall\s+[-/]all", RegexOptions.IgnoreCase) Then
                    KU.Utilities.UninstallAllServices()
                Else
                    KU.Utilities.UninstallService()
                End If
                Return False
            End If

            If bDoStop Then
                If Regex.IsMatch([Command](), "[-/]stop\s+[-/]all", RegexOptions.IgnoreCase) Then
                    KU.Utilities.StopAllServices()
                Else
                    KU.Utilities.StopService()
                End If
                Return False
            End If

            ' In service mode the default frmMain instance is disposed, and the next frmMain
            ' reference gets a fresh default instance from My.Forms. That new instance is passed
            ' to the service constructor, which starts ServiceBase.Run on its own thread.
            If KU.ApplicationState.Instance.Service Then
                frmMain.Dispose()
                m_oService = New ACIRsaService(frmMain)
                ' A license failure is written to the event log only, with no message box, and the
                ' already running service is stopped.
                If Not CheckEnterpriseLicense(True, False) Then
                    m_oService.Stop()
                    Return False
                End If
            Else
                If Not IsChildProcess Then
                    m_oProfile = New PFCaptureCom.ProfileCapture
                    m_oProfile.InitProfileCapture()
                    ' Startup continues only if the current user validates and holds the
                    ' PTRightHideRSAWorkspace allocation right. Otherwise a message is shown and
                    ' the profile is logged out before startup is cancelled.
                    If m_oProfile.ValidateUser(True, "", "") AndAlso m_oProfile.HasRight(PFCaptureCom.TableType.PTUserAllocationRights, PFCaptureCom.ProfileRights.PTRightHideRSAWorkspace) Then
                        ' continue with startup
                    Else
                        MessageBox.Show(RSAResources.Resources.HideRSADialogMessage, RSAResources.Resources.HideRSADialogTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        MyApplication_Shutdown(Me, EventArgs.Empty)
                        Return False
                    End If
                    ' Batch, window and message ids reach the form only in this branch; child
                    ' processes and the service skip it.
                    frmMain.BatchId = nBatchId
                    frmMain.WindowHandle = nWindowHandle
                    frmMain.MessageNum = nMessageId
                End If
            End If

            'Last App exited and this App failed to shutdown, 
            'so possibly the trigger file is still there, so delete it.
            System.IO.File.Delete(IO.Path.Combine(KC.LocalPath, SHUT_DOWN_TRIGGER_FILE))
            ' Watching starts only after a stale trigger file has been deleted, so a file left by
            ' an earlier run cannot stop this one at once.
            m_shutdownTriggerWatcher.Path = KC.LocalPath
            m_shutdownTriggerWatcher.Filter = SHUT_DOWN_TRIGGER_FILE
            m_shutdownTriggerWatcher.EnableRaisingEvents = True
            Return True
        Catch ex As KU.CouldNotStartException
            ' This startup failure shows no message. It only stops the service, if there is one,
            ' and releases the profile.
            StopThisService()
            MyApplication_Shutdown(Me, EventArgs.Empty)
            Return False
        Catch ex As Exception
            ' Other errors are reported first, then get the same cleanup as above.
            ProcessUnhandledException(ex)
            StopThisService()
            MyApplication_Shutdown(Me, EventArgs.Empty)
            Return False
        End Try
    End Function

    Private Shared Sub StopThisService()
        ' Does nothing outside service mode, where m_oService is still Nothing.
        If m_oService IsNot Nothing Then
            m_oService.Stop()
        End If
    End Sub

    Private Shared Sub ProcessUnhandledException(ByVal ex As Exception)
        ' A cancelled login is not treated as an error, so nothing is logged or displayed.
        If TypeOf ex Is KU.LoginCancelledException Then
            Return
        End If
        Dim sDisplayMessage As String
        ' The user sees the inner exception's message when there is one, while the logs below
        ' record the outer exception's message.
        If ex.InnerException IsNot Nothing Then
            sDisplayMessage = ex.InnerException.Message
        Else
            sDisplayMessage = ex.Message
        End If

        Dim sCommand As String = [Command]()
        ' Maintenance and service runs log to the event log. Other runs write to the application
        ' file log only when a default file log writer exists.
        If Not String.IsNullOrEmpty(sCommand) _
            And Regex.IsMatch(sCommand, "[/-](install|uninstall|stop|service)\b", RegexOptions.IgnoreCase) Then
            KU.Utilities.LogToEvent(ex.Message)
        Else
            If My.Application.Log.DefaultFileLogWriter IsNot Nothing Then
                My.Application.Log.WriteException(ex, TraceEventType.Critical, String.Format("{0} was thrown {1}", ex.GetType(), ex.StackTrace))
            End If
        End If
        ' Each reported error also goes to LogToCapture, tagged with this method's name. The
        ' display that follows is a no-op in silent, service or non-interactive runs.
        KU.Utilities.LogToCapture(System.Reflection.MethodBase.GetCurrentMethod().Name, 0, ex.Message)
        KU.Utilities.DisplayMessage(sDisplayMessage, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Returns True only when InitWithName on the license client throws no LicClientException.
    ''' Other exception types propagate to the caller's catch.
    ''' </summary>
    Private Function CheckEnterpriseLicense(ByVal bLogToEventLog As Boolean, ByVal bShowMessageBox As Boolean) As Boolean
        'Perform a check of the Enterprise License. If invalid, notify the user via event log and message box.
        Dim oLicClient As New LicClientConnection
        Try
            oLicClient.InitWithName(frmMain.Text)
        Catch eLic As LicClientException
            If bLogToEventLog Then
                Dim oProjectInstaller As New ProjectInstaller
                Dim sServiceName As String = oProjectInstaller.ServiceInstaller.ServiceName
                Using log As New EventLog
                    ' The event source is named after the installer's service name and is created
                    ' in the Application log on first use. eLic.Error becomes the event ID.
                    If Not EventLog.SourceExists(sServiceName) Then
                        EventLog.CreateEventSource(sServiceName, "Application")
                    End If
                    log.Source = sServiceName
                    log.WriteEntry(eLic.Message, EventLogEntryType.Error, eLic.Error)
                End Using
            End If
            If bShowMessageBox Then
                DisplayMsg(eLic.Message, MsgBoxStyle.Critical, frmMain.Text)
            End If
            Return False
        Finally
            ' Runs on both the success path and the Return False path, so the license client is
            ' disposed either way.
            oLicClient.ClientDispose()
        End Try
        Return True
    End Function
    
    Public Shared Sub DisplayMsg(ByVal sMsg As String, ByVal vbStyle As MsgBoxStyle, ByVal sTitle As String)
        ' An empty or Nothing title falls back to the main form's caption.
        If String.IsNullOrEmpty(sTitle) Then sTitle = frmMain.Text
        If Environment.UserInteractive Then
            ' The box appears only in an interactive session without /s, /silent or /service on
            ' the command line.
            If Not Regex.IsMatch([Command](), "[/-](s|silent|service)\b", RegexOptions.IgnoreCase) Then
                MsgBox(sMsg, vbStyle, sTitle)
            End If
        End If
    End Sub

    Protected Overrides Function OnUnhandledException(ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) As Boolean
        ' The form logs the error only once its window handle exists; the base handler still runs
        ' in every case.
        If frmMain.IsHandleCreated Then
            frmMain.LogUnexpectedError(e.Exception)
        End If
        Return MyBase.OnUnhandledException(e)
    End Function

    Private Sub m_shutdownTriggerWatcher_Created(ByVal eventSender As Object, ByVal eventArgs As System.IO.FileSystemEventArgs) Handles m_shutdownTriggerWatcher.Created
        ' Turned off first so a second creation event cannot trigger another shutdown.
        m_shutdownTriggerWatcher.EnableRaisingEvents = False
        If KU.ApplicationState.Instance.Service Then
            m_oService.Stop()
        Else
            ' The event arrives on a watcher thread, so Application.Exit is marshalled to the
            ' form's thread when the form has a handle. In service mode the service is stopped
            ' instead.
            If frmMain.IsHandleCreated AndAlso frmMain.InvokeRequired Then
                frmMain.Invoke(New Action(AddressOf System.Windows.Forms.Application.Exit))
            Else
                System.Windows.Forms.Application.Exit()
            End If
        End If
    End Sub

    'Sets state specific information required by commonly used methods
    Private Sub InitializeApplicationState()
        KU.ApplicationState.Instance.ApplicationName = RSAResources.Resources.ApplicationName
        KU.ApplicationState.Instance.ProjectInstaller = New ProjectInstaller
        ' In an interactive, non-silent, non-service run DisplayMessage shows a message box.
        ' Otherwise it is replaced by an empty lambda so error paths stay quiet.
        If Environment.UserInteractive AndAlso
            (Not KU.ApplicationState.Instance.Silent AndAlso Not KU.ApplicationState.Instance.Service) Then
            KU.Utilities.DisplayMessage = Sub(message As String, icon As MessageBoxIcon) MessageBox.Show(message, RSAResources.Resources.ApplicationName, MessageBoxButtons.OK, icon)
        Else
            KU.Utilities.DisplayMessage = Sub(message As String, icon As MessageBoxIcon)
                                          End Sub
        End If
    End Sub

    'Used to run code when the application ends.
    Private Sub MyApplication_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
        ' The Nothing check and reset mean that repeated calls, both direct ones from OnStartup
        ' and the Shutdown event, do the work only once.
        If m_oProfile IsNot Nothing Then
            m_oProfile.Logout()
            m_oProfile.Dispose()
            m_oProfile = Nothing
        End If
    End Sub

    Private Function IsCentralSite() As Boolean
        Dim oConfig As Galtarix.ACConfiguration.IACConfig = New Galtarix.ACConfiguration.ACConfig
        oConfig.Initialize(Galtarix.RENLETEC.Configuration.AscentInfo.ServerPath, Galtarix.RENLETEC.Configuration.AscentInfo.LocalPath)
        Dim oRoot As New Galtarix.RENLETEC.Xml.DataElement
        Dim oRSAServerSettings As New Galtarix.RENLETEC.Xml.DataElement
        oRoot.SetXmlString(oConfig.Read())
        ' A Cache element under ACIServer in the configuration, read from the server and local
        ' paths, marks this machine as a central site.
        oRSAServerSettings = oRoot.FindChildElementByName("ACIServer/Cache")
        If oRSAServerSettings IsNot Nothing Then
            Dim oLog As New Galtarix.ACIClient.Logger()
            oLog.LogFilePath = Galtarix.RENLETEC.Configuration.AscentInfo.ServerPath + "\\Logs"
            ' The warning is logged under the server's Logs folder. It is also shown unless /s or
            ' /silent is given, even for an uninstall run.
            oLog.UserLogWriteString(absErrorRunRSAOnCentralSite, String.Format("{0} {1}.", RSAResources.Resources.WarningLogMessage, My.Computer.Name))

            If Not Regex.IsMatch([Command](), "[/-](s|silent)\b", RegexOptions.IgnoreCase) Then
                MessageBox.Show(RSAResources.Resources.WarningDialogText, RSAResources.Resources.WarningDialogTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            ' Uninstall is still allowed on a central site; any other launch is cancelled by
            ' returning True.
            If Regex.IsMatch([Command](), "[/-](uninstall)\b", RegexOptions.IgnoreCase) Then
                Return False
            Else
                Return True
            End If
        Else

            Return False
        End If

    End Function
End Class


Partial Class MyApplication
    Inherits Global.Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

    <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
    Public Sub New()
        MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
        ' Goes through the shadowing setter above, so the False is discarded and the command-line
        ' rule decides.
        Me.IsSingleInstance = False
        Me.EnableVisualStyles = True
        Me.SaveMySettingsOnExit = True
        ' The application ends when frmMain closes, which Application.Exit from the trigger
        ' handler also brings about.
        Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
    End Sub

    <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
    Protected Overrides Sub OnCreateMainForm()
        ' Uses the default instance from My.Forms, which the service branch in OnStartup disposes
        ' and then reads again.
        Me.MainForm = Global.ACIRsa.frmMain
    End Sub
End Class
End Namespace
