using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using CaptureHost;
using Galtarix.AscentCapture.BatchNotification;
using Galtarix.RENLETEC.Configuration;
using Microsoft.Win32;
using Xunit;

public class BatchNotificationTests
{
    static int FreePort()
    {
        var oListener = new TcpListener(IPAddress.Loopback, 0);
        oListener.Start();
        int nPort = ((IPEndPoint)oListener.LocalEndpoint).Port;
        oListener.Stop();
        return nPort;
    }

    static string RunDir() { return Path.Combine(Path.GetTempPath(), "bns-" + Guid.NewGuid().ToString("N")); }

    /// <summary>Starts ./run.sh CaptureHost with its own site and registry (one "machine" each).</summary>
    static Process Host(string strArgs, string strRunDir = null)
    {
        var oInfo = new ProcessStartInfo("sh", Path.Combine(TestSite.RepoRoot, "run.sh") + " CaptureHost " + strArgs)
        { UseShellExecute = false, RedirectStandardOutput = true };
        oInfo.EnvironmentVariables["RUN_DIR"] = strRunDir ?? RunDir();
        return Process.Start(oInfo);
    }

    /// <summary>Reads a bns-service host's output until it has started its service.</summary>
    static Process Started(Process oHost)
    {
        while (!oHost.StandardOutput.ReadLine().StartsWith("started")) { }
        return oHost;
    }

    // 012a: a workstation host registers with the server host; each of five Batch Available events
    // raised from a third station reaches the server, which fans it out to the workstation's process event.
    [Fact]
    public void ServerFansBatchAvailableOutToRegisteredWorkstation()
    {
        string strPort = FreePort().ToString();
        string strWorkstation = Dns.GetHostAddresses(Dns.GetHostName()).First(a => a.AddressFamily == AddressFamily.InterNetwork).ToString();
        Process oServer = Started(Host("bns-service " + strPort + " --server-role --bind 127.0.0.2 --seconds 30"));
        Process oStation = Started(Host("bns-service " + strPort + " --server 127.0.0.2 --bind " + strWorkstation + " --pid 4242 --seconds 25"));
        for (int i = 0; i < 5; i++)
        {
            Thread.Sleep(1000);
            Process oRaise = Host("bns-raise " + strPort + " 4242 127.0.0.2");
            oRaise.WaitForExit();
        }
        string strStation = oStation.StandardOutput.ReadToEnd();
        oServer.WaitForExit();
        Assert.Equal(5, strStation.Split('\n').Count(l => l.StartsWith("BatchAvailable 4242")));
    }

    /// <summary>This test process as the server host: the service installed, Init and Start, its channel open.</summary>
    static readonly Lazy<string> s_strLocalServerPort = new Lazy<string>(() =>
    {
        TestSite.Create();
        string strPort = FreePort().ToString();
        Program.InstallService(null, false);
        Program.SetServiceHostSettings(strPort, true);
        Program.StartService(Program.BatchNotificationKey, null, new ServiceUtil());
        return strPort;
    });

    // 012b: a capture module's BatchNotifier gets BatchAvailable after each of five raises of the event
    // for its process (a raise that blocks runs on a pool thread and fails the wait).
    [Fact]
    public void BatchNotifierRaisesAndReceivesBatchAvailable()
    {
        Program.SetServiceHostSettings(s_strLocalServerPort.Value, true);
        TestSite.Create();
        using (var oNotifier = new BatchNotifier())
        {
            var oArrived = new AutoResetEvent(false);
            oNotifier.BatchAvailableEventHandler += () => oArrived.Set();
            oNotifier.EnableBatchNotificationEvents(5151, 60000);
            for (int i = 0; i < 5; i++)
            {
                ThreadPool.QueueUserWorkItem(o => oNotifier.RaiseBatchAvailableEvent(5151));
                Assert.True(oArrived.WaitOne(10000), "raise " + (i + 1));
            }
            oNotifier.DisableBatchNotificationEvents();
        }
    }

    // A raise that cannot reach the server is logged, not thrown at the capture module; with
    // DisableBatchNotification set in ACConfig the notifier does not call the server at all.
    [Fact]
    public void RaiseIsLoggedWhenServerUnreachableAndSkippedWhenDisabled()
    {
        Assert.NotNull(s_strLocalServerPort.Value);
        string strSite = TestSite.Create();
        Program.SetServiceHostSettings(FreePort().ToString(), false);
        new BatchNotifier().RaiseBatchAvailableEvent(1);
        string strLog = Path.Combine(strSite, "Logs", "ERR_" + DateTime.Now.ToString("yyMM") + ".TXT");
        Assert.Contains("could not be raised", File.ReadAllText(strLog));
        File.Delete(strLog);
        File.WriteAllText(Path.Combine(strSite, "Config", "ACConfig.xml"), "<ACConfig><DisableBatchNotification>1</DisableBatchNotification></ACConfig>");
        new BatchNotifier().RaiseBatchAvailableEvent(1);
        Assert.False(File.Exists(strLog));
    }

    const string KfsPath = "/KFS/axis2/services/NotificationService";
    static readonly string FailureLog = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galtarix", "Front Office Server", "notify.txt");
    static string SampleNotification { get { return File.ReadAllText(Path.Combine(TestSite.RepoRoot, "stubs", "KfsServer", "SampleNotification.xml")); } }

    /// <summary>A site whose ACConfig points KFS notifications at this machine; the notifier reads it once.</summary>
    static readonly Lazy<int> s_nKfsPort = new Lazy<int>(() =>
    {
        string strSite = TestSite.Create();
        int nPort = FreePort();
        File.WriteAllText(Path.Combine(strSite, "Config", "ACConfig.xml"),
            "<ACConfig><KFSNotification><KFSService Host=\"127.0.0.1\" Protocol=\"http\" Port=\"" + nPort + "\" Path=\"" + KfsPath + "\" />" +
            "<RetryCount>1</RetryCount></KFSNotification></ACConfig>");
        Assert.NotNull(KFSNotifier.Instance);
        return nPort;
    });

    // 012c: the notification for the reason, with the macros expanded, reaches the KFS service named in ACConfig.
    [Fact]
    public void KfsNotificationCarriesExpandedMacros()
    {
        int nPort = s_nKfsPort.Value;
        File.Delete(FailureLog);
        using (var oServer = new KfsServer.KfsServer(nPort, KfsPath))
        {
            var oNotifier = new BatchNotifier();
            oNotifier.KFSSetNotificationXML(SampleNotification);
            string[] aKeys, aValues;
            oNotifier.KFSGetMacros(out aKeys, out aValues);
            Assert.Equal(new[] { "Batch", "Batch" }, aKeys);
            Assert.Equal(new[] { "{Batch Name}", "{Batch Name}" }, aValues);
            oNotifier.KFSSetMacroValues(aKeys, aValues, new[] { "B42", "B42" });
            oNotifier.KFSBatchNotify("BatchReady");
            oNotifier.KFSShutdown();
            Assert.Equal(new[] { "1 BatchReady: Batch=B42; Queue=Validation" }, oServer.Received);
        }
    }

    // After RetryCount failed sends, notifications are dropped until the back-off period has passed.
    [Fact]
    public void KfsSendFailureBacksOffLaterNotifications()
    {
        int nPort = s_nKfsPort.Value;
        File.Delete(FailureLog);
        var oNotifier = new BatchNotifier();
        oNotifier.KFSSetNotificationXML(SampleNotification);
        oNotifier.KFSBatchNotify("BatchReady");
        oNotifier.KFSShutdown();
        Assert.True(File.Exists(FailureLog));
        using (var oServer = new KfsServer.KfsServer(nPort, KfsPath))
        {
            oNotifier.KFSBatchNotify("BatchReady");
            oNotifier.KFSShutdown();
            Assert.Empty(oServer.Received);
        }
        File.Delete(FailureLog);
    }

    // 012c: the abort of the notifier's worker thread at each process exit is no failed send: after
    // three runs that send nothing, the next run's notification still reaches the KFS server.
    [Fact]
    public void KfsProcessExitIsNoFailedSend()
    {
        string strRunDir = RunDir();
        Directory.CreateDirectory(Path.Combine(strRunDir, "site", "Config"));
        File.WriteAllText(Path.Combine(strRunDir, "site", "Config", "ACConfig.xml"),
            "<ACConfig><KFSNotification><KFSService Host=\"127.0.0.1\" Protocol=\"http\" Port=\"" + FreePort() + "\" Path=\"" + KfsPath + "\" /></KFSNotification></ACConfig>");
        File.Delete(FailureLog);
        string strOutput = null;
        foreach (string strReason in new[] { "None", "None", "None", "BatchReady" })
        {
            Process oRun = Host("bns-kfs " + Path.Combine(TestSite.RepoRoot, "stubs", "KfsServer", "SampleNotification.xml") + " " + strReason + " Batch=B42", strRunDir);
            strOutput = oRun.StandardOutput.ReadToEnd();
            oRun.WaitForExit();
        }
        Assert.Contains("KFS received 1 BatchReady: Batch=B42; Queue=Validation", strOutput);
    }

    // 012d: the installer registers the service (disabled) and the server name, runs InstSvc; uninstall undoes both.
    [Fact]
    public void InstallerWritesServiceKeysAndRunsInstSvc()
    {
        string strSite = TestSite.Create();
        Program.InstallService("srv01", false);
        using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(Program.ServiceRootKey + "\\" + Program.BatchNotificationKey))
        {
            Assert.Equal(0, oKey.GetValue("Enabled"));
            Assert.Equal("BatchNotification.dll", oKey.GetValue("Assembly Name"));
        }
        Assert.Equal("srv01", AscentInfo.GetRegistrySetting("ServerName", ""));
        Program.InstallService(null, true);
        Assert.Null(AscentInfo.GetRegistrySetting("ServerName", null));
        string[] aCalls = File.ReadAllLines(Path.Combine(strSite, "Local", "InstSvc.log"));
        Assert.Equal(2, aCalls.Length);
        Assert.StartsWith(@"InstSvc /k BatchNotification\Batch Notification Service ", aCalls[0]);
        Assert.Contains("/s", aCalls[0]);
        Assert.Contains("/n", aCalls[0]);
        Assert.EndsWith("/s /d", aCalls[1]);
    }
}
