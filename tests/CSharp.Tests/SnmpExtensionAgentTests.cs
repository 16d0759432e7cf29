using System;
using System.Collections;
using System.Configuration.Install;
using System.IO;
using Galtarix.RENLETEC.Configuration;
using Microsoft.Win32;
using Xunit;
using WmiService = ROOT.GALTARIX.CAPTURE.GaltarixCapture.Service;

public class SnmpExtensionAgentTests
{
    const string AgentsKey = @"SYSTEM\CurrentControlSet\Services\SNMP\Parameters\ExtensionAgents";

    static SnmpExtensionAgent.ProjectInstaller Installer()
    {
        return new SnmpExtensionAgent.ProjectInstaller { Context = new InstallContext(null, new[] { "unattended" }) };
    }

    // 053a: the agent takes the next number under ExtensionAgents (the licence refusal only warns) and
    // writes Pathname; uninstall removes just its own entry and Pathname. Without SNMP the install fails.
    // After a gap in the numbers the agent takes the next free one.
    [Fact]
    public void InstallWritesAgentEntryAndUninstallRemovesIt()
    {
        TestSite.Create();
        Registry.LocalMachine.DeleteSubKeyTree(AgentsKey, false);
        Assert.Throws<InstallException>(() => Installer().Install(new Hashtable()));

        using (var oKey = Registry.LocalMachine.CreateSubKey(AgentsKey))
        {
            oKey.SetValue("0", "Other agent");
            oKey.SetValue("1", "Another agent");
        }
        var oState = new Hashtable();
        Installer().Install(oState);
        Assert.Equal("2", oState["agentNumber"]);
        using (var oKey = Registry.LocalMachine.OpenSubKey(AgentsKey))
            Assert.Equal(AscentInfo.AscentHKLM, oKey.GetValue("2"));
        Assert.Equal(AscentInfo.ExePath + "\\SnmpExtensionAgent.dll", AscentInfo.GetRegistrySetting("Pathname", null, false));

        Installer().Uninstall(oState);
        using (var oKey = Registry.LocalMachine.OpenSubKey(AgentsKey))
            Assert.Equal(new[] { "0", "1" }, oKey.GetValueNames());
        Assert.Null(AscentInfo.GetRegistrySetting("Pathname", null, false));

        using (var oKey = Registry.LocalMachine.OpenSubKey(AgentsKey, true))
            oKey.DeleteValue("0");
        oState = new Hashtable();
        Installer().Install(oState);
        Assert.Equal("2", oState["agentNumber"]);
        using (var oKey = Registry.LocalMachine.OpenSubKey(AgentsKey))
            Assert.Equal("Another agent", oKey.GetValue("1"));
    }

    // 053b: instances of GaltarixCapture_Service (schema from 054's MOF) are written, read by key, listed and deleted.
    [Fact]
    public void ServiceInstancesAreWrittenReadAndDeleted()
    {
        TestSite.Create();
        WmiProviderTests.InstallProvider();
        using (var oService = WmiService.CreateInstance())
        {
            oService.Id = 7;
            oService.Name = "Capture Service";
            oService.QueueId = 3;
        }
        using (var oService = new WmiService(7u))
        {
            Assert.Equal("Capture Service", oService.Name);
            Assert.Equal("GaltarixCapture_Service.id=7", oService.SystemProperties.RELPATH);
            Assert.Single(WmiService.GetInstances("QueueId = 3"));
            Assert.Empty(WmiService.GetInstances("QueueId = 4"));
            oService.Delete();
        }
        Assert.Empty(WmiService.GetInstances());
    }
}
