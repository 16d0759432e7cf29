/*
 * Runs host commands over the WMI provider: installs or uninstalls an assembly's installers much
 * as installutil does, lists and changes service instances, reads the capture site, raises a
 * workflow notification and shows the boost state.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Configuration.Install;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization.Formatters.Binary;
using System.Threading;
using Galtarix.ACSBST;
using Galtarix.Capture.WmiProvider;
using ROOT.GALTARIX.CAPTURE.GaltarixCapture;
using WmiService = ROOT.GALTARIX.CAPTURE.GaltarixCapture.Service;

namespace CaptureHost
{
    public static partial class Program
    {
        /// <summary>
        /// Installs or uninstalls an assembly's [RunInstaller(true)] installers as installutil does (Mono's
        /// installutil gives an installer no InstallContext): switches "name[=value]" go to the context,
        /// the saved state is kept in &lt;assembly&gt;.InstallState for the uninstall.
        /// </summary>
        [Command("installutil", "[/u] <assembly> [switch[=value] ...] (053a, 054a)")]
        static int InstallUtil(string[] args)
        {
            bool bUninstall = args.Length > 0 && args[0] == "/u";
            args = args.Skip(bUninstall ? 1 : 0).ToArray();
            string strAssembly = Path.GetFullPath(args[0]);
            string strStateFile = Path.ChangeExtension(strAssembly, ".InstallState");
            var oSwitches = args.Skip(1).Select(s => s.TrimStart('/', '-')).ToArray();
            foreach (Type oType in Assembly.LoadFrom(strAssembly).GetTypes())
            {
                var oRun = (RunInstallerAttribute)Attribute.GetCustomAttribute(oType, typeof(RunInstallerAttribute));
                if (oRun == null || !oRun.RunInstaller || !typeof(Installer).IsAssignableFrom(oType))
                    continue;
                var oInstaller = (Installer)Activator.CreateInstance(oType);
                // The context gets no log file path, so no log file is written, unlike
                // installutil, which writes an .InstallLog file next to the assembly by default.
                oInstaller.Context = new InstallContext(null, oSwitches);
                if (bUninstall)
                {
                    var oState = File.Exists(strStateFile) ? (IDictionary)new BinaryFormatter().Deserialize(new MemoryStream(File.ReadAllBytes(strStateFile))) : new Hashtable();
                    oInstaller.Uninstall(oState);
                    File.Delete(strStateFile);
                }
                else
                {
                    var oState = new Hashtable();
                    // Unlike installutil, which runs all installers in one transaction and calls
                    // Rollback when Install throws, each installer here is installed and committed
                    // on its own, and nothing is rolled back.
                    oInstaller.Install(oState);
                    oInstaller.Commit(oState);
                    using (var oFile = File.Create(strStateFile))
                        new BinaryFormatter().Serialize(oFile, oState);
                }
                Console.WriteLine((bUninstall ? "uninstalled " : "installed ") + oType.FullName);
            }
            return 0;
        }

        /// <summary>053b: the typed WMI class GaltarixCapture_Service over the WMI stand-in.</summary>
        [Command("wmi-service", "list | set <id> <name> <queue id> | delete <id> (053b)")]
        static int WmiServiceCommand(string[] args)
        {
            if (args[0] == "set")
            {
                using (WmiService oService = WmiService.CreateInstance())
                {
                    oService.Id = uint.Parse(args[1]);
                    oService.Name = args[2];
                    oService.QueueId = uint.Parse(args[3]);
                }
            }
            else if (args[0] == "delete")
            {
                using (WmiService oService = new WmiService(uint.Parse(args[1])))
                    oService.Delete();
            }
            foreach (WmiService oService in WmiService.GetInstances())
                Console.WriteLine("{0} {1}", oService.SystemProperties.RELPATH, oService.Name);
            return 0;
        }

        /// <summary>054b: the capture site as WMI instruments it (the instrumentation creates the instance).</summary>
        [Command("wmi-site", "(054b: site id, version, name, GUID, queues with lengths)")]
        static int WmiSite(string[] args)
        {
            var oSite = (ICaptureSite)Activator.CreateInstance(typeof(GaltarixCapture_CaptureSite), true);
            Console.WriteLine("SiteId {0}", oSite.SiteId);
            Console.WriteLine("Version {0}", oSite.VersionString);
            Console.WriteLine("SiteName {0}", oSite.SiteName);
            Console.WriteLine("SiteGuid {0}", oSite.SiteGuid);
            foreach (ICaptureQueue oQueue in oSite.Queues)
                Console.WriteLine("Queue {0} {1} ({2}, {3}) length {4}", oQueue.Id, oQueue.Name, oQueue.Description, oQueue.Program, oQueue.Length);
            return 0;
        }

        /// <summary>
        /// 054c: the SNMP subagent's trap event is made as the subagent makes it (named events do not
        /// cross processes under Mono), then a workflow agent sends its notification.
        /// </summary>
        [Command("wmi-notify", "<message> [batch name] [queue id] (054c: after installutil of the provider)")]
        static int WmiNotify(string[] args)
        {
            using (var oTrapEvent = new EventWaitHandle(false, EventResetMode.AutoReset, "Global\\GaltarixSubagentTrapEvent_{36572C54-1750-4110-8FBB-200736FD25B5}"))
            {
                if (args.Length > 1) GaltarixCapture_Application.instance.ActiveBatchName = args[1];
                if (args.Length > 2) GaltarixCapture_Application.instance.QueueId = uint.Parse(args[2]);
                SnmpNotification.SendWorkflowAgentNotification(args[0]);
                Console.WriteLine("trap event set: " + oTrapEvent.WaitOne(0));
                Console.WriteLine("notifications: " + WorkflowAgentNotification.GetInstances().Count);
            }
            return 0;
        }

        /// <summary>054d: a boosted process enters and leaves a RevertSecurityBoost scope (ACConfig SecurityBoost).</summary>
        [Command("security-boost", "(054d: boost state before, inside and after RevertSecurityBoost)")]
        static int SecurityBoost(string[] args)
        {
            string strPassword = "";
            IBst oBst = new CBstClass();
            oBst.Init(ref strPassword);
            oBst.Boost();
            Console.WriteLine("before: " + oBst.IsBoostActive());
            Type oType = typeof(SnmpNotification).Assembly.GetType("Galtarix.Capture.WmiProvider.RevertSecurityBoost");
            using ((IDisposable)Activator.CreateInstance(oType, true))
                Console.WriteLine("inside: " + oBst.IsBoostActive());
            Console.WriteLine("after: " + oBst.IsBoostActive());
            return 0;
        }
    }
}
