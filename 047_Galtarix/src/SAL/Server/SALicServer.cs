/*
 * Reads the port, standalone flag and session limit from appSettings, builds one licence object
 * and publishes it over a loopback TCP channel, then blocks until Ctrl+C. Teardown runs in
 * reverse: unpublish, release the channel, then shut the object down.
 */
using System;
using System.Collections;
using System.Configuration;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using System.Threading;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("CSharp.Tests")]

namespace Galtarix.SAL.Server
{
    /// <summary>
    /// Starts the licence server: one SALicInterface served over .NET Remoting on 127.0.0.1, at the
    /// port, standalone rule and session limit of the program's settings, until Ctrl+C.
    /// </summary>
    public static class SALicServer
    {
        /// <summary>
        /// Path segment that clients add to the channel URL; Open publishes under it and Main
        /// prints it.
        /// </summary>
        internal const string ObjectUri = "SALicInterface";

        public static int Main(string[] args)
        {
            var oSettings = ConfigurationManager.AppSettings;
            // A missing or non-numeric setting makes Parse throw here or in the arguments below,
            // before Open runs.
            int nPort = int.Parse(oSettings["LicenseServerPort"]);
            TcpChannel oChannel;
            SALicInterface oLicInf = Open(nPort, bool.Parse(oSettings["StandaloneServer"]),
                int.Parse(oSettings["MaxSessionsNonEnterprise"]), out oChannel);
            Console.WriteLine("License server at tcp://127.0.0.1:{0}/{1}", nPort, ObjectUri);

            var oStop = new ManualResetEvent(false);
            // Setting Cancel keeps the process alive after Ctrl+C so that Close can run; Set
            // releases the wait on the main thread.
            Console.CancelKeyPress += (s, e) => { e.Cancel = true; oStop.Set(); };
            oStop.WaitOne();
            Close(oLicInf, oChannel);
            return 0;
        }

        internal static SALicInterface Open(int nPort, bool bIsStandaloneServer, int nMaxSessionNonEnterprise, out TcpChannel oChannel)
        {
            var oLicInf = new SALicInterface();
            // Init runs before Marshal, so no remote call can reach the object before its settings
            // are applied.
            oLicInf.Init(bIsStandaloneServer, nMaxSessionNonEnterprise);
            IDictionary oProperties = new Hashtable();
            oProperties["port"] = nPort;
            // bindTo limits the listener to the loopback address, so only processes on this
            // machine can reach the port.
            oProperties["bindTo"] = "127.0.0.1";
            oChannel = new TcpChannel(oProperties, null, null);
            ChannelServices.RegisterChannel(oChannel, false);
            RemotingServices.Marshal(oLicInf, ObjectUri);
            return oLicInf;
        }

        internal static void Close(SALicInterface oLicInf, TcpChannel oChannel)
        {
            // Disconnecting first stops new remote calls before the channel and the object's own
            // state are torn down.
            RemotingServices.Disconnect(oLicInf);
            ChannelServices.UnregisterChannel(oChannel);
            oLicInf.Shutdown();
        }
    }
}
