/*
 * Tests the licence server. It checks serving over .NET remoting on loopback and the standalone
 * and session-limit rules for issuing keys. It also checks operations that end in the licensing
 * engine's refusal, stale boot guids and client clock skew, host and station listings, ping and
 * version, and the background flush and clean-up workers. NewServer builds an in-process
 * SALicInterface. Connect asks it for a key, and Run executes one operation with that key and the
 * boot guid. Both deserialize the error the server returns, where null means success. Served opens
 * a real TCP channel for the tests that go through the remoting endpoint. Errors are compared by
 * numeric code and client response.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Runtime.Remoting.Channels.Tcp;
using System.ServiceModel;
using System.Threading;
using ACLicInf;
using Galtarix.Licensing;
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;
using Galtarix.SAL.Server;
using Xunit;

public class SALServerTests
{
    /// <summary>
    /// The local host name is sent as the client host, so the same-machine rule of a standalone
    /// server accepts it.
    /// </summary>
    static readonly string Machine = Dns.GetHostName();

    static SALicInterface NewServer(bool bStandalone = false, int nMaxSessions = 2)
    {
        var oLicInf = new SALicInterface();
        oLicInf.Init(bStandalone, nMaxSessions);
        return oLicInf;
    }

    static long Connect(ILicInterface oLic, string strHost, out Guid oBoot, out SALicSrvException oError)
    {
        // The server fills the key and boot guid by ref. The -1 and empty guid stay put when the
        // server does not set them.
        long lKey = -1;
        oBoot = Guid.Empty;
        oError = (SALicSrvException)SALicObjectSerializer.DeserializeObject(oLic.GetLicSrvKey(strHost, "test", ref lKey, ref oBoot));
        return lKey;
    }

    static object Run(ILicInterface oLic, long lKey, Guid oBoot, LicOperationEnum eOperation, out Exception oError, params object[] rgoArgs)
    {
        object oReturn = null;
        // One-element array for the ref arguments the operation may return. The result itself
        // comes back through oReturn.
        object[] rgoRef = { 0 };
        oError = (Exception)SALicObjectSerializer.DeserializeObject(oLic.Execute(lKey, oBoot, eOperation, rgoArgs, ref oReturn, ref rgoRef));
        return oReturn;
    }

    // Serves SALicInterface as the start does, at a free port, and hands the client its endpoint.
    static void Served(bool bStandalone, Action<string> oClient)
    {
        // Binding port 0 lets the OS pick a free port. The listener is stopped so that the server
        // can bind the same port.
        var oListener = new TcpListener(IPAddress.Loopback, 0);
        oListener.Start();
        int nPort = ((IPEndPoint)oListener.LocalEndpoint).Port;
        oListener.Stop();
        TcpChannel oChannel;
        var oServer = SALicServer.Open(nPort, bStandalone, 2, out oChannel);
        try
        {
            oClient("tcp://127.0.0.1:" + nPort + "/SALicInterface");
        }
        finally
        {
            // The server and channel are closed even when an assertion in the client fails.
            SALicServer.Close(oServer, oChannel);
        }
    }

    // 047a: the start serves SALicInterface on 127.0.0.1; a remoting client connects and pings.
    [Fact]
    public void Start_ServesOnLoopback_ClientConnectsAndPings()
    {
        Served(false, strUrl =>
        {
            // Activator.GetObject only builds a remoting proxy. Nothing crosses the channel until
            // the first call.
            var oLic = (ILicInterface)Activator.GetObject(typeof(ILicInterface), strUrl);
            Guid oBoot;
            SALicSrvException oError;
            // The first key this server issues is 0. Ping returns the same boot guid that came
            // with the key.
            Assert.Equal(0L, Connect(oLic, Machine, out oBoot, out oError));
            Assert.Null(oError);
            Assert.Equal(oBoot, oLic.Ping());
        });
    }

    // 047a: over its endpoint a standalone server serves this machine's client (up to the engine's
    // refusal) and refuses another machine's key with 9003.
    [Fact]
    public void Standalone_ServesThisMachineAndRefusesOtherOverEndpoint()
    {
        Served(true, strUrl =>
        {
            var oLic = (ILicInterface)Activator.GetObject(typeof(ILicInterface), strUrl);
            Guid oBoot;
            SALicSrvException oConnectError;
            // A standalone server refuses a host that is not this machine with 9003.
            Connect(oLic, "other-machine|3", out oBoot, out oConnectError);
            Assert.Equal(9003, oConnectError.Error);
            // This machine with the same suffix is accepted. The feature request then ends in the
            // engine's refusal, 8010.
            long lKey = Connect(oLic, Machine + "|3", out oBoot, out oConnectError);
            Assert.Null(oConnectError);
            Exception oError;
            Run(oLic, lKey, oBoot, LicOperationEnum.request_feature_license, out oError, 5);
            Assert.Equal(8010, ((SALicSrvException)oError).Error);
        });
    }

    // 047a: the standalone same-machine rule and the session limit, which needs a licence the engine refuses.
    [Fact]
    public void GetLicSrvKey_RefusesOtherMachineOnStandaloneAndSessionsOverLimit()
    {
        Guid oBoot;
        SALicSrvException oError;
        var oStandalone = NewServer(bStandalone: true);
        // A standalone server refuses another machine even when called in-process, without
        // remoting.
        Connect(oStandalone, "other-machine", out oBoot, out oError);
        Assert.Equal(9003, oError.Error);
        oStandalone.Shutdown();

        var oServer = NewServer(nMaxSessions: 2);
        Connect(oServer, Machine + "|1", out oBoot, out oError);
        Assert.Null(oError);
        Connect(oServer, Machine + "|2", out oBoot, out oError);
        Assert.Null(oError);
        // With a limit of 2, the third distinct host string is refused with 9006. The client is
        // told to revert to unlicensed.
        Connect(oServer, Machine + "|3", out oBoot, out oError);
        Assert.Equal(9006, oError.Error);
        Assert.Equal(SALicClientErrResponseEnum.SALicClientErrResponseRevertToUnlicensed, oError.ClientResponse);
        oServer.Shutdown();
    }

    // 047b: a licence request runs to the engine's refusal, also through the WCF facade.
    [Fact]
    public void Execute_RequestFeatureLicense_EndsInEngineRefusal()
    {
        var oServer = NewServer();
        Guid oBoot;
        SALicSrvException oConnectError;
        long lKey = Connect(oServer, Machine, out oBoot, out oConnectError);
        Exception oError;
        Run(oServer, lKey, oBoot, LicOperationEnum.request_feature_license, out oError, 5);
        Assert.Equal(8010, ((SALicSrvException)oError).Error);

        object oReturn = null;
        object[] rgoRef = { 0 };
        SALicSrvExceptionWcf oWcfError = null;
        // The WCF-style call returns the same refusal through a typed ref parameter instead of a
        // serialized object.
        oServer.ExecuteWithException(lKey, oBoot, (int)LicOperationEnum.request_feature_license, new object[] { 5 }, ref oReturn, ref rgoRef, ref oWcfError);
        Assert.Equal(8010, oWcfError.Error);
        oServer.Shutdown();
    }

    // 047b: a key of an earlier start (other boot guid) and a client clock more than 2 days off are refused.
    [Fact]
    public void Execute_RefusesStaleBootGuidAndSkewedClientClock()
    {
        var oServer = NewServer();
        Guid oBoot;
        SALicSrvException oConnectError;
        long lKey = Connect(oServer, Machine, out oBoot, out oConnectError);
        Exception oError;
        // A fresh guid in place of the server's boot guid makes the key read as coming from an
        // earlier start, and the client is told the server restarted.
        Run(oServer, lKey, Guid.NewGuid(), LicOperationEnum.release_feature_license, out oError, 5);
        Assert.Equal(SALicClientErrResponseEnum.SALicClientErrResponseServerRestarted, ((SALicSrvException)oError).ClientResponse);

        long lNewKey = -1;
        object[] rgoRef = null;
        // Execute2 takes the client's clock. A time three days back is refused with a
        // FaultException whose detail carries 7003.
        var oFault = Assert.Throws<FaultException<SALicSrvExceptionWcf>>(() => oServer.Execute2(Machine, "test", ref lNewKey, ref oBoot,
            DateTime.Now.AddDays(-3), LicOperationEnum.release_feature_license, true, new object[] { 5 }, ref rgoRef));
        Assert.Equal(7003, oFault.Detail.Error);
        oServer.Shutdown();
    }

    // 047c: hosts and connected stations are listed (nobody holds a licence the engine refuses).
    [Fact]
    public void Execute_ListsHostsAndConnectedStations()
    {
        var oServer = NewServer();
        Guid oBoot;
        SALicSrvException oConnectError;
        long lKey = Connect(oServer, Machine, out oBoot, out oConnectError);
        Exception oError;
        // The hosts operation returns an empty string array when nobody holds a licence.
        Assert.Empty((string[])Run(oServer, lKey, oBoot, LicOperationEnum.hosts, out oError));
        Assert.Null(oError);
        var oStations = Run(oServer, lKey, oBoot, LicOperationEnum.connected_stations, out oError);
        // Connected stations come back as a serialized byte array that deserializes to an empty
        // station array.
        Assert.Empty((IConnectedStationLicense[])SALicObjectSerializer.DeserializeObject((byte[])oStations));
        oServer.Shutdown();
    }

    // 047d: Ping gives the boot guid, GetServerVersion the module version, GetLicenseInfo the engine's refusal.
    [Fact]
    public void PingVersionAndLicenseInfo()
    {
        var oServer = NewServer();
        Guid oBoot;
        SALicSrvException oConnectError;
        long lKey = Connect(oServer, Machine, out oBoot, out oConnectError);
        Assert.Equal(oBoot, oServer.Ping());
        Assert.Equal(LicConnection.GetModuleVersion(), oServer.GetServerVersion());
        AssertLicenseInfoRefused(oServer, lKey, oBoot);
        oServer.Shutdown();
    }

    // The licence info of feature 5 comes back as the engine's refusal (8010), with no info.
    static void AssertLicenseInfoRefused(ISALicInterface oLic, long lKey, Guid oBoot)
    {
        object oReturn = null;
        object[] rgoRef = null;
        SALicenseInfo oInfo = null;
        SALicSrvExceptionWcf oWcfError = null;
        // The license_info operation for feature 5 gets the 8010 refusal through oWcfError and
        // leaves oInfo null.
        oLic.GetLicenseInfo(lKey, oBoot, (int)LicOperationEnum.license_info, new object[] { 5 }, ref oReturn, ref rgoRef, ref oInfo, ref oWcfError);
        Assert.Null(oInfo);
        Assert.Equal(8010, oWcfError.Error);
    }

    // 047d: the licence info refusal crosses the served endpoint.
    [Fact]
    public void LicenseInfo_RefusalOverEndpoint()
    {
        Served(false, strUrl =>
        {
            Guid oBoot;
            SALicSrvException oConnectError;
            // One URL serves both interfaces. A key issued through the ILicInterface proxy is
            // accepted by the ISALicInterface proxy.
            long lKey = Connect((ILicInterface)Activator.GetObject(typeof(ILicInterface), strUrl), Machine, out oBoot, out oConnectError);
            AssertLicenseInfoRefused((ISALicInterface)Activator.GetObject(typeof(ISALicInterface), strUrl), lKey, oBoot);
        });
    }

    /// <summary>
    /// The override counts calls instead of flushing. Interlocked is used because the worker calls
    /// it from another thread.
    /// </summary>
    class FlushCountingEngine : CLicInterfaceImpClass
    {
        public int Flushes;
        public override void BackgroundFlush() { Interlocked.Increment(ref Flushes); }
    }

    // 047e: the flush runs again on each delay; the clean-up drops a dead connection, whose key then reads as a restart.
    [Fact]
    public void BackgroundFlushAndCleanup_RunOnTheirTimers()
    {
        var oEngine = new FlushCountingEngine();
        var oFlusher = new LicenseFlushWorker(oEngine, TimeSpan.FromMilliseconds(20));
        // A 20 ms delay over 500 ms should give at least two flushes. The count is read only after
        // OnStop.
        Thread.Sleep(500);
        oFlusher.OnStop();
        Assert.True(oEngine.Flushes >= 2);

        var oServer = NewServer();
        Guid oBoot;
        SALicSrvException oConnectError;
        long lKey = Connect(oServer, Machine, out oBoot, out oConnectError);
        Exception oError;
        Run(oServer, lKey, oBoot, LicOperationEnum.disconnect, out oError);
        // Disconnecting the same key twice gives 9001 on the second call.
        Run(oServer, lKey, oBoot, LicOperationEnum.disconnect, out oError);
        Assert.Equal(9001, ((SALicSrvException)oError).Error);
        var oCleanup = new LicenseCleanupWorker(oServer, TimeSpan.FromMilliseconds(20));
        Thread.Sleep(300);
        oCleanup.OnStop();
        // After the clean-up worker has run, the same key gives 9004 instead of 9001.
        Run(oServer, lKey, oBoot, LicOperationEnum.disconnect, out oError);
        Assert.Equal(9004, ((SALicSrvException)oError).Error);
        oServer.Shutdown();
    }
}
