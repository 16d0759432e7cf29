// Part 012 batch notification: the capture service host's part (it loads the service plug-in
// from its registry entry, opens the HTTP channel on HttpPort and calls Init/Start) and a
// capture module's part (BatchNotifier events, KFS notifications), plus the installer run.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Configuration.Install;
using System.IO;
using System.Reflection;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Http;
using System.Threading;
using System.Xml;
using Galtarix.ACService;
using Galtarix.AscentCapture.BatchNotification;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Log;
using Microsoft.Win32;

namespace CaptureHost
{
    /// <summary>The service host's utility object handed to each service: its event log and the capture log.</summary>
    public class ServiceUtil : IServiceUtil
    {
        public readonly List<string> EventLog = new List<string>();

        public void WriteEventLogEntryError(string strMessage)
        {
            lock (EventLog) EventLog.Add(strMessage);
            Console.Error.WriteLine("event log: " + strMessage);
        }

        public void WriteCaptureLogEntry(string strSource, int nLine, int nBatchId, int nErrorNumber, int nReserved1, int nReserved2, string strMessage, string strDetails, string strExtra)
        {
            ICaptureLog oCaptureLog = new CaptureLog();
            oCaptureLog.SetAppInfo("ACSvc", "");
            oCaptureLog.LogError(strSource, nLine, nBatchId, nErrorNumber, nReserved1, nReserved2, strMessage, strDetails, strExtra);
        }
    }

    public static partial class Program
    {
        public const string ServiceRootKey = @"SOFTWARE\Galtarix Image Products\Ascent Capture Service";
        public const string BatchNotificationKey = @"BatchNotification\Batch Notification Service";

        /// <summary>
        /// What the service host does for one service: opens its HTTP channel on HttpPort (bound to
        /// one address when given, so two hosts can share a port on one machine), loads the class
        /// named in the service's registry entry from ExePath, and calls Init and Start.
        /// </summary>
        public static IAscentCaptureService StartService(string strKey, string strBindTo, IServiceUtil oServiceUtil)
        {
            string strPort, strAssembly, strClass;
            using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(ServiceRootKey))
                strPort = (string)oKey.GetValue("HttpPort");
            using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(ServiceRootKey + "\\" + strKey))
            {
                strAssembly = (string)oKey.GetValue("Assembly Name");
                strClass = (string)oKey.GetValue("Class");
            }
            if (ChannelServices.GetChannel("http") == null)
            {
                IDictionary oProperties = new Hashtable();
                oProperties["port"] = int.Parse(strPort);
                if (strBindTo != null) oProperties["bindTo"] = strBindTo;
                var oChannel = new HttpChannel(oProperties, new BinaryClientFormatterSinkProvider(), new BinaryServerFormatterSinkProvider());
                ChannelServices.RegisterChannel(oChannel, false);
                if (strBindTo != null) AnswerToMachineName(oChannel, strBindTo, strPort);
            }
            Assembly oAssembly = Assembly.LoadFrom(Path.Combine(AscentInfo.ExePath, strAssembly));
            IAscentCaptureService oService = (IAscentCaptureService)oAssembly.CreateInstance(strClass);
            oService.Init(oServiceUtil);
            oService.Start();
            return oService;
        }

        /// <summary>
        /// Mono's HTTP channel bound to one address answers only requests whose Host is that address;
        /// a workstation is called by its machine name, so a host bound to that name's address also
        /// takes requests for the name.
        /// </summary>
        static void AnswerToMachineName(HttpChannel oChannel, string strBindTo, string strPort)
        {
            const BindingFlags flags = BindingFlags.NonPublic | BindingFlags.Instance;
            object oServer = typeof(HttpChannel).GetField("server", flags).GetValue(oChannel);
            object oListener = oServer.GetType().GetField("listener", flags).GetValue(oServer);
            var oHttpListener = (System.Net.HttpListener)oListener.GetType().GetField("listener", flags).GetValue(oListener);
            var oNames = new HashSet<string> { System.Net.Dns.GetHostName(), System.Net.Dns.GetHostEntry(Environment.MachineName).HostName };
            foreach (string strName in oNames)
                if (Array.IndexOf(System.Net.Dns.GetHostAddresses(strName), System.Net.IPAddress.Parse(strBindTo)) >= 0)
                    oHttpListener.Prefixes.Add("http://" + strName + ":" + strPort + "/");
        }

        /// <summary>The settings a service host machine has: its HttpPort and, on the server, the server key.</summary>
        public static void SetServiceHostSettings(string strHttpPort, bool bServer)
        {
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(ServiceRootKey))
                oKey.SetValue("HttpPort", strHttpPort);
            if (bServer)
                Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Galtarix Image Products\Ascent Capture Server").Close();
            else if (Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Galtarix Image Products\Ascent Capture Server") != null)
                Registry.LocalMachine.DeleteSubKey(@"SOFTWARE\Galtarix Image Products\Ascent Capture Server");
        }

        static string Option(string[] args, string strName)
        {
            int i = Array.IndexOf(args, strName);
            return i >= 0 && i + 1 < args.Length ? args[i + 1] : null;
        }

        /// <summary>Runs 012's Installer as installutil does (silent; with the server name for a workstation).</summary>
        public static void InstallService(string strServerName, bool bUninstall)
        {
            var oInstaller = new Galtarix.AscentCapture.BatchNotification.Installer();
            // installutil's switches without their "/": Mono's InstallContext keeps it in the key.
            var oCommandLine = new List<string> { "silent" };
            if (strServerName != null) oCommandLine.Add("server=" + strServerName);
            oInstaller.Context = new InstallContext(null, oCommandLine.ToArray());
            if (bUninstall)
                oInstaller.Uninstall(new Hashtable());
            else
                oInstaller.Install(new Hashtable());
        }

        [Command("bns-install", "[--server NAME] [--uninstall]: runs 012's Installer (service keys, ServerName, InstSvc)")]
        static int BnsInstall(string[] args)
        {
            InstallService(Option(args, "--server"), Array.IndexOf(args, "--uninstall") >= 0);
            using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(ServiceRootKey + "\\" + BatchNotificationKey))
                if (oKey != null)
                    foreach (string strName in oKey.GetValueNames())
                        Console.WriteLine(strName + " = " + oKey.GetValue(strName));
            Console.WriteLine("ServerName = " + AscentInfo.GetRegistrySetting("ServerName", ""));
            return 0;
        }

        [Command("bns-service", "PORT [--server-role | --server NAME] [--bind ADDR] [--pid N] [--seconds S]: installs and hosts 012's service; with --pid waits for that process's Batch Available event")]
        static int BnsService(string[] args)
        {
            InstallService(Option(args, "--server"), false);
            SetServiceHostSettings(args[0], Array.IndexOf(args, "--server-role") >= 0);
            var oServiceUtil = new ServiceUtil();
            IAscentCaptureService oService = StartService(BatchNotificationKey, Option(args, "--bind"), oServiceUtil);
            Console.WriteLine("started " + oService.DisplayName + " (" + oService.Key + ", " + oService.Protocol + ") on port " + args[0]);
            int nSeconds = int.Parse(Option(args, "--seconds") ?? "30");
            string strPid = Option(args, "--pid");
            if (strPid == null)
            {
                Thread.Sleep(nSeconds * 1000);
            }
            else
            {
                // A capture process on this station registers its process id with the local service
                // and waits for the per-process event the service sets.
                int nPid = int.Parse(strPid);
                ((IBatchNotificationService)oService).RegisterProcessIdLocally(nPid);
                EventWaitHandle oEvent = Galtarix.ACService.Utility.Utility.CreateEvent(nPid);
                DateTime dtmEnd = DateTime.Now.AddSeconds(nSeconds);
                while (DateTime.Now < dtmEnd)
                {
                    if (oEvent.WaitOne(200))
                    {
                        oEvent.Reset();
                        Console.WriteLine("BatchAvailable " + nPid);
                    }
                }
            }
            oService.Stop();
            return 0;
        }

        [Command("bns-notify", "PORT PID [COUNT]: hosts 012's service as server; a BatchNotifier enables events for PID, raises Batch Available COUNT times (each arrives), disables")]
        static int BnsNotify(string[] args)
        {
            InstallService(null, false);
            SetServiceHostSettings(args[0], true);
            IAscentCaptureService oService = StartService(BatchNotificationKey, null, new ServiceUtil());
            int nPid = int.Parse(args[1]);
            using (var oNotifier = new BatchNotifier())
            {
                var oArrived = new AutoResetEvent(false);
                oNotifier.BatchAvailableEventHandler += () => { Console.WriteLine("BatchAvailable"); oArrived.Set(); };
                oNotifier.EnableBatchNotificationEvents(nPid, 60000);
                bool bArrived = true;
                for (int i = int.Parse(args.Length > 2 ? args[2] : "1"); i > 0 && bArrived; i--)
                {
                    oNotifier.RaiseBatchAvailableEvent(nPid);
                    bArrived = oArrived.WaitOne(10000);
                }
                oNotifier.DisableBatchNotificationEvents();
                Console.WriteLine(bArrived ? "event received" : "no event");
                oService.Stop();
                return bArrived ? 0 : 1;
            }
        }

        [Command("bns-raise", "PORT PID SERVER: on a station installed for SERVER, a capture module's BatchNotifier raises Batch Available for PID")]
        static int BnsRaise(string[] args)
        {
            InstallService(args[2], false);
            SetServiceHostSettings(args[0], false);
            using (var oNotifier = new BatchNotifier())
                oNotifier.RaiseBatchAvailableEvent(int.Parse(args[1]));
            Console.WriteLine("raised " + args[1]);
            return 0;
        }

        [Command("bns-kfs", "NOTIFICATION.xml REASON [KEY=VALUE ...]: sends a KFS notification to the replacement KFS server named in ACConfig /KFSNotification")]
        static int BnsKfs(string[] args)
        {
            var oConfig = new XmlDocument();
            oConfig.Load(Path.Combine(AscentInfo.ServerPath, "Config", "ACConfig.xml"));
            var oService = (XmlElement)oConfig.SelectSingleNode("//KFSNotification/KFSService");
            using (var oServer = new KfsServer.KfsServer(int.Parse(oService.GetAttribute("Port")), oService.GetAttribute("Path")))
            {
                var oNotifier = new BatchNotifier();
                oNotifier.KFSSetNotificationXML(File.ReadAllText(args[0]));
                string[] aKeys, aValues;
                oNotifier.KFSGetMacros(out aKeys, out aValues);
                var aExpanded = new string[aKeys.Length];
                for (int i = 0; i < aKeys.Length; i++)
                {
                    Console.WriteLine("macro " + aKeys[i] + " = " + aValues[i]);
                    foreach (string strArg in args)
                        if (strArg.StartsWith(aKeys[i] + "=")) aExpanded[i] = strArg.Substring(aKeys[i].Length + 1);
                }
                oNotifier.KFSSetMacroValues(aKeys, aValues, aExpanded);
                oNotifier.KFSBatchNotify(args[1]);
                oNotifier.KFSShutdown();
                oServer.WaitForRequest(2000);
                foreach (string strReceived in oServer.Received)
                    Console.WriteLine("KFS received " + strReceived);
                return oServer.Received.Count > 0 ? 0 : 1;
            }
        }
    }
}
