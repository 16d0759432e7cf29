using System;
using System.Collections;
using System.Configuration.Install;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Threading;
using System.Xml.Linq;
using Galtarix.ACSBST;
using Galtarix.Capture.WmiProvider;
using ROOT.GALTARIX.CAPTURE.GaltarixCapture;
using Xunit;
using WmiService = ROOT.GALTARIX.CAPTURE.GaltarixCapture.Service;

public class WmiProviderTests
{
    const string TrapEventName = "Global\\GaltarixSubagentTrapEvent_{36572C54-1750-4110-8FBB-200736FD25B5}";

    public static ProjectInstaller InstallProvider()
    {
        var oInstaller = new ProjectInstaller { Context = new InstallContext(null, new string[0]) };
        oInstaller.Install(new Hashtable());
        return oInstaller;
    }

    static string[] Workstations(string strSite)
    {
        return XDocument.Load(Path.Combine(strSite, "Config", "ACConfig.xml")).Descendants("Workstation")
            .Select(e => (string)e.Attribute("Host")).ToArray();
    }

    // 054a: install compiles the MOF (namespace root\galtarix\capture and its classes) and adds this
    // machine (its FQDN unless TurnOffFQDN is 1) to ACConfig; uninstall removes both.
    [Fact]
    public void InstallPublishesSchemaAndWorkstationUninstallRemovesThem()
    {
        string strSite = TestSite.Create();
        typeof(ProjectInstaller).GetField("s_bUseFQDN", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
        ProjectInstaller oInstaller = InstallProvider();
        Assert.Empty(WmiService.GetInstances());
        string strHost;
        try { strHost = Dns.GetHostEntry(Environment.MachineName).HostName; } catch (Exception) { strHost = Environment.MachineName; }
        Assert.Equal(new[] { strHost }, Workstations(strSite));

        oInstaller.Uninstall(new Hashtable());
        Assert.Empty(Workstations(strSite));
        Assert.ThrowsAny<Exception>(() => WmiService.GetInstances().Count);

        string strConfig = Path.Combine(strSite, "Config", "ACConfig.xml");
        File.WriteAllText(strConfig, File.ReadAllText(strConfig).Replace("</ACConfig>", "<TurnOffFQDN>1</TurnOffFQDN></ACConfig>"));
        typeof(ProjectInstaller).GetField("s_bUseFQDN", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
        InstallProvider();
        Assert.Equal(new[] { Environment.MachineName }, Workstations(strSite));
    }

    // 054b: the site's id, name and GUID and its queues with their lengths (batches in state 4 not
    // counted), read in the host process (the version comes from the host's entry assembly).
    [Fact]
    public void CaptureSiteReadsSiteAndQueuesFromDatabase()
    {
        TestSite.Create();
        var oInfo = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CaptureHost.exe") + "\" wmi-site")
        { UseShellExecute = false, RedirectStandardOutput = true };
        using (var oHost = Process.Start(oInfo))
        {
            string strOutput = oHost.StandardOutput.ReadToEnd();
            oHost.WaitForExit();
            Assert.Contains("SiteId 1\n", strOutput);
            Assert.Contains("SiteName Site1\nSiteGuid {6B1D7E52-0C4A-4F7B-9D1E-3A2F5C8B9E01}", strOutput);
            Assert.Contains("Queue 1 Scan (Scanning, Scan.exe) length 0\nQueue 2 Validation (Index validation, Index.exe) length 2\n" +
                "Queue 3 Export (Export of documents, Release.exe) length 1", strOutput);
        }
    }

    // 054c: without the subagent's event nothing is stored; with it each notification gets the next id,
    // carries the logged message and sets the event.
    [Fact]
    public void WorkflowAgentNotificationGetsNextIdAndSignalsSubagent()
    {
        TestSite.Create();
        InstallProvider();
        SnmpNotification.SendWorkflowAgentNotification("nobody listens");
        Assert.Equal(0, WorkflowAgentNotification.GetInstances().Count);

        using (var oTrapEvent = new EventWaitHandle(false, EventResetMode.AutoReset, TrapEventName))
        {
            GaltarixCapture_Application.instance.ActiveBatchName = "Batch 1";
            SnmpNotification.SendWorkflowAgentNotification("first");
            SnmpNotification.SendWorkflowAgentNotification("second");
            Assert.True(oTrapEvent.WaitOne(0));
        }
        Assert.Equal(2, WorkflowAgentNotification.GetInstances().Count);
    }

    // 054d: with SecurityBoost Enable and SupportMonitoring 1 the boost is off inside the scope and back after it.
    [Fact]
    public void RevertSecurityBoostDropsBoostInsideScope()
    {
        string strSite = TestSite.Create();
        string strConfig = Path.Combine(strSite, "Config", "ACConfig.xml");
        File.WriteAllText(strConfig, File.ReadAllText(strConfig).Replace("</ACConfig>", "<SecurityBoost Enable=\"1\" SupportMonitoring=\"1\" /></ACConfig>"));
        string strPassword = "";
        IBst oBst = new CBstClass();
        oBst.Init(ref strPassword);
        oBst.Boost();
        Type oType = typeof(ProjectInstaller).Assembly.GetType("Galtarix.Capture.WmiProvider.RevertSecurityBoost");
        using ((IDisposable)Activator.CreateInstance(oType, true))
            Assert.False(oBst.IsBoostActive());
        Assert.True(oBst.IsBoostActive());
    }
}
