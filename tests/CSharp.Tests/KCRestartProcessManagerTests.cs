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
    static readonly string s_strSaveFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galtarix/Capture/KCRestart");
    static readonly string s_strHost = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CaptureHost.exe");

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

    // 040a, 040b: the capture service (a stand-in service running a product program) is found by
    // its program, stopped and set to manual, and the list saved; /Restart starts it and restores
    // its automatic start.
    [Fact]
    public void StopsCaptureServiceThenRestartsIt()
    {
        TestSite.Create();
        Clean();
        const string strName = "Ascent Capture Service";
        ServiceRegistry.Install(strName, strName, null, "\"" + s_strHost + "\" launch sleep 8", ServiceStartMode.Automatic, null);
        try
        {
            new ServiceController(strName).Start();
            Thread.Sleep(1000);

            Assert.Equal(0, Run("/MarkManualAndStopServices", "/Target:" + s_strHost));
            var oService = new ServiceController(strName);
            Assert.Equal(ServiceControllerStatus.Stopped, oService.Status);
            Assert.Equal(ServiceStartMode.Manual, oService.StartType);
            string strSaved = File.ReadAllText(Path.Combine(s_strSaveFolder, "KCRestart.xml"));
            Assert.Contains("<ServiceStopped>true</ServiceStopped>", strSaved);

            Assert.Equal(0, Run("/Restart"));
            oService.Refresh();
            Assert.Equal(ServiceControllerStatus.Running, oService.Status);
            Assert.Equal(ServiceStartMode.Automatic, oService.StartType);
            Assert.False(File.Exists(Path.Combine(s_strSaveFolder, "KCRestart.xml")));
        }
        finally
        {
            ServiceRegistry.Uninstall(strName);
            Clean();
        }
    }

    // 040c: a running program of the target is reported in use (exit code 1, its process name in the error log).
    [Fact]
    public void InUseListsProgramRunningTheTarget()
    {
        TestSite.Create();
        string strErrorLog = Path.GetTempFileName();
        using (var oProgram = Process.Start(new ProcessStartInfo("mono", "\"" + s_strHost + "\" launch sleep 8") { UseShellExecute = false }))
        {
            try
            {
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
