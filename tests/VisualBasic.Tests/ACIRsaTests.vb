Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports AcisCentralSite
Imports Galtarix.IKdoLib
Imports ServiceControlManager
Imports Xunit

''' <summary>
''' Runs the agent's executable under mono, or its classes in this process, against a fresh remote
''' site and a CentralSiteServer, then checks both databases, the worker processes seen under /proc,
''' the service manager and the desktop.
''' </summary>
Public Class ACIRsaTests
    ''' <summary>
    ''' Central batches whose ForSite holds this GUID are meant for the remote site; the workflow
    ''' tests read the same value back as the site's own GUID.
    ''' </summary>
    Private Const RemoteSiteGuid As String = "{6B1D7E52-0C4A-4F7B-9D1E-3A2F5C8B9E01}"
    ''' <summary>
    ''' The service is registered under this name, and the controller, the registry check and the
    ''' expected event log source all use it.
    ''' </summary>
    Private Const ServiceName As String = "ACIS Remote Synchronization Agent"

    ''' <summary>A central site on a free port with its own database, and the scratch remote site pointing at it.</summary>
    Private Shared Function StartCentralSite(Optional ByVal strUser As String = Nothing, Optional ByVal strPassword As String = Nothing) As CentralSiteServer
        ' Port 0 lets the system pick a free loopback port; the probe is stopped at once so the
        ' central site can bind the same number.
        Dim oProbe As New TcpListener(IPAddress.Loopback, 0)
        oProbe.Start()
        Dim nPort As Integer = CType(oProbe.LocalEndpoint, IPEndPoint).Port
        oProbe.Stop()
        Dim oServer As New CentralSiteServer(nPort, "acis", Guid.NewGuid(), "Central", strUser, strPassword)
        ' Each server gets its own database file in the temp folder, named by a fresh GUID in "N"
        ' form (32 hex digits, no dashes), so no test sees another's central rows.
        oServer.OpenSyncDatabase(Path.Combine(Path.GetTempPath(), "central-" & Guid.NewGuid().ToString("N") & ".db"))
        ' Makes the server the remote site's primary central site; its GUID goes in "B" form, with
        ' braces, like the other site GUIDs here.
        Remote("INSERT INTO AcisRCentralSite (SiteGUID, SiteURL, SiteName, PrimarySite) VALUES (@g, @u, 'Central', 1)", "g", oServer.SiteGuid.ToString("B"), "u", oServer.Url)
        Return oServer
    End Function

    ''' <summary>Runs SQL on the remote site's database; the first column of the first row comes back.</summary>
    Private Shared Function Remote(ByVal strSQL As String, ParamArray aoArgs() As Object) As Object
        ' A new connection per call, closed in Finally even when the SQL throws, so none outlives
        ' the call.
        Dim oDb As New KdoDatabaseClass
        oDb.Open()
        Try
            Dim oCmd As KdoCommand = oDb.GetNewCommand(strSQL, Galtarix.IKdoLib.CommandType.cmdText)
            ' aoArgs alternates names and values, so ("g", x, "u", y) binds g to x and u to y; it
            ' must hold an even count, since i + 1 is read for every name.
            For i As Integer = 0 To aoArgs.Length - 1 Step 2
                oCmd.AddParameter(CStr(aoArgs(i)), aoArgs(i + 1), 0)
            Next
            Dim oRs As KdoRecordset = oCmd.OpenRecordset()
            ' A result with no rows gives Nothing; the recordset is closed before the value is
            ' returned.
            Dim oValue As Object = If(oRs.EOF, Nothing, oRs.FieldValue(0))
            oRs.Close()
            Return oValue
        Finally
            oDb.Close()
        End Try
    End Function

    Private Shared Function Start(ByVal strArguments As String) As Process
        ' Starts mono directly rather than through a shell; the path of ACIRsa.exe in the
        ' repository's bin folder is quoted so that spaces in it survive.
        Dim oStart As New ProcessStartInfo("mono", """" & Path.Combine(TestSite.RepoRoot, "bin", "ACIRsa.exe") & """ " & strArguments) With {.UseShellExecute = False}
        Return Process.Start(oStart)
    End Function

    Private Shared Sub Run(ByVal strArguments As String)
        Using oProcess As Process = Start(strArguments)
            ' Fails the test if the run takes over 60 s; disposing the Process object does not end
            ' a process that is still running.
            Assert.True(oProcess.WaitForExit(60000))
        End Using
    End Sub

    ''' <summary>
    ''' Polls every 250 ms until the condition holds (True) or nSeconds have passed (False);
    ''' DoEvents keeps this thread's message loop going, so forms the test shows and its Windows
    ''' Forms timers keep working while it waits.
    ''' </summary>
    Private Shared Function WaitFor(ByVal oCondition As Func(Of Boolean), ByVal nSeconds As Integer) As Boolean
        Dim dtEnd As Date = Date.Now.AddSeconds(nSeconds)
        Do Until oCondition()
            If Date.Now > dtEnd Then Return False
            Threading.Thread.Sleep(250)
            Application.DoEvents()
        Loop
        Return True
    End Function

    ''' <summary>The running (not zombie) processes that nParentId started with -task: (the agent's workers).</summary>
    Private Shared Function Workers(ByVal nParentId As Integer) As List(Of Integer)
        Dim anWorkers As New List(Of Integer)
        ' Each numeric directory under /proc is a process ID; any other entry is skipped.
        For Each strDir As String In Directory.GetDirectories("/proc")
            Dim nId As Integer
            If Not Integer.TryParse(Path.GetFileName(strDir), nId) Then Continue For
            ' A process that ends between the listing and the read makes the read throw an
            ' IOException, and it is skipped.
            Try
                ' The split follows the last ")" because the command name inside the parentheses
                ' may hold spaces; after it the first field is the state and the second the parent
                ' PID, so "42 (mono) S 17 ..." gives {"S", "17", ...}.
                Dim astrStat() As String = File.ReadAllText(Path.Combine(strDir, "stat")).Split(")"c).Last().Trim().Split(" "c)
                ' cmdline separates arguments with NUL, so the match needs an argument beginning
                ' with -task: right after the executable; zombies (state Z) are left out because
                ' they have already ended.
                If astrStat(0) <> "Z" AndAlso astrStat(1) = nParentId.ToString() AndAlso File.ReadAllText(Path.Combine(strDir, "cmdline")).Contains("ACIRsa.exe" & ChrW(0) & "-task:") Then anWorkers.Add(nId)
            Catch ex As IOException
            End Try
        Next
        Return anWorkers
    End Function

    ''' <summary>Whether each of the processes has ended (gone, or a zombie).</summary>
    Private Shared Function Ended(ByVal anIds As List(Of Integer)) As Boolean
        ' True for an empty list; a process counts as ended when its stat file cannot be read or
        ' its state starts with Z.
        Return anIds.All(Function(nId)
                             Try
                                 Return File.ReadAllText("/proc/" & nId & "/stat").Split(")"c).Last().Trim().StartsWith("Z")
                             Catch ex As IOException
                                 Return True
                             End Try
                         End Function)
    End Function

    <Fact>
    Public Sub ScheduledSyncRunsThroughTheWorkersWhichEndWithTheMainProcess()
        TestSite.Create()
        Using oCentral As CentralSiteServer = StartCentralSite()
            ' A central batch of class 102 addressed to this remote site tests the download
            ' direction; batch 500 below tests the upload.
            oCentral.Scalar("INSERT INTO CBatch (BatchGUID, Name, BatchClassID, ForSite) VALUES ('{AAAAAAAA-0000-0000-0000-000000000001}', 'For remote', 102, @site)", "site", RemoteSiteGuid)
            oCentral.Scalar("UPDATE CAdmin SET Value = '60' WHERE Name = 'RSAPollingInterval'")
            Remote("INSERT INTO Batch (BatchID, Name, BatchClassID, BatchType, Recalled, CreationSiteID, SiteID) VALUES (500, 'Scanned here', 1, 0, 0, 1, 1)")
            ' The schedule the last admin synchronization left: every minute.
            Remote("INSERT INTO AcisRProperty (Name, Value) VALUES ('RSAPollingStart', '2020-01-01T00:00:00'), ('RSAPollingInterval', '60')")
            Dim anWorkers As List(Of Integer) = Nothing
            Using oAgent As Process = Start("")
                ' Both directions are done when central holds two such batches: the uploaded
                ' 'Scanned here' and the downloaded one, marked Downloaded = 1.
                Assert.True(WaitFor(Function() CInt(oCentral.Scalar("SELECT COUNT(*) FROM CBatch WHERE Name = 'Scanned here' OR Downloaded = 1")) = 2, 60))
                ' Read while the agent still runs, since the workers are found through their
                ' parent PID.
                anWorkers = Workers(oAgent.Id)
                Assert.Equal(2, anWorkers.Count)
                ' Kill ends only the main process; its workers stay, and the last assertion waits
                ' for them to end on their own.
                oAgent.Kill()
            End Using
            ' An uploaded batch is tagged in the remote site's BatchCustomStorage with its central
            ' GUID.
            Assert.NotNull(Remote("SELECT Value FROM BatchCustomStorage WHERE BatchID = 500 AND Name = 'AcisBatchGUID'"))
            Assert.Equal("102", CStr(Remote("SELECT BatchClassID FROM Batch WHERE Name = 'For remote'")))
            ' The download also creates class 102 on the remote site under the central site's name
            ' for it and records admin revision 1.
            Assert.Equal("Claims", Remote("SELECT Name FROM BatchClass WHERE BatchClassID = 102"))
            Assert.Equal("1", Remote("SELECT Value FROM AcisRProperty WHERE Name = 'ACISAdminRevision'"))
            ' Without the main process's window the workers end at their next check.
            Assert.True(WaitFor(Function() Ended(anWorkers), 60))
        End Using
    End Sub

    <Fact>
    Public Sub ButtonsAndMenuAskForCredentialsGetClassesSynchronizeAndShowTheStatus()
        Dim strSite As String = TestSite.Create()
        ' This central site requires user "rsa" and password "secret", so the agent's first
        ' request, made with no stored credentials, is refused.
        Using oCentral As CentralSiteServer = StartCentralSite("rsa", "secret")
            Remote("INSERT INTO AcisRProperty (Name, Value) VALUES ('RSAPollingStart', '2020-01-01T00:00:00'), ('RSAPollingInterval', '60')")
            oCentral.Scalar("INSERT INTO CBatchClass (BatchClassID, Name) VALUES (900, 'Receipts')")
            oCentral.Scalar("INSERT INTO CBatch (BatchGUID, Name, BatchClassID, ForSite) VALUES ('{AAAAAAAA-0000-0000-0000-000000000002}', 'Download me', 900, @site)", "site", RemoteSiteGuid)
            ' The My.Forms default instance runs inside the test process, so its workers are
            ' children of this process, as the final check assumes.
            Dim oForm As ACIRsa.frmMain = ACIRsa.My.MyProject.Forms.frmMain
            ' Given once only: after the first dialog is answered the list is emptied, so a later
            ' credentials dialog is closed, that is cancelled.
            Dim aoCredentials As New List(Of String) From {"rsa", "secret"}
            ' A Windows Forms timer ticks on this thread even inside a modal loop, so it can
            ' answer the dialogs that the PerformClick calls below open and would otherwise wait
            ' on.
            Dim oAnswer As New Timer() With {.Interval = 200}
            AddHandler oAnswer.Tick, Sub()
                                         ' ToList copies the open forms first, because clicking OK
                                         ' or closing a dialog changes Application.OpenForms
                                         ' during the loop.
                                         For Each oDialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.Modal).ToList()
                                             If TypeOf oDialog Is Galtarix.ACIClient.CredentialsForm AndAlso aoCredentials.Count > 0 Then
                                                 oDialog.Controls("txtUserName").Text = aoCredentials(0)
                                                 oDialog.Controls("txtPassword").Text = aoCredentials(1)
                                                 aoCredentials.Clear()
                                                 CType(oDialog.Controls("btnOK"), Button).PerformClick()
                                             Else
                                                 ' Any other modal dialog, such as a message, the
                                                 ' about box or help, is simply closed.
                                                 oDialog.Close()
                                             End If
                                         Next
                                     End Sub
            oAnswer.Start()
            Try
                oForm.Show()
                oForm.Show()
                ' The central site refuses the stored (no) credentials: the dialog asks, then the classes come.
                oForm.btnGetBatchClasses.PerformClick()
                Assert.Equal("Receipts", Remote("SELECT Name FROM BatchClass WHERE BatchClassID = 900"))
                Assert.Equal("rsa", Remote("SELECT UserID FROM AcisRCentralSite"))
                ' The other buttons are on once both workers have reported and the first scheduled sync ran.
                Assert.True(WaitFor(Function() oForm.btnCredentials.Enabled, 60))
                ' The assertion after this click reads the admin revision at once, with no
                ' waiting.
                oForm.btnSend.PerformClick()
                Assert.Equal("1", Remote("SELECT Value FROM AcisRProperty WHERE Name = 'ACISAdminRevision'"))
                oForm.btnDownloadBatches.PerformClick()
                ' The download is polled for, since it finishes only after the click returns.
                Assert.True(WaitFor(Function() Remote("SELECT Name FROM Batch WHERE BatchClassID = 900") IsNot Nothing, 60))
                ' Cancelled this time: nothing changes.
                oForm.btnCredentials.PerformClick()
                oForm.statusToolStripMenuItem.PerformClick()
                Assert.Contains("batch classes received from Central", oForm.txtStatus.Text)
                oForm.aboutToolStripMenuItem.PerformClick()
                oForm.cmdHelpRSA.PerformClick()
                oForm.btnHide.PerformClick()
                ' Hide only hides the window; the form stays alive and can be shown again.
                Assert.False(oForm.Visible)
                ' A double click on the tray icon reaches the window as the shell's callback message.
                WindowMessaging.User32.SendMessage(oForm.Handle, &H200, IntPtr.Zero, New IntPtr(&H203))
                Assert.True(oForm.Visible)
            Finally
                ' The timer is disposed before the form, so no tick runs against a disposed form.
                oAnswer.Dispose()
                oForm.Dispose()
            End Try
            ' Disposing the form must also end the workers it started under this process.
            Assert.True(WaitFor(Function() Workers(Process.GetCurrentProcess().Id).Count = 0, 60))
        End Using
    End Sub

    <Fact>
    Public Sub SendOneBatchOnRequestThenExit()
        TestSite.Create()
        Using oCentral As CentralSiteServer = StartCentralSite()
            Remote("INSERT INTO Batch (BatchID, Name, BatchClassID, BatchType, Recalled, CreationSiteID, SiteID) VALUES (77, 'Urgent', 1, 0, 0, 1, 1)")
            ' The central site reports the batch as not yet in twice: each later status check waits the interactive interval.
            Remote("INSERT INTO AcisRProperty (Name, Value) VALUES ('InteractivePollingInterval', '1')")
            ' Records the time of every status request that reaches central.
            Dim adtChecks As New List(Of Date)
            ' The server's own handler is kept so that the replacement can hand later requests to
            ' it.
            Dim oStatus As Func(Of HttpListenerContext, String) = oCentral.Operations("status")
            oCentral.Operations("status") = Function(oContext)
                                                adtChecks.Add(Date.Now)
                                                ' The first two checks get "1", meaning not yet in;
                                                ' from the third on the real handler answers, so a
                                                ' third check that finds the batch ends the polling
                                                ' at exactly 3.
                                                Return If(adtChecks.Count < 3, "1", oStatus(oContext))
                                            End Function
            ' The agent is asked to send batch 77 and must exit by itself once it has.
            Using oAgent As Process = Start("/b:77")
                Assert.True(oAgent.WaitForExit(60000))
            End Using
            Dim strGuid As String = CStr(Remote("SELECT Value FROM BatchCustomStorage WHERE BatchID = 77 AND Name = 'AcisBatchGUID'"))
            Assert.Equal("Urgent", oCentral.Scalar("SELECT Name FROM CBatch WHERE BatchGUID = @g", "g", strGuid))
            Assert.Equal(3, adtChecks.Count)
            ' The gap between the second and third checks must be at least the 1 s
            ' InteractivePollingInterval set above.
            Assert.True((adtChecks(2) - adtChecks(1)).TotalSeconds >= 1)
        End Using
    End Sub

    <Fact>
    Public Sub AnUploadWithoutCredentialsEndsAndFreesTheNextTransfer()
        TestSite.Create()
        Using oCentral As CentralSiteServer = StartCentralSite("rsa", "secret")
            Remote("INSERT INTO Batch (BatchID, Name, BatchClassID, BatchType, Recalled, CreationSiteID, SiteID) VALUES (78, 'Refused', 1, 0, 0, 1, 1)")
            Using oConnect As New ACIRsa.ServerConnect()
                ' The upload worker asks for no credentials: the refused upload counts as done.
                Assert.True(Threading.Tasks.Task.Run(AddressOf oConnect.UploadBatch).Wait(60000))
                ' The flag must be back to False, so the next transfer can start.
                Assert.False(oConnect.IsTranferring)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub InstallStopAndUninstallGoThroughTheServiceManager()
        TestSite.Create()
        ' Starts with no service installed, whatever an earlier test left behind.
        Run("/uninstall /all")
        Run("/install")
        Using oService As New ServiceControlManager.ServiceController(ServiceName)
            ' The registered command line is the quoted executable path followed by /SERVICE.
            Assert.EndsWith("ACIRsa.exe"" /SERVICE", oService.ImagePath)
        End Using
        Run("/stop")
        Run("/uninstall")
        Assert.False(ServiceRegistry.IsInstalled(ServiceName))
    End Sub

    <Fact>
    Public Sub TheServiceStopsAtTheLicenceRefusalAndItsProcessEnds()
        TestSite.Create()
        ' A fresh folder for mono's local event log; the entries checked at the end are read from
        ' it.
        Dim strEventLog As String = Path.Combine(Path.GetTempPath(), "eventlog-" & Guid.NewGuid().ToString("N"))
        Run("/uninstall /all")
        Run("/install")
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & strEventLog)
        Try
            Using oService As New ServiceControlManager.ServiceController(ServiceName)
                oService.Start()
                oService.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(60))
            End Using
        Finally
            ' Reset in Finally so that later runs do not log into this folder.
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", Nothing)
            Run("/uninstall")
        End Try
        ' Joins every .log file in the folder and its subfolders, so the check doesn't depend on
        ' how entries are split across files.
        Dim strEntries As String = String.Join("", Directory.GetFiles(strEventLog, "*.log", SearchOption.AllDirectories).Select(AddressOf File.ReadAllText))
        Assert.Contains("Source: " & ServiceName, strEntries)
        Assert.Contains("The licence server holds no licence for ACIS Remote Synchronization Agent", strEntries)
    End Sub

    <Fact>
    Public Sub TheShutdownFileAndTheTrayMenuEndTheAgentBesideASystemTray()
        Dim strSite As String = TestSite.Create()
        ' A system tray program docks the agent's icon in a 64x64 tray at the top-left corner of
        ' the screen.
        Using oCentral As CentralSiteServer = StartCentralSite(), oTray As Process = Process.Start("wmsystemtray", "--non-wmaker -geometry 64x64+0+0")
            Try
                ' First way to close the agent: the shutdown file in the site's Local folder.
                RunUntilClosed(Sub() File.WriteAllText(Path.Combine(strSite, "Local", "RSAShutD.txt"), ""))
                RunUntilClosed(Sub()
                                   ' A right click on the icon (docked at 8,4 in the tray), Close (the menu's first item), Yes.
                                   UserInput(20, 16, 3)
                                   UserInput(100, 26, 1)
                                   ' Return at the screen's centre, where the confirmation dialog
                                   ' is expected, answers Yes.
                                   UserInput(Screen.PrimaryScreen.Bounds.Width \ 2, Screen.PrimaryScreen.Bounds.Height \ 2, 0)
                               End Sub)
            Finally
                ' Killed in Finally, so the tray never outlives the test.
                oTray.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>Starts the agent, closes it with oClose once it runs, and sees it end with 0, its workers too, and no crash dump.</summary>
    Private Shared Sub RunUntilClosed(ByVal oClose As Action)
        ' Crash dumps written before this moment belong to earlier runs and are ignored.
        Dim dtStart As Date = Date.Now
        Dim anWorkers As List(Of Integer)
        Using oAgent As Process = Start("")
            ' Running once its window has started the workers and they have built theirs (each then opens its messaging port).
            Assert.True(WaitFor(Function() Workers(oAgent.Id).Count = 2, 60))
            anWorkers = Workers(oAgent.Id)
            ' One port file per worker, named by its PID, under the temp folder and a subfolder
            ' named after DISPLAY with ':' as '_', so ":99" gives "_99".
            Dim strPorts As String = Path.Combine(Path.GetTempPath(), "galtarix-windows", Environment.GetEnvironmentVariable("DISPLAY").Replace(":"c, "_"c))
            Assert.True(WaitFor(Function() anWorkers.All(Function(nId) File.Exists(Path.Combine(strPorts, nId.ToString()))), 60))
            Threading.Thread.Sleep(1000)
            oClose()
            Assert.True(oAgent.WaitForExit(30000))
            ' Exit code 0 means the agent closed normally rather than failing.
            Assert.Equal(0, oAgent.ExitCode)
        End Using
        Assert.True(WaitFor(Function() Ended(anWorkers), 60))
        ' Crash dump files are looked for in the current directory, and only those written since
        ' dtStart count.
        Assert.Empty(Directory.GetFiles(Environment.CurrentDirectory, "mono_crash.*").Where(Function(f) File.GetLastWriteTime(f) >= dtStart))
    End Sub

    ''' <summary>
    ''' These X calls go straight to the display; XOpenDisplay with a null name uses the DISPLAY
    ''' environment variable.
    ''' </summary>
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal pName As IntPtr) As IntPtr
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal pDisplay As IntPtr) As Integer
    Private Declare Function XDefaultRootWindow Lib "libX11.so.6" (ByVal pDisplay As IntPtr) As IntPtr
    Private Declare Function XQueryPointer Lib "libX11.so.6" (ByVal pDisplay As IntPtr, ByVal nWindow As IntPtr, ByRef nRoot As IntPtr, ByRef nChild As IntPtr,
        ByRef nRootX As Integer, ByRef nRootY As Integer, ByRef nX As Integer, ByRef nY As Integer, ByRef nMask As UInteger) As Boolean
    Private Declare Function XKeysymToKeycode Lib "libX11.so.6" (ByVal pDisplay As IntPtr, ByVal nKeysym As IntPtr) As Byte
    Private Declare Function XTestFakeMotionEvent Lib "libXtst.so.6" (ByVal pDisplay As IntPtr, ByVal nScreen As Integer, ByVal nX As Integer, ByVal nY As Integer, ByVal nDelay As IntPtr) As Integer
    Private Declare Function XTestFakeButtonEvent Lib "libXtst.so.6" (ByVal pDisplay As IntPtr, ByVal nButton As Integer, ByVal bPress As Boolean, ByVal nDelay As IntPtr) As Integer
    Private Declare Function XTestFakeKeyEvent Lib "libXtst.so.6" (ByVal pDisplay As IntPtr, ByVal nKeycode As Integer, ByVal bPress As Boolean, ByVal nDelay As IntPtr) As Integer

    ''' <summary>
    ''' A user's click (nButton 1 left, 3 right) or Return (nButton 0) at x, y of the display once a window shows there; it
    ''' returns once what the input opens or closes shows there.
    ''' </summary>
    Private Shared Sub UserInput(ByVal x As Integer, ByVal y As Integer, ByVal nButton As Integer)
        ' A connection of its own to the display, closed before the method returns.
        Dim pDisplay As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim nRoot, nChild As IntPtr, n As Integer, nMask As UInteger
        Dim oWindow As Func(Of IntPtr) = Function()
                                             ' nChild is the top-level window under the pointer,
                                             ' zero over the bare root; the other outputs go to
                                             ' scratch variables and are ignored.
                                             XQueryPointer(pDisplay, XDefaultRootWindow(pDisplay), nRoot, nChild, n, n, n, n, nMask)
                                             Return nChild
                                         End Function
        ' XTest's screen -1 means the pointer's current screen, and a zero delay sends the motion
        ' at once.
        XTestFakeMotionEvent(pDisplay, -1, x, y, IntPtr.Zero)
        Assert.True(WaitFor(Function() oWindow() <> IntPtr.Zero, 30), String.Format("No window at {0},{1}", x, y))
        Dim nWindow As IntPtr = oWindow()
        ' Turned into this display's keycode; it is used only when nButton is 0.
        Dim nKey As Integer = XKeysymToKeycode(pDisplay, New IntPtr(&HFF0D))
        ' A press, then a release, makes one click or one keystroke.
        For Each bPress As Boolean In {True, False}
            If nButton = 0 Then XTestFakeKeyEvent(pDisplay, nKey, bPress, IntPtr.Zero) Else XTestFakeButtonEvent(pDisplay, nButton, bPress, IntPtr.Zero)
        Next
        ' Returns once the window under the pointer has changed: a right click opens the menu,
        ' Close opens the dialog, Return removes it.
        Assert.True(WaitFor(Function() oWindow() <> nWindow, 30), String.Format("Nothing changed at {0},{1}", x, y))
        XCloseDisplay(pDisplay)
    End Sub

    <Fact>
    Public Sub OnACentralSiteItRefusesToStart()
        Dim strSite As String = TestSite.Create()
        Dim strConfig As String = Path.Combine(strSite, "Config", "ACConfig.xml")
        ' Adding an ACIServer element to the site configuration makes the site a central site,
        ' where the agent must refuse to start.
        File.WriteAllText(strConfig, File.ReadAllText(strConfig).Replace("</ACConfig>", "<ACIServer><Cache /></ACIServer></ACConfig>"))
        Using oAgent As Process = Start("/s")
            Assert.True(oAgent.WaitForExit(60000))
        End Using
        ' The refusal is logged with number 20003 in the site's RSALog.txt.
        Assert.Contains(" 20003 ACIS Remote Synchronization Agent cannot be closed.", File.ReadAllText(Path.Combine(strSite, "Logs", "RSALog.txt")))
    End Sub

    <Fact>
    Public Sub WithoutTheHideRsaWorkspaceRightTheLoginRefusesToStart()
        TestSite.Create()
        ' Turns on user profiles so that startup asks for a login; the 'clerk' profile has no
        ' rights yet.
        Remote("UPDATE ProfileSetting SET Value = '1' WHERE Name = 'EnableUserProfiles'")
        Remote("INSERT INTO Profile (ProfilePrimaryKey, IsGroup, UserID, Name) VALUES (10, 0, 'clerk', 'Clerk')")
        Dim astrShown As New List(Of String)
        Dim oAnswer As New Timer() With {.Interval = 200}
        AddHandler oAnswer.Tick, Sub()
                                     For Each oDialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.Modal).ToList()
                                         astrShown.Add(oDialog.Text)
                                         ' The login dialog is found by its Name and answered as
                                         ' 'clerk' with no password.
                                         If oDialog.Name = "LoginForm" Then
                                             oDialog.Controls("txtUserID").Text = "clerk"
                                             CType(oDialog.Controls("btnOK"), Button).PerformClick()
                                         Else
                                             oDialog.Close()
                                         End If
                                     Next
                                 End Sub
        oAnswer.Start()
        Try
            ' OnStartup returning False means startup was refused.
            Assert.False(New AgentStartup().Start())
            ' The last modal dialog seen before the refusal must carry this title.
            Assert.Equal("Insecure mode enabled", astrShown.Last())
            ' Gives profile 10 the right the test name refers to, after which the same startup is
            ' accepted.
            Remote("INSERT INTO ProfileRight (ProfilePrimaryKey, TableType, RightID) VALUES (10, 4, '1')")
            Assert.True(New AgentStartup().Start())
        Finally
            oAnswer.Dispose()
        End Try
    End Sub

    ''' <summary>The agent's startup as the application framework runs it (no switches on the command line).</summary>
    Private Class AgentStartup
        Inherits ACIRsa.My.MyApplication

        Public Function Start() As Boolean
            ' OnStartup is Protected, so this subclass exposes it; the empty collection stands for
            ' a command line with no switches.
            Return OnStartup(New ApplicationServices.StartupEventArgs(New ObjectModel.ReadOnlyCollection(Of String)(New String() {})))
        End Function
    End Class
End Class
