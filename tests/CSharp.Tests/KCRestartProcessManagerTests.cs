/*
 * Drives ProcessManager the way its command line would, against services registered for the test
 * and against a running copy of the host program. One test stops two services found by the
 * programs they run, then checks the stop order, the manual start mode and the saved list, and
 * restarts them with /Restart. The other test checks that /InUse reports a process that is running
 * the target. Clean empties the saved-list files in the shared KCRestart folder before and after
 * the first test.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.ServiceProcess;
using System.Threading;
using KCRestartProcessManager;
using ServiceControlManager;
using ServiceController = ServiceControlManager.ServiceController;
using Xunit;

public class KCRestartProcessManagerTests
{
    /// <summary>
    /// Folder where ProcessManager keeps KCRestart.xml, KCRestart.SAV.xml and its monthly log; the
    /// tests read files there and delete them.
    /// </summary>
    static readonly string s_strSaveFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galtarix/Capture/KCRestart");
    static readonly string s_strHost = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CaptureHost.exe");

    /// <summary>
    /// Runs one ProcessManager pass inside this process and returns DoWork's result, which the
    /// tests expect to be 0 on success and 1 when the target is in use.
    /// </summary>
    static int Run(params string[] args)
    {
        var oManager = new ProcessManager();
        oManager.InitializeFromCommandLineArgs(args);
        return oManager.DoWork();
    }

    static void Clean()
    {
        foreach (var strFile in new[] { "KCRestart.xml", "KCRestart.SAV.xml" })
            File.Delete(Path.Combine(s_strSaveFolder, strFile));
    }

    // 040a, 040b: the capture service (a stand-in service running the capture service's program) and
    // another service are found by their programs, stopped, the capture service last, and set to manual,
    // and the list saved; /Restart starts them and restores their automatic start.
    [Fact]
    public void StopsCaptureServiceThenRestartsIt()
    {
        TestSite.Create();
        Clean();
        const string strName = "Ascent Capture Service", strOther = "Scan Service";
        // A copy of the host named ACSvc.exe lets one service be matched as the capture service by
        // its program path, although both services run the same code; the .config copy travels
        // with it.
        string strCaptureProgram = Path.Combine(Path.GetDirectoryName(s_strHost), "ACSvc.exe");
        File.Copy(s_strHost, strCaptureProgram, true);
        File.Copy(s_strHost + ".config", strCaptureProgram + ".config", true);
        ServiceRegistry.Install(strName, strName, null, "\"" + strCaptureProgram + "\" launch sleep 8", ServiceStartMode.Automatic, null);
        ServiceRegistry.Install(strOther, strOther, null, "\"" + s_strHost + "\" launch sleep 8", ServiceStartMode.Automatic, null);
        string strLog = Path.Combine(s_strSaveFolder, "KCRestart_" + DateTime.Now.ToString("MMyyyy") + ".log");
        try
        {
            new ServiceController(strName).Start();
            new ServiceController(strOther).Start();
            Thread.Sleep(1000);

            // Only the log text written by this run is examined, starting at the length the log
            // had before the run.
            long nLogStart = File.Exists(strLog) ? new FileInfo(strLog).Length : 0;
            Assert.Equal(0, Run("/MarkManualAndStopServices", "/Target:" + strCaptureProgram, "/Target:" + s_strHost));
            foreach (string strService in new[] { strName, strOther })
            {
                var oService = new ServiceController(strService);
                Assert.Equal(ServiceControllerStatus.Stopped, oService.Status);
                Assert.Equal(ServiceStartMode.Manual, oService.StartType);
            }
            string strRun = File.ReadAllText(strLog).Substring((int)nLogStart);
            int nOtherStopped = strRun.IndexOf("Stopped service " + strOther, StringComparison.OrdinalIgnoreCase);
            // The other service must be logged as stopped, and before the capture service; if the
            // capture service's line is missing, its index of -1 also fails this check.
            Assert.True(0 <= nOtherStopped && nOtherStopped < strRun.IndexOf("Stopped service " + strName, StringComparison.OrdinalIgnoreCase), strRun);
            string strSaved = File.ReadAllText(Path.Combine(s_strSaveFolder, "KCRestart.xml"));
            Assert.Contains("<ServiceStopped>true</ServiceStopped>", strSaved);

            Assert.Equal(0, Run("/Restart"));
            foreach (string strService in new[] { strName, strOther })
            {
                var oService = new ServiceController(strService);
                Assert.Equal(ServiceControllerStatus.Running, oService.Status);
                Assert.Equal(ServiceStartMode.Automatic, oService.StartType);
            }
            // A successful restart removes the saved list.
            Assert.False(File.Exists(Path.Combine(s_strSaveFolder, "KCRestart.xml")));
        }
        finally
        {
            ServiceRegistry.Uninstall(strName);
            ServiceRegistry.Uninstall(strOther);
            File.Delete(strCaptureProgram);
            File.Delete(strCaptureProgram + ".config");
            Clean();
        }
    }

    // 040c: a running program of the target is reported in use (exit code 1, its process name in the error log).
    [Fact]
    public void InUseListsProgramRunningTheTarget()
    {
        TestSite.Create();
        // /ErrorLog sends the in-use report to a fresh empty temp file, so the file's text comes
        // only from this run.
        string strErrorLog = Path.GetTempFileName();
        using (var oProgram = Process.Start(new ProcessStartInfo("mono", "\"" + s_strHost + "\" launch sleep 8") { UseShellExecute = false }))
        {
            try
            {
                // Gives the launched process a moment to start before the scan.
                Thread.Sleep(1000);
                Assert.Equal(1, Run("/InUse", "/ErrorLog:" + strErrorLog, "/Target:" + s_strHost));
                Assert.Contains(oProgram.ProcessName, File.ReadAllText(strErrorLog));
            }
            finally
            {
                oProgram.Kill();
            }
        }
    }
}
