/*
 * Finds the Windows services and interactive processes that run from a set of target executables
 * and libraries, or from a fixed list of service executables. It then stops them, sets services to
 * manual start, reports them as in use, or restarts them. InitializeFromCommandLineArgs only sets
 * flags and targets. DoWork does the work in this order: clear cached snapshots, restore the saved
 * service list, open the log, pick targets, FindProcesses, then either the in-use report or
 * StopProcesses with retry and rollback, then RestartServices. The shared ProcessInfoList is
 * written to an XML file after each change, so a later run can restore start types and restart
 * services.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.ServiceProcess;
using System.Diagnostics;
using System.Management;
using System.IO;
using Microsoft.Win32;
using System.Xml.Serialization;
using System.Xml;
using System.Threading;
using System.Security.Principal;
using System.Security.AccessControl;
using ServiceController = ServiceControlManager.ServiceController;

namespace KCRestartProcessManager
{
    /// <summary>
    /// One instance holds the option flags, the cached service and process snapshots, and the
    /// shared m_oProcesses list. FindProcesses and AddProcess fill that list, the stop and restart
    /// methods update its entries, and SaveProcessList writes it to disk.
    /// </summary>
    public class ProcessManager
    {
        /// <summary>
        /// These events are named in the Global namespace so a process in another session can open
        /// and set them. Whichever event is signalled first decides whether RestartServices
        /// restarts or cancels.
        /// </summary>
        private const string cm_strSetDelayRestartEventName = @"Global\GaltarixCaptureRestartUtilitySet";
        private const string cm_strCancelDelayRestartEventName = @"Global\GaltarixCaptureRestartUtilityCancel";
        /// <summary>
        /// Switch names are matched case-insensitively after InitializeFromCommandLineArgs strips
        /// one leading "/" or "-".
        /// </summary>
        private const string cm_STOPALL = "StopAll";
        private const string cm_STOP_SERVICES = "StopServices";
        private const string cm_STOP_INTERACTIVE = "StopInteractive";
        private const string cm_MANUAL = "Manual";
        private const string cm_RESTART = "Restart";
        private const string cm_DELAY_RESTART = "DelayRestart";
        private const string cm_SILENT = "Silent";
        private const string cm_DEPLOYMENT_STOP = "DeploymentStop";
        /// <summary>
        /// Target and ErrorLog are the only keyed switches. Their value follows a colon, either in
        /// the same argument or as the next argument.
        /// </summary>
        private const string cm_TARGET = "Target";
        private const string cm_RESTARTCAPSVC = "RestartCaptureService";
        private const string cm_STOPCAPSVC = "StopCaptureService";
        private const string cm_INUSE = "InUse";
        private const string cm_ERRORLOG = "ErrorLog";
        private const string cm_MANUAL_STOP_SERVICES = "MarkManualAndStopServices";

        /// <summary>
        /// These are the Windows service "Start" registry values for automatic, manual and
        /// disabled. ModifyServiceStartType writes no other value.
        /// </summary>
        private const int cm_AUTOMATIC_START = 2;
        private const int cm_MANUAL_START = 3;
        private const int cm_DISABLED_START = 4;

        /// <summary>
        /// Both files live under GetAppDataFolder. The log name gets a month suffix from
        /// GetLogFilePath.
        /// </summary>
        private const string cm_strSaveFileName = "KCRestart.xml";
        private const string cm_strLogFileName = "KCRestart";

        /// <summary>
        /// The service with this name is held back to be stopped after all the others, and
        /// RestartMainKCService starts it before the others.
        /// </summary>
        private const string cm_strKCServiceName = "Ascent Capture Service";
        /// <summary>
        /// RSAStopProcessed creates a file with this name in the registry LocalPath folder before
        /// it stops ACIRsa.exe.
        /// </summary>
        private const string cm_strRSAStopFile = "RSAShutD.txt";
        /// <summary>
        /// CreateEvent returns these registrations, each for a callback that runs at most once.
        /// </summary>
        private RegisteredWaitHandle m_oWaitSetDelayRestartHandle;
        private RegisteredWaitHandle m_oWaitCancelDelayRestartHandle;
        /// <summary>
        /// The event callbacks set these flags on a thread-pool thread, and RestartServices polls
        /// them on the calling thread.
        /// </summary>
        private bool m_bCancelDelayRestartSignaled = false;

        /// <summary>
        /// This list holds full file paths. They are compared case-insensitively with each
        /// process's main file name and with the paths of its loaded modules.
        /// </summary>
        private List<string> m_oTargetFiles = new List<string>();

        /// <summary>
        /// IsKnownService builds this map on first use. Only the keys (executable file names) are
        /// searched, and by substring.
        /// </summary>
        private SortedList<string, string> m_oKnownServices = null;

        /// <summary>
        /// The primary logger opens in DoWork. The secondary logger is opened by /ErrorLog and
        /// receives only the names of items that are in use or that fail on the second stop
        /// attempt.
        /// </summary>
        private Logger m_oLogger = new Logger();
        private Logger m_oSecondaryLogger = new Logger();
        private bool m_bEnableLogging = true;
        private string strErrorLogPath = string.Empty;

        /// <summary>
        /// Either delay-restart callback sets this to true to end the polling loop in
        /// RestartServices.
        /// </summary>
        private bool m_bWaitHandleSignaled = false;

        /// <summary>
        /// ResetWork replaces m_oProcesses at the start of every DoWork. GetProcessService and
        /// FindProcesses fill m_oServices and m_oSystemProcesses lazily, and ResetWork disposes
        /// them.
        /// </summary>
        private ProcessInfoList m_oProcesses = null;
        private ServiceController[] m_oServices = null;
        private Process[] m_oSystemProcesses = null;
        /// <summary>
        /// AddProcess uses this to keep the running tool out of its own process list.
        /// </summary>
        private Process m_oCurrentProcess;

        /// <summary>
        /// These operation flags come from the command line or the public properties. In
        /// deployment-stop mode CheckForNonServices overwrites the stop and manual flags.
        /// </summary>
        private bool m_bSetToManualStart = false;
        private bool m_bDoStopServices = false;
        private bool m_bDoStopInteractiveApps = false;
        private bool m_bDoRestartServices = false;
        private bool m_bDoDeploymentStop = false;
        private bool m_bConsoleLogging = false;

        private bool m_bDoStopCaptureService = false;
        private bool m_bDoRestartCaptureService = false;
        private bool m_bDoInUseCheck = false;
        private bool m_bDelayRestart = false;
        private bool m_bMarkManualAndStopServices = false;

        /// <summary>
        /// StopProcesses clears m_bAStopAttemptFailed at the start of each pass, and any failed
        /// stop sets it. Once a pass follows a failed one, m_bSecondStopAttempt stays true, so
        /// applications are killed and failures go to the secondary log.
        /// </summary>
        private bool m_bAStopAttemptFailed = false;
        private bool m_bSecondStopAttempt = false;

        /// <summary>
        /// Arguments that do not start with "/" or "-" are skipped, and unrecognised switches
        /// without a colon are ignored. For "/Target:C:\App", the first colon is at index 6, so the
        /// key is "Target" and the value is "C:\App". Later colons stay in the value. For
        /// "/Target:" followed by "C:\App", the value is taken from the next argument and the index
        /// moves past it, so it is not parsed again.
        /// </summary>
        public void InitializeFromCommandLineArgs(string[] args)
        {
            for (int nIndex = 0; nIndex < args.Length; nIndex++)
            {
                string strArg = args[nIndex];

                // Only one prefix character is removed, so "//Manual" becomes "/Manual" and
                // matches no switch.
                if (strArg.StartsWith("/") || strArg.StartsWith("-"))
                {
                    string strTrimmedArg = strArg.Substring(1);

                    if (string.Compare(strTrimmedArg, cm_STOP_SERVICES, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bDoStopServices = true;
                    }
                    else if (string.Compare(strTrimmedArg, cm_STOP_INTERACTIVE, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bDoStopInteractiveApps = true;
                    }
                    else if (string.Compare(strTrimmedArg, cm_STOPALL, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        // StopAll sets both stop flags, the same as passing StopServices and
                        // StopInteractive.
                        m_bDoStopServices = true;
                        m_bDoStopInteractiveApps = true;
                    }
                    else if (string.Compare(strTrimmedArg, cm_MANUAL, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bSetToManualStart = true;
                    }
                    else if (string.Compare(strTrimmedArg, cm_RESTART, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bDoRestartServices = true;
                    }
                    else if (string.Compare(strTrimmedArg, cm_DELAY_RESTART, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        // DelayRestart also turns on restart, because the delay only happens
                        // inside RestartServices.
                        m_bDoRestartServices = true;
                        m_bDelayRestart = true;
                    }
                    else if (string.Compare(strTrimmedArg, cm_SILENT, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        // The parser only ever clears console logging. It can be turned on only
                        // through EnableConsoleLogging.
                        m_bConsoleLogging = false;
                    }
                    else if (string.Compare(strTrimmedArg, cm_DEPLOYMENT_STOP, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bDoDeploymentStop = true;
                    }
                    else if (string.Compare(strTrimmedArg, cm_STOPCAPSVC, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bDoStopCaptureService = true;
                    }
                    else if (string.Compare(strTrimmedArg, cm_RESTARTCAPSVC, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bDoRestartCaptureService = true;
                    }
                    else if (string.Compare(strTrimmedArg, cm_INUSE, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bDoInUseCheck = true;
                    }
                    else if (string.Compare(strTrimmedArg, cm_MANUAL_STOP_SERVICES, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        // This switch also turns on service stopping, because
                        // StopProcessInfoService stops services only when m_bDoStopServices or
                        // m_bDoStopCaptureService is set.
                        m_bDoStopServices = true;
                        m_bMarkManualAndStopServices = true;
                    }
                    else
                    {
                        // Any other switch is treated as key:value. A switch with no colon gives
                        // -1 here and is dropped.
                        int nSeparatorIndex = strTrimmedArg.IndexOf(":");

                        // The separator must come after at least one character, so an argument
                        // such as "/:x" with an empty key is ignored.
                        if (nSeparatorIndex > 0)
                        {
                            string strValue = null;
                            string strKey = strTrimmedArg.Substring(0, nSeparatorIndex);

                            if (strTrimmedArg.Length > nSeparatorIndex + 1)
                            {
                                strValue = strTrimmedArg.Substring(nSeparatorIndex + 1);
                            }
                            else
                            {
                                // The next argument is taken as the value. If there is none,
                                // strValue stays null.
                                nIndex++;

                                if (nIndex < args.Length)
                                    strValue = args[nIndex];
                            }

                            if (string.Compare(strKey, cm_TARGET, StringComparison.OrdinalIgnoreCase) == 0)
                            {
                                // An empty or missing target is skipped, and AddTargetFileOrFolder
                                // skips paths that do not exist.
                                if (!string.IsNullOrEmpty(strValue))
                                {
                                    AddTargetFileOrFolder(strValue);
                                }
                            }
                            else if (string.Compare(strKey, cm_ERRORLOG, StringComparison.OrdinalIgnoreCase) == 0)
                            {
                                // The value goes straight to the logger. It is null when
                                // "/ErrorLog:" is the last argument.
                                m_oSecondaryLogger.EnableLogging(strValue, false, false);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns 0 on success. Returns 1 when anything is in use, when stopping still fails after
        /// the retry (which also triggers a rollback restart), or when an exception escapes. The
        /// loggers are closed in every case. ResetWork must run before RestoreProcessList, because
        /// the restore adds entries to the fresh list that ResetWork creates.
        /// </summary>
        public int DoWork()
        {
            int nRetVal = 0;

            try
            {
                ResetWork();

                // The in-use check skips the restore, so its report covers only what FindProcesses
                // finds now. SaveProcessList also does nothing in that mode.
                if (!m_bDoInUseCheck)
                {
                    RestoreProcessList();
                }

                if (EnableLogging)
                {
                    m_oLogger.EnableLogging(GetLogFilePath(), EnableConsoleLogging, true);
                }

                // DoAnyStopWork counts the in-use check as stop work, so targets and FindProcesses
                // run for it. A run that only restarts skips this block and acts on the restored
                // entries alone.
                if (DoAnyStopWork())
                {
                    // Default targets are used only when none were given: the ExePath folder from
                    // the registry and the Bin folder from GetVRSInstalledDirectory. Either may be
                    // empty, and empty ones are skipped.
                    if (m_oTargetFiles.Count == 0)
                    {
                        AddTargetFileOrFolder(GetDefaultTarget());
                        AddTargetFileOrFolder(GetVRSInstalledDirectory());
                    }

                    FindProcesses();

                    if (m_bDoInUseCheck)
                    {
                        nRetVal = 0;
                        int nInUse = 0;

                        // Services count as in use when they are not stopped, and applications
                        // when they are not stopped or their stop failed. For example, a running
                        // service, a stopped service and a running application give nInUse 2 and
                        // exit code 1.
                        if (m_oProcesses.Items.Count > 0)
                        {
                            m_oLogger.WriteLine("==========");

                            foreach (ProcessInfo oProcessInfo in m_oProcesses.Items)
                            {
                                try
                                {
                                    if (oProcessInfo.GetService() != null && oProcessInfo.IsService)
                                    {
                                        if (!oProcessInfo.ServiceStopped)
                                        {
                                            nInUse++;
                                            m_oSecondaryLogger.WriteLine(oProcessInfo.ServiceName);
                                        }
                                    }
                                    else
                                    {
                                        // An application is named by its main window title. The
                                        // process name is used when the title is empty or the
                                        // literal text "null".
                                        if (!oProcessInfo.ApplicationStopped || oProcessInfo.StopAttemptFailed)
                                        {
                                            nInUse++;
                                            Process oIntProc = oProcessInfo.GetProcess();
                                            string strName = oIntProc.MainWindowTitle;
                                            if (string.IsNullOrEmpty(strName) || strName == "null")
                                            {
                                                strName = oIntProc.ProcessName;
                                            }
                                            m_oSecondaryLogger.WriteLine(strName);
                                        }
                                    }
                                }
                                catch (Exception ex)
                                {
                                    // The item is counted before its name is looked up, so an item
                                    // whose process access throws here stays counted and only a
                                    // warning is logged.
                                    m_oSecondaryLogger.WriteLine("Warning: " + ex.Message);
                                }
                            }

                            m_oLogger.WriteLine("==========");
                        }

                        if (nInUse > 0)
                        {
                            nRetVal = 1;    //inuse exitcode
                            m_oLogger.WriteLine(string.Format(Properties.Resources.IDS_InUse, nInUse));
                        }
                    }
                    else
                    {
                        // CheckForNonServices must run before StopProcesses, because in
                        // deployment-stop mode it rewrites the flags that StopProcesses reads.
                        CheckForNonServices();

                        // The second pass runs only after a failure. StopProcesses then sets
                        // m_bSecondStopAttempt, so applications are killed instead of asked to
                        // close.
                        StopProcesses();

                        if (m_bAStopAttemptFailed)
                        {
                            StopProcesses();
                        }

                        // If both passes fail, restart is forced. RestartServices then puts back
                        // the modified start types and starts the services this run stopped, and
                        // the run exits with 1.
                        if (m_bAStopAttemptFailed)
                        {
                            nRetVal = 1;
                            m_oLogger.WriteLine(Properties.Resources.IDS_RollbackStarting);

                            m_bDoRestartServices = true;
                            RestartServices();
                        }
                    }
                }

                if (!m_bDoInUseCheck)
                {
                    if (m_bDoRestartServices || m_bDoRestartCaptureService)
                    {
                        // A failed stop has already done its rollback restart above, and nRetVal 1
                        // stops it from running a second time.
                        if (nRetVal == 0)
                        {
                            RestartServices();
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Any escaping exception, including one from the rollback, ends the run with exit
                // code 1.
                nRetVal = 1;
                m_oLogger.WriteLine(string.Format(Properties.Resources.IDS_Exception, e.ToString()));
            }
            finally
            {
                m_oLogger.WriteLine(string.Format(Properties.Resources.IDS_WorkCompleted, nRetVal));
                m_oLogger.CloseLogging();
                m_oSecondaryLogger.CloseLogging();
            }

            return nRetVal;
        }

        public void LogMessage(string strMsg)
        {
            m_oLogger.WriteLine(strMsg);
        }

        /// <summary>
        /// A folder adds its EXE, DLL and OCX files. A file is added once. A path that does not
        /// exist, or an empty one, adds nothing.
        /// </summary>
        public void AddTargetFileOrFolder(string strTargetPath)
        {
            if (!string.IsNullOrEmpty(strTargetPath))
            {
                if (Directory.Exists(strTargetPath))
                {
                    AddTargetFolder(strTargetPath);
                }
                else if (File.Exists(strTargetPath))
                {
                    AddTargetFile(strTargetPath);
                }
            }
        }

        /// <summary>
        /// Clearing the targets makes the next DoWork with stop work fall back to the default
        /// registry targets.
        /// </summary>
        public void ClearTargets()
        {
            m_oTargetFiles.Clear();
        }

        public bool SetServicesToManual
        {
            get { return m_bSetToManualStart; }
            set { m_bSetToManualStart = value; }
        }

        public bool DoStopServices
        {
            get { return m_bDoStopServices; }
            set { m_bDoStopServices = value; }
        }
        public bool DoStopInteractiveApps
        {
            get { return m_bDoStopInteractiveApps; }
            set { m_bDoStopInteractiveApps = value; }
        }

        public bool DoRestartServices
        {
            get { return m_bDoRestartServices; }
            set { m_bDoRestartServices = value; }
        }

        public bool DoDeploymentStop
        {
            get { return m_bDoDeploymentStop; }
            set { m_bDoDeploymentStop = value; }
        }

        public bool DoInUseCheck
        {
            get { return m_bDoInUseCheck; }
            set { m_bDoInUseCheck = value; }
        }

        public bool DoMarkManualandStop
        {
            get { return m_bMarkManualAndStopServices; }
            set { m_bMarkManualAndStopServices = value; }
        }

        public bool EnableLogging
        {
            get { return m_bEnableLogging; }
            set { m_bEnableLogging = value; }
        }

        public bool EnableConsoleLogging
        {
            get { return m_bConsoleLogging; }
            set { m_bConsoleLogging = value; }
        }

        public bool DoStopCaptureService
        {
            get { return m_bDoStopCaptureService; }
            set { m_bDoStopCaptureService = value; }
        }

        public bool DoRestartCaptureService
        {
            get { return m_bDoRestartCaptureService; }
            set { m_bDoRestartCaptureService = value; }
        }

        /// <summary>
        /// The setter ignores the value it is given, so assigning false also turns both stop flags
        /// on.
        /// </summary>
        private bool DoStopAll
        {
            set
            {
                m_bDoStopServices = true;
                m_bDoStopInteractiveApps = true;
            }
        }

        /// <summary>
        /// Works in two phases. First, stopped, paused or pending services whose executable path
        /// contains a known service file name are recorded as stopped services; targets are not
        /// checked for them. Second, each running process is added when its main file matches a
        /// target or a known service, or when any module it has loaded is a target. The list is
        /// saved at the end.
        /// </summary>
        private void FindProcesses()
        {
            string strModuleName = null;
            string strProcessFileName = null;

            //Iterate over all of the stopped or paused services
            //looking for a ProcFileName that matches any item in Files
            foreach (ServiceController serviceController in ServiceController.GetServices())
            {
                if (serviceController.Status == ServiceControllerStatus.Stopped ||
                    serviceController.Status == ServiceControllerStatus.StopPending ||
                    serviceController.Status == ServiceControllerStatus.Paused ||
                    serviceController.Status == ServiceControllerStatus.PausePending)
                {
                    // WMI is queried for the service's PathName, its full command line, because
                    // the service API used here does not provide it.
                    ManagementObject aService = new ManagementObject("Win32_Service.Name='" + serviceController.ServiceName + "'");
                    aService.Get();

                    string strPathName = aService.GetPropertyValue("PathName").ToString();

                    if (!string.IsNullOrEmpty(strPathName))
                    {
                        strPathName = strPathName.Trim();
                        string[] parts = null;

                        // A quoted path is split on quotes, and the first non-empty piece is the
                        // executable. For example, "\"C:\A B\x.exe\" -k" gives "C:\A B\x.exe".
                        if (strPathName.StartsWith("\""))
                        {
                            parts = strPathName.Split("\"".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                        }
                        else
                        {
                            // An unquoted path is cut just after the first ".exe", so
                            // "C:\Svc\ACSvc.exe /run" (".exe" at index 12) becomes the first 16
                            // characters, "C:\Svc\ACSvc.exe".
                            int nExeLoc = strPathName.IndexOf(".exe", StringComparison.OrdinalIgnoreCase);
                            if (nExeLoc + 4 == strPathName.Length)
                            {
                                parts = new string[] { strPathName };
                            }
                            else if (nExeLoc + 4 < strPathName.Length)
                            {
                                parts = new string[] { strPathName.Substring(0, nExeLoc + 4) };
                            }
                        }

                        if (parts != null && parts.Length > 0)
                        {
                            strProcessFileName = parts[0];

                            // Only stopped services that are known services are recorded, so a
                            // later restart can start them again.
                            if (IsKnownService(strProcessFileName))
                            {
                                AddStoppedService(serviceController, strProcessFileName);
                            }
                        }
                    }
                }
            }

            //Get the list of running processes
            if (m_oSystemProcesses == null)
            {
                // The snapshot is taken once per DoWork and reused, and ResetWork disposes it
                // before the next run.
                m_oSystemProcesses = Process.GetProcesses();
            }

            //Iterate over all of the running processes looking for a
            //ProcFileName item that matches any item in Files
            foreach (Process oProcess in m_oSystemProcesses)
            {
                strModuleName = null;
                strProcessFileName = null;

                try
                {
                    // Reading MainModule can fail for protected, 64/32-bit mismatched or exited
                    // processes. Those exceptions are swallowed, and the process is skipped
                    // because strModuleName stays null.
                    strModuleName = oProcess.MainModule.ModuleName;
                }
                catch (Exception ex)
                {
                    if (ex is InvalidOperationException || ex is SystemException || ex is System.ComponentModel.Win32Exception)
                    {
                    }
                    else
                        throw;
                }

                if (!string.IsNullOrEmpty(strModuleName))
                {
                    int nProcessMatchIndex = -1;

                    try
                    {
                        strProcessFileName = ProcessCommandLine.MainFileName(oProcess);
                    }
                    catch (Exception ex)
                    {
                        if (ex is InvalidOperationException || ex is SystemException || ex is System.ComponentModel.Win32Exception)
                        {
                        }
                        else
                            throw;
                    }

                    if (!string.IsNullOrEmpty(strProcessFileName))
                    {
                        // The match is exact on the full path, ignoring case only. A target stored
                        // with a different path form does not match.
                        nProcessMatchIndex = m_oTargetFiles.FindIndex(delegate(string s)
                                { return 0 == string.Compare(s, strProcessFileName, StringComparison.OrdinalIgnoreCase); });

                        if (nProcessMatchIndex >= 0)
                        {
                            AddProcess(oProcess);
                        }
                        else if (IsKnownService(strProcessFileName))
                        {
                            AddProcess(oProcess);
                            // An index of 0 marks the process as matched, so the module scan below
                            // is skipped.
                            nProcessMatchIndex = 0;
                        }
                    }

                    // The module scan catches processes that load a target DLL or OCX. The first
                    // matching module adds the process and ends the scan.
                    if (nProcessMatchIndex < 0)
                    {
                        ProcessModuleCollection oModules = null;
                        try
                        {
                            oModules = oProcess.Modules;
                        }
                        catch (Exception ex)
                        {
                            if (ex is InvalidOperationException || ex is SystemException || ex is System.ComponentModel.Win32Exception)
                            {
                            }
                            else
                                throw;
                        }
                        if (oModules != null)
                        {
                            foreach (ProcessModule oModule in oModules)
                            {
                                strModuleName = oModule.FileName;

                                if (!string.IsNullOrEmpty(strModuleName))
                                {
                                    nProcessMatchIndex = m_oTargetFiles.FindIndex(delegate(string s)
                                        { return 0 == string.Compare(s, strModuleName, StringComparison.OrdinalIgnoreCase); });

                                    if (nProcessMatchIndex >= 0)
                                    {
                                        AddProcess(oProcess);
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // The list is saved right after discovery, so the stop and restart state exists on
            // disk before anything is changed.
            SaveProcessList();
        } //FindProcesses()


        /// <summary>
        /// Stops the known services first, except the one named by cm_strKCServiceName. Then it
        /// handles every entry in list order, holding that service back until last. That service is
        /// stopped only if nothing else failed. Any exception marks the pass as failed, so DoWork
        /// retries or rolls back.
        /// </summary>
        private void StopProcesses()
        {
            try
            {

                // A pass that starts after a failed one is the second attempt, and that switch
                // stays set for the rest of the run.
                if (m_bAStopAttemptFailed)
                {
                    m_bSecondStopAttempt = true;
                }

                m_bAStopAttemptFailed = false;

                if (m_oProcesses != null)
                {
                    ProcessInfo oCapSvcProceInfo = null;

                    StopKnownServices();

                    foreach (ProcessInfo oProceInfo in m_oProcesses.Items)
                    {
                        // RSAStopProcessed returns true only when it handled ACIRsa.exe and
                        // stopped it. In every other case the entry goes through the normal stop
                        // path.
                        if (!RSAStopProcessed(oProceInfo))
                        {
                            if (oProceInfo.IsService && oProceInfo.GetService() != null)
                            {
                                // Only the first entry with that service name is held back. A
                                // later duplicate would be stopped in list order.
                                if (oCapSvcProceInfo == null && string.Compare(cm_strKCServiceName, oProceInfo.GetService().ServiceName, StringComparison.OrdinalIgnoreCase) == 0)
                                {
                                    //want to stop the capture service last
                                    oCapSvcProceInfo = oProceInfo;
                                }
                                else
                                {
                                    StopProcessInfoService(oProceInfo);
                                }
                            }
                            else if (m_bDoStopInteractiveApps)
                            {
                                StopInteractiveApplication(oProceInfo);
                            }
                        }
                        // The list is saved after every entry, so a crash partway through still
                        // leaves a record of which services were stopped or changed.
                        SaveProcessList();
                    }

                    // The held-back service is stopped only after a pass with no failures. The
                    // flag check here is wider than the one in StopProcessInfoService, which stops
                    // nothing unless a stop flag is set.
                    if (oCapSvcProceInfo != null && !m_bAStopAttemptFailed)
                    {
                        if (m_bDoStopCaptureService || m_bDoStopServices || m_bMarkManualAndStopServices)
                        {
                            StopProcessInfoService(oCapSvcProceInfo);
                            SaveProcessList();
                        }
                    }

                }
            }
            catch (Exception)
            {
                m_bAStopAttemptFailed = true;
            }
        }

        /// <summary>
        /// Returns true when the path contains any key as a substring, ignoring case. So
        /// "C:\x\ACSvc.exe" matches, and any name that contains "FP.exe", such as "XFP.exe", also
        /// matches. Null or empty input returns false.
        /// </summary>
        private bool IsKnownService(string strFileName)
        {
            if (string.IsNullOrEmpty(strFileName))
                return false;

            if (m_oKnownServices == null)
            {
                // The table is built once per instance. SortedList only orders the keys, and
                // lookup is a linear substring scan.
                m_oKnownServices = new SortedList<string, string>();

                m_oKnownServices.Add("ACSvc.exe", cm_strKCServiceName);
                m_oKnownServices.Add("ACXMLAI.exe", "Galtarix Capture XML Auto Import Service");
                m_oKnownServices.Add("FP.exe", "Galtarix Capture Recognition Server Service");
                m_oKnownServices.Add("DorvolinPdf.exe", "Galtarix Capture PDF Generator Service");
                m_oKnownServices.Add("Ocr.exe", "Galtarix Capture OCR Full Text Service");
                m_oKnownServices.Add("Release.exe", "Galtarix Capture Export Service");
                m_oKnownServices.Add("KCDeploymentService.exe", "Galtarix Capture Deployment Service");
                m_oKnownServices.Add("KFSService.exe", "KFS 3.x Service");
                m_oKnownServices.Add("Galtarix.KFS.Service.exe", "KFS 4.x Service");
                m_oKnownServices.Add("KPSGReports.exe", "Galtarix Capture Advanced Reports - Data Export");
                m_oKnownServices.Add("mailroomsvr.exe", "Galtarix Transformation Service");
            }

            foreach (KeyValuePair<string, string> oPair in m_oKnownServices)
            {
                if (strFileName.IndexOf(oPair.Key, StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Only entries that have a Process object are examined. Known services other than the
        /// held-back one are stopped here, before StopProcesses stops target matches. Known
        /// applications are closed only when interactive stopping is on.
        /// </summary>
        private void StopKnownServices()
        {
            foreach (ProcessInfo oProceInfo in m_oProcesses.Items)
            {
                string strProcessFileName = null;
                Process oProcess = oProceInfo.GetProcess();
                if (oProcess != null)
                {
                    try
                    {
                        strProcessFileName = ProcessCommandLine.MainFileName(oProcess);
                    }
                    catch (Exception ex)
                    {
                        if (ex is InvalidOperationException || ex is SystemException || ex is System.ComponentModel.Win32Exception)
                        {
                        }
                        else
                            throw;
                    }

                    if (!string.IsNullOrEmpty(strProcessFileName) && IsKnownService(strProcessFileName))
                    {
                        if (oProceInfo.IsService && oProceInfo.GetService() != null)
                        {
                            //the capture service is stopped last, by StopProcesses
                            if (string.Compare(cm_strKCServiceName, oProceInfo.GetService().ServiceName, StringComparison.OrdinalIgnoreCase) != 0)
                                StopProcessInfoService(oProceInfo);
                        }
                        else if (m_bDoStopInteractiveApps)
                        {
                            StopInteractiveApplication(oProceInfo);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Stopping and the manual start type are independent. Manual-only mode changes the start
        /// type without stopping, and the start type is changed even when the stop failed. The
        /// change is recorded so RestartService can write back ServiceStartType later.
        /// </summary>
        private void StopProcessInfoService(ProcessInfo oProcInfo)
        {
            ServiceController oService = oProcInfo.GetService();
            if (oService != null)
            {
                if (m_bDoStopServices || m_bDoStopCaptureService)
                {
                    if (StopService(oService))
                    {
                        oProcInfo.ServiceStopped = true;
                        m_oLogger.WriteLine(string.Format(Properties.Resources.IDS_StoppedService, oService.ServiceName));
                    }
                    else
                    {
                        // A failed stop marks both the entry and the whole pass. Only on the
                        // second attempt does the service name also go to the secondary log.
                        oProcInfo.StopAttemptFailed = true;
                        m_bAStopAttemptFailed = true;
                        m_oLogger.WriteLine(string.Format(Properties.Resources.IDS_StopServiceFailed, oService.ServiceName));
                        if (m_bSecondStopAttempt)
                        {
                            m_oSecondaryLogger.WriteLine(oService.ServiceName);
                        }
                    }
                }

                if (m_bSetToManualStart || m_bMarkManualAndStopServices)
                {
                    ModifyServiceStartType(oService, cm_MANUAL_START);
                    oProcInfo.ServiceStartTypeModified = true;
                    m_oLogger.WriteLine(string.Format(Properties.Resources.IDS_StartTypeToManual, oService.ServiceName));
                }
            }
        }

        /// <summary>
        /// On the first attempt the application is asked to close its main window; on the second
        /// attempt it is killed. Either way it gets 30 seconds to exit. Failures set the
        /// pass-failed flag, and exceptions of the listed kinds leave the entry's flags unchanged.
        /// </summary>
        private void StopInteractiveApplication(ProcessInfo oProcInfo)
        {
            if (m_bDoStopInteractiveApps && !oProcInfo.IsService)
            {
                Process oProcess = oProcInfo.GetProcess();

                try
                {
                    // A process that has already exited counts as stopped without any action.
                    if (oProcess.HasExited)
                    {
                        oProcInfo.ApplicationStopped = true;
                        m_oLogger.WriteLine(string.Format(Properties.Resources.IDS_ClosedWindow, oProcInfo.ProcessName));
                    }
                    else
                    {
                        IntPtr hWnd = oProcess.MainWindowHandle;

                        if (m_bSecondStopAttempt)
                        {
                            oProcess.Kill();
                        }
                        else
                        {
                            oProcess.CloseMainWindow();
                        }

                        // 30000 ms is the 30-second limit. A false result means the process is
                        // still running.
                        bool blRetVal = oProcess.WaitForExit(30000);

                        if (blRetVal)
                        {
                            oProcInfo.StopAttemptFailed = false;
                            oProcInfo.ApplicationStopped = true;
                            m_oLogger.WriteLine(string.Format(Properties.Resources.IDS_ClosedWindow, oProcInfo.ProcessName));
                        }
                        else
                        {
                            oProcInfo.StopAttemptFailed = true;
                            m_oLogger.WriteLine(string.Format(Properties.Resources.IDS_CloseWindowFailed, oProcInfo.ProcessName));
                            m_bAStopAttemptFailed = true;
                            // Only second-attempt failures are written to the secondary log, named
                            // by window title or else by process name.
                            if (m_bSecondStopAttempt)
                            {
                                Process oRetryProcess = oProcInfo.GetProcess();
                                string strName = oRetryProcess.MainWindowTitle;
                                if (string.IsNullOrEmpty(strName) || strName == "null")
                                {
                                    strName = oRetryProcess.ProcessName;
                                }
                                m_oSecondaryLogger.WriteLine(strName);
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    if (ex is InvalidOperationException || ex is SystemException || ex is System.ComponentModel.Win32Exception)
                    {
                    }
                    else
                        throw;
                }
            }
        }

        /// <summary>
        /// With DelayRestart, this blocks until another process sets one of the two named events,
        /// and the cancel event skips the restart entirely. The service named by
        /// cm_strKCServiceName starts first, then every service entry in the list. That service is
        /// passed again then, but StartService starts only stopped services.
        /// </summary>
        private void RestartServices()
        {
            bool bDoRestart = true;

            if (m_bDelayRestart)
            {
                m_bWaitHandleSignaled = false;
                m_bCancelDelayRestartSignaled = false;
                m_oWaitSetDelayRestartHandle = CreateEvent(cm_strSetDelayRestartEventName, WaitSetDelayRestartServices);
                m_oWaitCancelDelayRestartHandle = CreateEvent(cm_strCancelDelayRestartEventName, WaitCancelDelayRestartServices);

                // The loop polls every 100 ms with no timeout, so a delayed restart waits until
                // one of the events is set.
                while (!m_bWaitHandleSignaled)
                {
                    Thread.Sleep(100);
                }

                // When cancelled, the saved list stays on disk, so a later restart run can still
                // restore it.
                if (m_bCancelDelayRestartSignaled)
                {
                    bDoRestart = false;
                }
            }

            if (bDoRestart)
            {
                RestartMainKCService();

                if (m_bDoRestartServices)
                {
                    ServiceController oService;

                    foreach (ProcessInfo oProcInfo in m_oProcesses.Items)
                    {
                        if (oProcInfo.IsService)
                        {
                            oService = GetProcessService(oProcInfo, true);
                            RestartService(oProcInfo, oService);
                        }
                    }

                    // The saved list is archived only on a full restart. A capture-service-only
                    // restart keeps it for later.
                    RemoveSavedProcessList();
                }
            }
        }

        /// <summary>
        /// Everyone (the World SID) gets full control, so processes under other accounts or
        /// sessions can open and set the event. If an event with this name already exists, the
        /// existing one is opened. The -1 timeout waits forever, and executeOnlyOnce fires the
        /// callback once.
        /// </summary>
        private RegisteredWaitHandle CreateEvent(string strEventName, WaitOrTimerCallback oEventHandler)
        {
            SecurityIdentifier sid = new SecurityIdentifier(WellKnownSidType.WorldSid, null);
            EventWaitHandleAccessRule evRule = new EventWaitHandleAccessRule(sid, System.Security.AccessControl.EventWaitHandleRights.FullControl, System.Security.AccessControl.AccessControlType.Allow);
            EventWaitHandleSecurity evSecurity = new EventWaitHandleSecurity();
            evSecurity.AddAccessRule(evRule);

            bool bCreatedEvent = false;
            EventWaitHandle oEventWaitHandle = new EventWaitHandle(false, EventResetMode.AutoReset, strEventName, out bCreatedEvent, evSecurity);
            RegisteredWaitHandle oRegWait = ThreadPool.RegisterWaitForSingleObject(oEventWaitHandle, oEventHandler, null, -1, true);

            return oRegWait;
        }

        /// <summary>
        /// The set event ends the wait and allows the restart.
        /// </summary>
        private void WaitSetDelayRestartServices(Object oState, bool bTimedOut)
        {
            m_bCancelDelayRestartSignaled = false;
            m_bWaitHandleSignaled = true;
        }

        /// <summary>
        /// The cancel event ends the wait and suppresses the restart.
        /// </summary>
        private void WaitCancelDelayRestartServices(Object oState, bool bTimedOut)
        {
            m_bCancelDelayRestartSignaled = true;
            m_bWaitHandleSignaled = true;
        }

        /// <summary>
        /// Services are looked up by name, because restored entries have no process ID. Only the
        /// first entry named cm_strKCServiceName is restarted here.
        /// </summary>
        private void RestartMainKCService()
        {
            if (m_bDoRestartCaptureService || m_bDoRestartServices)
            {
                ServiceController oService;

                foreach (ProcessInfo oProcInfo in m_oProcesses.Items)
                {
                    if (oProcInfo.IsService)
                    {
                        oService = GetProcessService(oProcInfo, true);

                        if (oService != null)
                        {
                            if (string.Compare(cm_strKCServiceName, oService.ServiceName, StringComparison.OrdinalIgnoreCase) == 0)
                            {
                                RestartService(oProcInfo, oService);
                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The original start type is written back only if this tool changed it. The service is
        /// then started if it was recorded as stopped, or if its original start type was automatic.
        /// Entries recorded from services that were already stopped also have ServiceStopped true,
        /// so they are started too.
        /// </summary>
        private void RestartService(ProcessInfo oProcInfo, ServiceController oService)
        {
            if (oService != null)
            {
                if (oProcInfo.ServiceStartTypeModified)
                {
                    // GetServiceStartType stores 0 when the read failed, and
                    // ModifyServiceStartType ignores values other than 2, 3 and 4, so such an
                    // entry's registry value is left as it is.
                    ModifyServiceStartType(oService, oProcInfo.ServiceStartType);
                    m_oLogger.WriteLine(string.Format(Properties.Resources.IDS_RestoredStartType, oService.ServiceName));
                }

                // For example, an entry with ServiceStopped false, ServiceStartTypeModified true
                // and ServiceStartType 3 gets its start type restored but is not started.
                if (oProcInfo.ServiceStopped || (oProcInfo.ServiceStartTypeModified && oProcInfo.ServiceStartType == cm_AUTOMATIC_START))
                {
                    if (StartService(oService))
                    {
                        m_oLogger.WriteLine(string.Format(Properties.Resources.IDS_RestartedService, oService.ServiceName));
                    }
                }
            }
        }

        /// <summary>
        /// Only for ACIRsa.exe: creates the stop file in the registry LocalPath folder, then stops
        /// the entry. Returns true only if that stop succeeded. If LocalPath is missing or the file
        /// cannot be created, it returns false and StopProcesses stops the entry the usual way.
        /// </summary>
        private bool RSAStopProcessed(ProcessInfo oProcInfo)
        {
            bool bRetVal = false;

            if (string.Compare(oProcInfo.ProcessName, "ACIRsa.exe", StringComparison.OrdinalIgnoreCase) == 0)
            {
                string strRSAStopFilePath = GetRSAStopFilePath();

                if (!string.IsNullOrEmpty(strRSAStopFilePath))
                {
                    StreamWriter oWriteStream = null;

                    try
                    {
                        oWriteStream = File.CreateText(strRSAStopFilePath);
                    }
                    catch (Exception e)
                    {
                        m_oLogger.WriteLine(string.Format(Properties.Resources.IDS_Exception, e.ToString()));
                    }

                    if (oWriteStream != null)
                    {
                        // The stream is closed after the stop, leaving an empty stop file on disk.
                        using (oWriteStream)
                        {
                            if (oProcInfo.IsService)
                            {
                                StopProcessInfoService(oProcInfo);
                                bRetVal = oProcInfo.ServiceStopped;
                            }
                            else
                            {
                                StopInteractiveApplication(oProcInfo);
                                bRetVal = oProcInfo.ApplicationStopped;
                            }
                        }
                    }
                }
            }

            return bRetVal;
        }

        /// <summary>
        /// Overwrites the save file with the current list each time. The in-use check never writes
        /// it.
        /// </summary>
        private void SaveProcessList()
        {
            if (!m_bDoInUseCheck)
            {
                string strSaveFilePath = GetSaveFilePath();

                XmlSerializer xmlSerializer = new XmlSerializer(typeof(ProcessInfoList));

                using (Stream stream = new FileStream(strSaveFilePath, FileMode.Create))
                {
                    using (XmlTextWriter xtWriter = new XmlTextWriter(stream, new UTF8Encoding()))
                    {
                        xtWriter.Formatting = Formatting.Indented;
                        xmlSerializer.Serialize(xtWriter, m_oProcesses);
                        xtWriter.Close();
                    }
                }
            }
        }

        /// <summary>
        /// Adds the saved service entries that were stopped or had their start type changed to
        /// m_oProcesses, so a restart-only run can undo an earlier stop run. A missing file adds
        /// nothing.
        /// </summary>
        private void RestoreProcessList()
        {
            if (m_oProcesses == null)
            {
                m_oProcesses = new ProcessInfoList();
            }

            string strSaveFilePath = GetSaveFilePath();

            if (File.Exists(strSaveFilePath))
            {
                XmlSerializer xmlSerializer = new XmlSerializer(typeof(ProcessInfoList));
                ProcessInfoList oProcessInfoList = null;

                using (StreamReader reader = new StreamReader(strSaveFilePath, new UTF8Encoding()))
                {
                    oProcessInfoList = (ProcessInfoList)xmlSerializer.Deserialize(reader);
                }

                if (oProcessInfoList != null && oProcessInfoList.Items.Count > 0)
                {
                    foreach (ProcessInfo oProcInfo in oProcessInfoList.Items)
                    {
                        if (oProcInfo.IsService)
                        {
                            if (oProcInfo.ServiceStopped || oProcInfo.ServiceStartTypeModified)
                            {
                                m_oProcesses.Items.Add(oProcInfo);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// ChangeExtension turns "...\KCRestart.xml" into "...\KCRestart.SAV.xml". The copy
        /// overwrites any earlier archive, and deleting the original keeps the next run from
        /// restoring entries that were already handled.
        /// </summary>
        private void RemoveSavedProcessList()
        {
            string strSaveFilePath = GetSaveFilePath();

            if (File.Exists(strSaveFilePath))
            {
                string strNewFileExt = "SAV.xml";
                string strSavFilePath = Path.ChangeExtension(strSaveFilePath, strNewFileExt);

                File.Copy(strSaveFilePath, strSavFilePath, true);
                File.Delete(strSaveFilePath);
            }
        }

        /// <summary>
        /// Only the folder's top level is searched. Files are not checked for duplicates here;
        /// FindIndex needs only the first match.
        /// </summary>
        private void AddTargetFolder(string strTargetFolder)
        {
            if (Directory.Exists(strTargetFolder))
            {
                string[] arrayOCX = Directory.GetFiles(strTargetFolder, "*.OCX");
                string[] arrayDLL = Directory.GetFiles(strTargetFolder, "*.DLL");
                string[] arrayEXE = Directory.GetFiles(strTargetFolder, "*.EXE");

                if (arrayEXE != null)
                {
                    m_oTargetFiles.AddRange(arrayEXE);
                }
                if (arrayDLL != null)
                {
                    m_oTargetFiles.AddRange(arrayDLL);
                }
                if (arrayOCX != null)
                {
                    m_oTargetFiles.AddRange(arrayOCX);
                }
            }
        }

        /// <summary>
        /// The duplicate check is an exact, case-sensitive string comparison.
        /// </summary>
        private void AddTargetFile(string strTargetFile)
        {
            if (File.Exists(strTargetFile) && !m_oTargetFiles.Contains(strTargetFile))
            {
                m_oTargetFiles.Add(strTargetFile);
            }
        }

        /// <summary>
        /// By name is used for restored entries, which have no live process; by process ID is used
        /// for running processes and asks WMI for each service's ProcessID. Stopped services report
        /// ID 0, which the nPID &gt; 0 check excludes. Returns null when nothing matches.
        /// </summary>
        private ServiceController GetProcessService(ProcessInfo oProcInfo, bool bMatchByServiceName)
        {
            ServiceController oRetService = null;

            if (m_oServices == null)
            {
                m_oServices = ServiceController.GetServices();
            }

            foreach (ServiceController oSrvc in m_oServices)
            {
                if (bMatchByServiceName)
                {
                    if (0 == string.Compare(oSrvc.ServiceName, oProcInfo.ServiceName, StringComparison.OrdinalIgnoreCase))
                    {
                        oRetService = oSrvc;
                        break;
                    }
                }
                else
                {
                    ManagementObject aService = new ManagementObject("Win32_Service.Name='" + oSrvc.ServiceName + "'");
                    aService.Get();
                    uint nPID = (uint)aService["ProcessID"];

                    if (nPID > 0 && nPID == oProcInfo.ProcessID)
                    {
                        oRetService = oSrvc;
                        break;
                    }
                }
            }

            return oRetService;
        }

        /// <summary>
        /// Returns true when the service is already stopped, or stops within two minutes. Returns
        /// false when it cannot be stopped or the wait times out.
        /// </summary>
        private bool StopService(ServiceController oService)
        {
            bool bRetVal = false;

            if (oService != null)
            {
                oService.Refresh();

                if (oService.Status == ServiceControllerStatus.Stopped)
                {
                    bRetVal = true;
                }
                else if (oService.CanStop)
                {
                    oService.Stop();

                    try
                    {
                        oService.WaitForStatus(ServiceControllerStatus.Stopped, new TimeSpan(0, 2, 0));
                        bRetVal = true;
                    }
                    catch (System.ServiceProcess.TimeoutException)
                    {
                        m_oLogger.WriteLine(string.Format(Properties.Resources.IDS_ServiceStopTimeout, oService.ServiceName));
                    }
                }
            }

            return bRetVal;
        }

        /// <summary>
        /// Returns true as soon as Start is issued for a stopped service, even if the 30-second
        /// wait for Running times out. A service that is not stopped returns false.
        /// </summary>
        private bool StartService(ServiceController oService)
        {
            bool bRetVal = false;

            if (oService != null)
            {
                oService.Refresh();

                if (oService.Status == ServiceControllerStatus.Stopped)
                {
                    bRetVal = true;

                    oService.Start();

                    try
                    {
                        oService.WaitForStatus(ServiceControllerStatus.Running, new TimeSpan(0, 0, 30));
                    }
                    catch (System.ServiceProcess.TimeoutException)
                    {
                        m_oLogger.WriteLine(string.Format(Properties.Resources.IDS_ServiceStartTimeout, oService.ServiceName));
                    }
                }
            }

            return bRetVal;
        }

        /// <summary>
        /// Reads the "Start" value under HKLM\System\CurrentControlSet\Services\&lt;name&gt;. Any
        /// failure, such as a missing key or a non-integer value, gives 0.
        /// </summary>
        private int GetServiceStartType(ServiceController oService)
        {
            int nRetVal = 0;
            string strRegPath = @"System\CurrentControlSet\Services\" + oService.ServiceName;

            try
            {
                RegistryKey oRootRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strRegPath);
                nRetVal = (int)oRootRegKey.GetValue("Start");
            }
            catch (Exception)
            {
            }

            return nRetVal;
        }

        /// <summary>
        /// Needs write access to the service key. Exceptions are not caught, so they reach
        /// StopProcesses or DoWork.
        /// </summary>
        private void ModifyServiceStartType(ServiceController oService, int nStartType)
        {
            if (nStartType == cm_AUTOMATIC_START ||
                nStartType == cm_MANUAL_START ||
                nStartType == cm_DISABLED_START)
            {
                string strRegPath = @"System\CurrentControlSet\Services\" + oService.ServiceName;
                RegistryKey oRootRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strRegPath, true);

                oRootRegKey.SetValue("Start", nStartType);
            }
        }

        /// <summary>
        /// In deployment-stop mode, if any interactive application uses the targets, nothing is
        /// stopped and services are only set to manual. Otherwise services are stopped without
        /// changing their start type. Interactive applications are never stopped in this mode.
        /// </summary>
        private void CheckForNonServices()
        {
            if (m_bDoDeploymentStop)
            {
                bool bNonServiceFound = false;

                foreach (ProcessInfo oProcInfo in m_oProcesses.Items)
                {
                    if (!oProcInfo.IsService)
                    {
                        bNonServiceFound = true;
                        break;
                    }
                }

                if (bNonServiceFound)
                {
                    m_bSetToManualStart = true;
                    m_bDoStopServices = false;
                    m_bDoStopInteractiveApps = false;
                }
                else
                {
                    m_bDoStopServices = true;
                    m_bSetToManualStart = false;
                    m_bDoStopInteractiveApps = false;
                }
            }
        }

        /// <summary>
        /// Skips the tool's own process. Links the process to a service by process ID, then adds it
        /// unless it is a duplicate. A service entry is a duplicate when the process name (ignoring
        /// case) and the service name (with case) both match. A non-service entry is a duplicate
        /// when the process name and process ID both match.
        /// </summary>
        private void AddProcess(Process oProcess)
        {
            if (m_oCurrentProcess == null)
            {
                m_oCurrentProcess = Process.GetCurrentProcess();
            }

            if (m_oCurrentProcess.Id != oProcess.Id)
            {
                ProcessInfo oProcInfo = new ProcessInfo();
                oProcInfo.SetProcess(oProcess);
                // ProcessName holds only the file name part, for example "ACSvc.exe". Duplicate
                // checks and RSAStopProcessed compare against it.
                oProcInfo.ProcessName = Path.GetFileName(ProcessCommandLine.MainFileName(oProcess));
                ServiceController oService = GetProcessService(oProcInfo, false);
                oProcInfo.SetService(oService);
                if (oService != null)
                {
                    oProcInfo.ServiceStartType = GetServiceStartType(oService);
                    oProcInfo.ServiceStopped = oService.Status == ServiceControllerStatus.Stopped;
                }

                bool bAddProcInfo = true;

                foreach (ProcessInfo oProcInfoItem in m_oProcesses.Items)
                {
                    if (oService != null && oProcInfoItem.IsService)
                    {
                        if (0 == String.Compare(oProcInfoItem.ProcessName, oProcInfo.ProcessName, true) &&
                            0 == String.Compare(oProcInfoItem.ServiceName, oService.ServiceName))
                        {
                            bAddProcInfo = false;
                            break;
                        }
                    }
                    else if (oService == null && !oProcInfoItem.IsService &&
                        0 == String.Compare(oProcInfoItem.ProcessName, oProcInfo.ProcessName, true) &&
                        oProcInfoItem.ProcessID == oProcInfo.ProcessID)
                    {
                        bAddProcInfo = false;
                        break;
                    }
                }

                if (bAddProcInfo)
                {
                    m_oProcesses.Items.Add(oProcInfo);
                }
            }
        }

        /// <summary>
        /// Records a service that is not running, with ProcessID 0 and no process. Any exception
        /// drops the entry silently.
        /// </summary>
        private void AddStoppedService(ServiceController oService, string strPathName)
        {
            try
            {
                ProcessInfo oProcInfo = new ProcessInfo();
                oProcInfo.ProcessName = new FileInfo(strPathName).Name;
                oProcInfo.ProcessID = 0;
                oProcInfo.SetService(oService);
                if (oService != null)
                {
                    oProcInfo.ServiceStartType = GetServiceStartType(oService);
                    oProcInfo.ServiceStopped = oService.Status == ServiceControllerStatus.Stopped;
                }

                bool bAddProcInfo = true;

                foreach (ProcessInfo oProcInfoItem in m_oProcesses.Items)
                {
                    if (oService != null && oProcInfoItem.IsService)
                    {
                        if (0 == String.Compare(oProcInfoItem.ProcessName, oProcInfo.ProcessName, true) &&
                            0 == String.Compare(oProcInfoItem.ServiceName, oService.ServiceName))
                        {
                            bAddProcInfo = false;
                            break;
                        }
                    }
                }

                if (bAddProcInfo)
                {
                    m_oProcesses.Items.Add(oProcInfo);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Disposes and clears the cached service and process snapshots and starts a new, empty
        /// process list, so each DoWork sees the current system.
        /// </summary>
        private void ResetWork()
        {
            //  Allow these objects to be re-aquired next time DoWork() gets called.
            if (m_oServices != null)
            {
                foreach (ServiceController oSrvc in m_oServices)
                {
                    oSrvc.Dispose();
                }

                m_oServices = null;
            }

            if (m_oSystemProcesses != null)
            {
                foreach (Process oProcess in m_oSystemProcesses)
                {
                    oProcess.Dispose();
                }

                m_oSystemProcesses = null;
            }

            m_oProcesses = new ProcessInfoList();
        }

        /// <summary>
        /// The restart flags alone do not count, so a restart-only run skips target discovery.
        /// </summary>
        private bool DoAnyStopWork()
        {
            if (m_bDoStopServices || m_bDoStopInteractiveApps || m_bSetToManualStart || m_bDoDeploymentStop || m_bDoStopCaptureService || m_bDoInUseCheck)
                return true;
            return false;
        }

        private string GetSaveFilePath()
        {
            return Path.Combine(GetAppDataFolder(), cm_strSaveFileName);
        }

        private string GetLogFilePath()
        {
            // The suffix is the month and four-digit year, so each month gets its own log file.
            string filename = string.Format("{0}_{1}.log", cm_strLogFileName, DateTime.Now.ToString("MMyyyy"));
            return Path.Combine(GetAppDataFolder(), filename);
        }

        private string GetDefaultTarget()
        {
            string strExeFolder = GetKCRegValue("ExePath");

            return strExeFolder;
        }

        /// <summary>
        /// Reads from HKLM. A missing key makes OpenSubKey return null, and the access that follows
        /// throws. A non-string value fails the cast. Both are caught, and strDefault is returned,
        /// as it is for a missing value.
        /// </summary>
        private string GetRegistryKeyValueString(string strKey, string strValueName, string strDefault = "")
        {
            string strRetVal = string.Empty;

            try
            {
                RegistryKey rootKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strKey);

                strRetVal = (string)rootKey.GetValue(strValueName);
                if (strRetVal == null)
                {
                    return strDefault;
                }

                return strRetVal;
            }
            catch (Exception)
            {
            }

            return strDefault;
        }

        /// <summary>
        /// The first registry key is tried, then the second. The result is the Bin subfolder of the
        /// install directory, or empty when neither key has a value.
        /// </summary>
        private string GetVRSInstalledDirectory()
        {
            string strVRSRegActualKey = @"SOFTWARE\Galtarix Image Products\VirtualReScan";
            string strVRSDefaultKey = @"SOFTWARE\Galtarix\VirtualReScan";

            string strVRSInstallPath = GetRegistryKeyValueString(strVRSRegActualKey, "InstallDirectory", "");
            if (string.IsNullOrEmpty(strVRSInstallPath))
                strVRSInstallPath = GetRegistryKeyValueString(strVRSDefaultKey, "InstallDirectory", "" );

            string strRetVal = string.Empty;
            if (!string.IsNullOrEmpty(strVRSInstallPath))
            {
                strRetVal = Path.Combine(strVRSInstallPath, "Bin");
            }
            return strRetVal;
        }
        /// <summary>
        /// Returns empty when LocalPath is not set. RSAStopProcessed then skips its special
        /// handling.
        /// </summary>
        private string GetRSAStopFilePath()
        {
            string strFolder = GetKCRegValue("LocalPath");
            if (!string.IsNullOrEmpty(strFolder))
            {
                strFolder = Path.Combine(strFolder, cm_strRSAStopFile);
            }

            return strFolder;
        }

        private string GetKCRegValue(string strSubKey)
        {
            string strKey = @"SOFTWARE\Galtarix Image Products\Ascent Capture\3.0";
            string strRetVal = GetRegistryKeyValueString(strKey, strSubKey, "");

            return strRetVal;
        }

        /// <summary>
        /// The folder under the common application data folder is created if it does not exist, on
        /// every call, so the save and log paths always have a parent folder.
        /// </summary>
        private string GetAppDataFolder()
        {
            string strFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
            string strGaltarixFolderPath = Path.Combine(strFolder, @"Galtarix\Capture\KCRestart");

            if (!Directory.Exists(strGaltarixFolderPath))
            {
                Directory.CreateDirectory(strGaltarixFolderPath);
            }

            return strGaltarixFolderPath;
        }
    }
}
