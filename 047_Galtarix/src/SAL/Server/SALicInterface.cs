/*
 * Exposes the license server as one shared service object that many callers use at the same time.
 * A client obtains a numbered LicConnection through GetLicSrvKey, or implicitly through Execute2,
 * then passes that key and the server's boot Guid to Execute. Execute answers host listings itself
 * and hands every other operation to the matching connection. Each connection is bound to a
 * LicHost chosen by GetLicHost, which reuses hosts by host key or cluster ID, may share one host
 * among sessions from the same machine, and enforces a session limit when a new host is needed.
 * Both tables are guarded by the connection table's SyncRoot, and errors from m_oImp become
 * SALicSrvException values returned as serialized bytes or WCF faults.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Diagnostics;
using System.Net;
using System.Runtime.InteropServices;
using ACLicInf;
using Galtarix.Licensing;
using Galtarix.SAL.Common;
using Galtarix.SAL.Constants;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;
using Galtarix.Shared.RunTime;
using System.Collections.Generic;
using System.ServiceModel;
using System.Linq;
using LicHost = Galtarix.SAL.Server.SALicHost;

namespace Galtarix.SAL.Server
{
    /// <summary>
    /// This class launches and configures the SALicImpLib.dll.
    /// </summary>
    [System.ServiceModel.ServiceBehavior(Namespace = "sal.galtarix.com", InstanceContextMode = System.ServiceModel.InstanceContextMode.Single, ConcurrencyMode = System.ServiceModel.ConcurrencyMode.Multiple)]
    public partial class SALicInterface : MarshalByRefObject, ISALicInterface, ILicInterface, ISALicMetaInterface
    {
        //one per deployment
        private ILicInterfaceImp m_oImp;
        /// <summary>
        /// Created in Init with m_oImp and a five-minute interval, and stopped in Shutdown before
        /// m_oImp is disposed.
        /// </summary>
        private LicenseFlushWorker m_oFlusher;
        /// <summary>
        /// Identifies this server run. Ping and GetLicSrvKey hand it out, and Execute rejects any
        /// call that carries a different value with error 9004 and the ServerRestarted response.
        /// </summary>
        private Guid m_oBootGuid;
        /// <summary>
        /// Maps a session's HostKey string to its LicHost, and one LicHost can sit under several
        /// keys when sessions share it. The table is not synchronized itself, so every access in
        /// this class happens while m_oLicConnHash.SyncRoot is held, including the nested calls
        /// from GetLicHost and RemoveDeadConnections.
        /// </summary>
        protected Hashtable m_oHostHash = new Hashtable(101);
        //multiple
        // first = server key
        private Hashtable m_oLicConnHash = Hashtable.Synchronized(new Hashtable(89));
        /// <summary>
        /// Next connection key to hand out. GetLicSrvKey reads and increments it under
        /// m_oLicConnHash.SyncRoot, so keys run 0, 1, 2 and are not reused while this object lives.
        /// </summary>
        private long m_lLicConnHashKey;
        /// <summary>
        /// Stopped and cleared in Shutdown together with the flusher.
        /// </summary>
        private LicenseCleanupWorker m_oLicConnCleanup;
        // Server version
        private readonly string m_strServerVersion = LicConnection.GetModuleVersion();
        /// <summary>
        /// Limit on hosts that ExceededMaxSessions compares against; going past it requires an
        /// Enterprise or Standard Edition upgrade license.
        /// </summary>
        private int m_nMaxSessionsNonEnterprise;
        /// <summary>
        /// When true, GetLicSrvKey accepts only sessions whose machine name matches this computer's
        /// DNS host name.
        /// </summary>
        private bool m_bIsStandaloneServer;
        /// <summary>
        /// Disposed in Shutdown after m_oImp has been released.
        /// </summary>
        private ManifestActivateLicInterfaceImp m_oActivator;

        /// <summary>
        /// Create Or Get existing SALicImpLib object.
        /// </summary>
        internal SALicInterface()
        {
            // WrapLicSrvException always throws, so any failure while creating the activator or
            // the implementation object makes construction fail with code 9002.
            try
            {
                m_oActivator = new ManifestActivateLicInterfaceImp();
                m_oImp = (CLicInterfaceImp)Activator.CreateInstance(typeof(CLicInterfaceImpClass));
            }
            catch (Exception ex)
            {
                WrapLicSrvException(this, ex, m_oImp, 9002);
            }
        }

        /// <summary>
        /// The flusher is created in the finally block, so it starts even when InitWithoutFlusher
        /// throws, as long as m_oImp exists. The exception still reaches the caller after that.
        /// </summary>
        public void Init(bool bIsStandaloneServer, int nMaxSessionNonEnterprise)
        {
            try
            {
               InitWithoutFlusher(bIsStandaloneServer, nMaxSessionNonEnterprise);
            }
            finally
            {
                if (m_oImp != null)
                {
                    //must happen AFTER InitWithoutFlusher to prevent GetLicensedFeatures from 
                    //being called after InitWithoutFlusher:
                    m_oFlusher = new LicenseFlushWorker(m_oImp, System.TimeSpan.FromMinutes(5));
                }
            }
        }

        /// <summary>
        /// The flusher, the cleanup worker and the background data report are stopped before m_oImp
        /// is disposed and released. ReleaseComObject returns the remaining wrapper reference
        /// count, which the assertion expects to be zero; an implementation that is not a COM
        /// object counts as 0. Nulling the fields makes a repeated call skip the stop and release
        /// steps.
        /// </summary>
        internal void Shutdown()
        {
            if (m_oFlusher != null)
            {
                m_oFlusher.OnStop();
                m_oFlusher = null;
            }
            if (m_oLicConnCleanup != null)
            {
                m_oLicConnCleanup.OnStop();
                m_oLicConnCleanup = null;
            }
            Galtarix.Licensing.DataReport.SALicBackgroundDataReport.Stop();
            DebugConnections();
            if (m_oImp != null)
            {
                m_oImp.Dispose();
                int refCount = Marshal.IsComObject(m_oImp) ? Marshal.ReleaseComObject(m_oImp) : 0;
                Debug.Assert(refCount == 0);
                m_oImp = null;
                m_oActivator.Dispose();
                m_oActivator = null;
            }
        }

        /// <summary>
        /// This backdoor removes expiration from license connection objects.
        /// </summary>
        /// <returns>Always null</returns>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        /// <summary>
        /// Lookup order: an exact HostKey match first, then any host whose key carries the same
        /// cluster ID, then a new or shared host from CreateOrShareLicHost. Only that last case is
        /// stored under this session's HostKey. A host found by cluster ID is returned without
        /// being added under the new key, so the next call with that key scans again.
        /// </summary>
        internal LicHost GetLicHost(SALicSession oSession)
        {
            LicHost oLicHost = null;
            lock (m_oLicConnHash.SyncRoot)
            {
                if (m_oHostHash.Contains(oSession.HostKey))
                {
                    oLicHost = (LicHost)m_oHostHash[oSession.HostKey];
                }
                else
                {
                    oLicHost = FindHostByClusterId(oSession.ClusterID);

                    if (oLicHost == null)
                    {
                        oLicHost = CreateOrShareLicHost(oSession);
                        m_oHostHash.Add(oSession.HostKey, oLicHost);
                    }
                }
            }

            Debug.WriteLine("" + oLicHost.ToString() + " is used for oSession " + oSession.ToString());
            return oLicHost;
        }

        /// <summary>
        /// Each stored key is parsed back into an SALicSession, and cluster IDs are compared
        /// ignoring case; an empty cluster ID never matches. SingleOrDefault throws
        /// InvalidOperationException if two stored keys carry the same cluster ID. The caller must
        /// hold the lock.
        /// </summary>
        LicHost FindHostByClusterId(string clusterId)
        {
            if (!String.IsNullOrEmpty(clusterId))
            {
                return m_oHostHash.Keys
                    .Cast<string>()
                    .Select(key => new { key, session = new SALicSession(key) })
                    .Where(@as => String.Compare(@as.session.ClusterID, clusterId, StringComparison.OrdinalIgnoreCase) == 0)
                    .Select(@as => (LicHost)m_oHostHash[@as.key])
                    .SingleOrDefault();
            }

            return null;
        }

        /// <summary>
        /// Decides whether a new session (no instance, cluster or user) gets its own LicHost or
        /// shares one already created on the same machine. A merge session with SessionID 0 shares
        /// the first same-machine host keyed with a nonzero SessionID. A merge session with a
        /// nonzero SessionID shares the first host keyed with SessionID 0, but only when no
        /// nonzero-SessionID host exists. In every other case a host is created, and new sessions
        /// get the session-limit check first.
        /// </summary>
        LicHost CreateOrShareLicHost(SALicSession oSession)
        {
            // Example: InstanceID 0 with an empty ClusterID and an empty User makes the session
            // new. If any one of these is set, the session is neither counted nor limit-checked.
            var isNew = oSession.InstanceID == 0L && String.IsNullOrEmpty(oSession.ClusterID) && String.IsNullOrEmpty(oSession.User);
            var isMergeNew = oSession.IsMerge && isNew;

            LicHost oLicHost = null;
            string sshKey = "", csshKey = "";
            bool found = false;
            bool foundClientSshHost = false;

            // Counts same-machine hosts that have no cluster and no user. The count is passed on
            // as the current number of sessions to CheckLicenseIfExceededMaxSessions.
            int cshCount = 0;

            //if new client needs to be created, check for existing startup client on same machine
            if (isNew)
            {
                // The count covers every new session, but only merge sessions record candidate
                // keys. Machine names are compared ignoring case.
                foreach (var o in m_oHostHash.Keys)
                {
                    var key = (string)o;
                    var session = new SALicSession(key);
                    if (string.IsNullOrEmpty(session.ClusterID) && string.IsNullOrEmpty(session.User) && String.Compare(oSession.MachineName, session.MachineName, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        cshCount++;
                        if (oSession.IsMerge)
                        {
                            // Only the first matching key of each kind is kept: sshKey for a
                            // stored SessionID of 0, and csshKey for a nonzero one.
                            if (session.SessionID == 0L && !found)
                            {
                                Debug.Assert(oSession.SessionID != 0L, string.Format("Client machine has more than one session(ClientId={0}, ClusterId={1}, HostKey={2}, InstanceId={3}, MachineName={4}, IsMerge={5}", oSession.SessionID, oSession.ClusterID, oSession.HostKey, oSession.InstanceID, oSession.MachineName, oSession.IsMerge));
                                found = true;
                                sshKey = key;
                            }
                            else if (session.SessionID != 0L && !foundClientSshHost)
                            {
                                csshKey = key;
                                foundClientSshHost = true;
                            }
                        }
                    }
                }
            }

            if (isMergeNew)
            {
                if (found)
                {
                    if (foundClientSshHost)
                    {
                        // When both kinds of host exist on the machine, one is subtracted before
                        // the limit check. For example, hosts keyed with SessionID 0 and 5 give
                        // cshCount 2 before this line and 1 after it.
                        cshCount--;
                    }

                    if (oSession.SessionID != 0L && !foundClientSshHost)
                    {
                        //fix bug 9313 : currently server is added when C client connects to a mixed SAL start up and client server
                        //and server is created when s client connects to the C client
                        //server must be shared with the server created for the C client instead of creating new server
                        oLicHost = (LicHost)m_oHostHash[sshKey];
                        Debug.Assert(oLicHost != null, "Server must be found");
                    }
                }
            }

            //create a new host for non-startup clients and new startup application instances
            //or share existing host for same startup instance
            if (isMergeNew && oSession.SessionID == 0L)
            {
                // A startup merge session with SessionID 0 joins the host already created for a
                // nonzero-SessionID client on the same machine.
                if (foundClientSshHost)
                {
                    oLicHost = (LicHost)m_oHostHash[csshKey];
                }
            }

            if (oLicHost == null)
            {
                if (isNew)
                {
                    // Only new sessions are limited. With a limit of 2 and a cshCount of 2, the
                    // next host would be the third, so an Enterprise or Standard Edition upgrade
                    // license must be present or error 9006 is thrown.
                    CheckLicenseIfExceededMaxSessions(cshCount);
                }

                // The host is named after the full session string, and GetLicHost then stores it
                // under the session's HostKey.
                oLicHost = new LicHost(m_oImp, oSession.ToString());

                // A merge client with a nonzero SessionID that found no host on its machine also
                // registers the new host under an extra key made of the machine name plus
                // ",Server". This puts the same LicHost under two keys.
                if (isMergeNew && oSession.SessionID != 0L && !found && !foundClientSshHost)
                {
                    var csshsessionkey = string.Format("{0},Server", oSession.MachineName);
                    m_oHostHash.Add(csshsessionkey, oLicHost);
                }
            }
            return oLicHost;
        }

        private void CheckLicenseIfExceededMaxSessions(int nSessionCount)
        {
            if (ExceededMaxSessions(nSessionCount))
            {
                CheckEnterpriseOrStandardUpgradeLicense();
            }
        }

        /// <summary>
        /// Virtual, so a derived class can replace the check. Either license is enough; error 9006
        /// with RevertToUnlicensed is thrown only when both report that the feature is not
        /// licensed.
        /// </summary>
        protected virtual void CheckEnterpriseOrStandardUpgradeLicense()
        {
            if(!CheckLicense(Constants.SALicenseIds.Enterprise) && !CheckLicense(Constants.SALicenseIds.StandardEditionUpgrade))
            {
                throw new SALicSrvException(this, 9006, SALicClientErrResponseEnum.SALicClientErrResponseRevertToUnlicensed);
            }
        }

        /// <summary>
        /// Counts the session about to be added. With a limit of 3, an existing count of 2 gives 3
        /// and is allowed, while a count of 3 gives 4 and is exceeded. A limit of 0 makes every new
        /// session exceed.
        /// </summary>
        private bool ExceededMaxSessions(int nSessionCount)
        {
            var nNewSessionCount = nSessionCount + 1;
            var bExceeded = nNewSessionCount > m_nMaxSessionsNonEnterprise;
            return bExceeded;
        }

        /// <summary>
        /// Returns true when CheckFeatureLicense returns normally; the value left in nNotExists is
        /// not examined. The error is translated only to read its code. The two codes below yield
        /// false, and any other error rethrows the original exception unchanged.
        /// </summary>
        private bool CheckLicense(Constants.SALicenseIds eLicense)
        {
            try
            {
                var nNotExists = 0;
                m_oImp.CheckFeatureLicense((int)eLicense, ref nNotExists);
                return true;
            }
            catch (Exception ex)
            {
                var ex1 = TranslateToLicSrvException(this, ex, m_oImp);
                var errorCode = ex1.Error;

                const int LSE_IMPLIB_NONSSILICENSE = 8010;
                const int LSE_IMPLIB_NONSCSLICENSE = 8034;

                if (errorCode == LSE_IMPLIB_NONSSILICENSE || errorCode == LSE_IMPLIB_NONSCSLICENSE)
                {
                    return false;
                }
                throw;
            }
        }

        /// <summary>
        /// Takes the lock that guards both tables, since RemoveDeadConnections changes
        /// m_oLicConnHash and, through ClearUnusedHosts, m_oHostHash.
        /// </summary>
        internal void LicConnectionCleanup()
        {
            lock (m_oLicConnHash.SyncRoot)
            {
                RemoveDeadConnections();
            }
        }

        /// <summary>
        /// Connections already flagged dead are dropped. Live connections idle too long are
        /// disposed, have their host released, and are reported together in one event-log entry.
        /// Keys are collected first and removed after the loop because a Hashtable cannot be
        /// changed while it is being enumerated. ClearUnusedHosts takes the same lock again, which
        /// Monitor allows on the same thread.
        /// </summary>
        private void RemoveDeadConnections()
        {
            ArrayList rgoDeadKeys = new ArrayList();
            string strDeadLicHosts = string.Empty;
            foreach (DictionaryEntry de in m_oLicConnHash)
            {
                LicConnection oLic = (LicConnection)de.Value;
                Debug.Assert(oLic != null);
                if (oLic.IsDead)
                {
                    Debug.WriteLine("LicConnection was already marked as dead: " + oLic.ToString());
                    rgoDeadKeys.Add(de.Key);
                }
                else if ((DateTime.Now - oLic.TimeOfLastSuccessfulCall).TotalMinutes > 20)
                {
                    // Example: a last successful call 21 minutes ago gives TotalMinutes 21, which
                    // is over 20, so the connection is closed; one idle for exactly 20 minutes is
                    // kept. The session is taken before Dispose and then used to release the host.
                    strDeadLicHosts = strDeadLicHosts + oLic.ToString() + Environment.NewLine;
                    Debug.WriteLine("LicConnection was INACTIVE: " + oLic.ToString());
                    rgoDeadKeys.Add(de.Key);

                    SALicSession oSession = oLic.Session;
                    oLic.Dispose();
                    ClearUnusedHosts(oSession);
                }
            }
            if (strDeadLicHosts.Length > 0)
            {
                string strMsg = "License hosts hadn't been used for more than 20 minutes. They were likely terminated without closing the connection: " + Environment.NewLine + strDeadLicHosts;
                SAEventLogger.WriteErrorToEventLog("License Server: dead license hosts cleanup. " + strMsg);
            }
            foreach (object Key in rgoDeadKeys)
            {
                m_oLicConnHash.Remove(Key);
            }
            DebugConnections();
        }

        /// <summary>
        /// Writes both tables to the debug output, which has effect only when the DEBUG symbol is
        /// defined. The lock is reentrant, so callers that already hold it can call this method.
        /// </summary>
        private void DebugConnections()
        {
            lock (m_oLicConnHash.SyncRoot)
            {
                Debug.WriteLine("\nNumber of LicConnections:" + m_oLicConnHash.Count);
                foreach (DictionaryEntry de in m_oLicConnHash)
                {
                    LicConnection oLic = (LicConnection)de.Value;
                    Debug.Assert(oLic != null);
                    Debug.WriteLine("\t" + oLic.ToString());
                }
                Debug.WriteLine("\nNumber of LicHosts:" + m_oHostHash.Count);
                foreach (DictionaryEntry de in m_oHostHash)
                {
                    LicHost oLicHost = (LicHost)de.Value;
                    Debug.Assert(oLicHost != null);
                    Debug.WriteLine("\t" + oLicHost.ToString() + " for session" + de.Key.ToString());
                }
            }
        }

        /// <summary>
        /// Called by a client to establish a licensing connection (LicConnection) to the License server.
        /// </summary>
        public byte[] GetLicSrvKey(string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid)
        {
            // The boot Guid is handed out first, so the caller receives it even when the attempt
            // fails. On success the method returns null with lLicServerKey set. On failure it
            // returns the serialized SALicSrvException and leaves lLicServerKey unchanged.
            oBootGuid = m_oBootGuid;
            Debug.Assert(strHost != null);
            Debug.Assert(strName != null);
            try
            {
                var oSession = new SALicSession(strHost);
                // A standalone server serves only its own machine. The session's machine name must
                // equal this computer's DNS name, ignoring case, or error 9003 with
                // RevertToUnlicensed is raised.
                if (m_bIsStandaloneServer)
                {
                    var localHost = string.Empty;
                    try
                    {
                        // GetHostEntry normally gives the fully qualified name. If resolution
                        // throws, the plain host name is used for the comparison instead.
                        localHost = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName()).HostName;
                    }
                    catch (Exception)
                    {
                        localHost = System.Net.Dns.GetHostName();
                    }

                    if (!oSession.MachineName.Equals(localHost, StringComparison.OrdinalIgnoreCase))
                    {
                        throw new SALicSrvException(this, 9003, SALicClientErrResponseEnum.SALicClientErrResponseRevertToUnlicensed);
                    }
                }
                // The host is resolved before the connection is built. A session-limit failure in
                // CreateOrShareLicHost therefore ends the call here, before any key is consumed.
                LicHost oLicHost = GetLicHost(oSession);
                LicConnection oLic = new LicConnection(m_oImp,
                                        oLicHost,
                                        oSession,
                                        strName + "-" + m_lLicConnHashKey.ToString() + "-");

                lock (m_oLicConnHash.SyncRoot)
                {
                    // Only the first connection since construction writes the informational event
                    // with code 9005.
                    if (0 == m_lLicConnHashKey)
                    {
                        SALicSrvException oDebugMe = new SALicSrvException(this, 9005, SALicClientErrResponseEnum.SALicClientErrResponseNoError);
                        SAEventLogger.WriteToEventLog(oDebugMe.Message, EventLogEntryType.Information);
                    }

                    Debug.WriteLine("LicConnection created: " + oLic.ToString() + " Key:" + m_lLicConnHashKey);

                    m_oLicConnHash.Add(m_lLicConnHashKey, oLic);

                    // Key example: with m_lLicConnHashKey at 4, the connection is stored under 4,
                    // the counter becomes 5, and the caller receives 4.
                    m_lLicConnHashKey += 1;
                    lLicServerKey = m_lLicConnHashKey - 1;
                }
            }
            catch (Exception oException)
            {
                // Every failure, including 9003 and the session-limit error, is translated to
                // SALicSrvException and returned serialized instead of being thrown. This byte
                // array is how callers across the service boundary receive errors.
                byte[] oByte = SALicObjectSerializer.SerializeObject(TranslateToLicSrvException(this, oException, m_oImp));
                return oByte;
            }
            return null;
        }

        /// <summary>
        /// Returns null on success, with results in oReturn and oRefArgArray, or a serialized
        /// exception otherwise. The boot Guid check runs before any key lookup, so calls from an
        /// earlier server run fail with the ServerRestarted response.
        /// </summary>
        public byte[] Execute(long lLicServerKey, Guid oBootGuid, LicOperationEnum eOperation, object[] oArgArray, ref object oReturn, ref object[] oRefArgArray)
        {
            if (oBootGuid.CompareTo(m_oBootGuid) != 0)
            {
                return SALicObjectSerializer.SerializeObject(new SALicSrvException(this, 9004, SALicClientErrResponseEnum.SALicClientErrResponseServerRestarted));
            }

            try
            {
                // hosts and connected_stations are server-wide queries answered without a
                // connection, so any key works for them. connected_stations returns its list
                // serialized into oReturn. Errors from these branches come from
                // ThrowLicSrvException and are serialized as thrown.
                switch (eOperation)
                {
                    case LicOperationEnum.hosts:
                        {
                            oReturn = GetLicHosts();
                            return null;
                        }
                    case LicOperationEnum.connected_stations:
                        {
                            oReturn = SALicObjectSerializer.SerializeObject(GetConnectedStationLicenses().ToArray());
                            return null;
                        }
                    default:
                        break;
                }
            }
            catch (Exception oException)
            {
                byte[] oByte = SALicObjectSerializer.SerializeObject(oException);
                return oByte;
            }

            // The key must arrive as a long to match how GetLicSrvKey boxed it. An unknown key,
            // such as one removed by cleanup, yields null and leads to the ServerRestarted
            // response below.
            LicConnection oLic = (LicConnection)m_oLicConnHash[lLicServerKey];
            Debug.Assert(oLic != null, "The License-Key is not set right");
            if (oLic != null)
            {
                byte[] retByte = oLic.Execute(eOperation, oArgArray, ref oReturn, ref oRefArgArray);
                // After a disconnect, the connection's host is released if no other live
                // connection uses its HostKey.
                if (eOperation == LicOperationEnum.disconnect)
                {
                    ClearUnusedHosts(oLic.Session);
                    DebugConnections();
                }
                // For a diagnostic report, the ArrayList passed in oRefArgArray[0] gets one
                // ServerData entry. That entry holds either the current host list or an empty list
                // plus the exception, and oRefArgArray is then replaced by the list's items.
                if (eOperation == LicOperationEnum.diagnostic_report)
                {
                    ArrayList al = oRefArgArray[0] as ArrayList;
                    if (al != null)
                    {
                        try
                        {
                            var licHosts = GetLicHosts();
                            al.Add(new ServerData(licHosts));
                        }
                        catch (Exception ex)
                        {
                            al.Add(new ServerData(new string[] { }) { Exception = ex });
                        }

                        oRefArgArray = al.ToArray();
                    }
                }
                return retByte;
            }
            byte[] oByte1 = SALicObjectSerializer.SerializeObject(new SALicSrvException(this, 9004, SALicClientErrResponseEnum.SALicClientErrResponseServerRestarted));
            return oByte1;
        }

        /// <summary>
        /// Checks if there are any active instances of LicConnection that reference the
        /// session referred to in oSession.
        /// If not, then it removes the LicHost from the HostHash, as clean up.
        /// </summary>
        private void ClearUnusedHosts(SALicSession oSession)
        {
            // HostKeys are compared ignoring case, and connections flagged dead do not count as
            // users. Only the entry under the session's own HostKey is removed; other keys that
            // point to the same LicHost stay.
            lock (m_oLicConnHash.SyncRoot)
            {
                bool bIsInUse = false;
                foreach (DictionaryEntry de in m_oLicConnHash)
                {
                    LicConnection oLic = (LicConnection)de.Value;
                    Debug.Assert(oLic != null);
                    if (!oLic.IsDead && oLic.Session.HostKey.Equals(oSession.HostKey, StringComparison.OrdinalIgnoreCase))
                    {
                        bIsInUse = true;
                        break;
                    }
                }
                if (!bIsInUse && m_oHostHash.ContainsKey(oSession.HostKey))
                {
                    Debug.WriteLine("LicHost: " + m_oHostHash[oSession.HostKey] + " is removed from active hosts for " + oSession.ToString());
                    m_oHostHash.Remove(oSession.HostKey);
                    DebugConnections();
                }
            }
        }

        /// <summary>
        /// Allows the client to test if the License Server is still alive.
        /// </summary>
        /// <returns>
        /// A Guid that is set during object construction.
        /// </returns>
        public Guid Ping()
        {
            return m_oBootGuid;
        }

        /// <summary>
        /// Returns a list of all hosts with active connections
        /// </summary>
        /// <returns>Array of host names</returns>
        private string[] GetLicHosts()
        {
            // A live local connection adds its machine name once, and only if it holds at least
            // one license. Remote clients reported by m_oImp are added by client ID once per held
            // count, without de-duplication. For example, a remote client with counts 2 and 1 on
            // two features appears three times.
            try
            {
                StringCollection hostNames = new StringCollection();

                lock (m_oLicConnHash.SyncRoot)
                {
                    foreach (DictionaryEntry de in m_oLicConnHash)
                    {
                        var oLic = (LicConnection)de.Value;
                        Debug.Assert(oLic != null);

                        if (oLic.IsDead == false)
                        {
                            if (oLic.GetNumHeldLicenses() > 0)
                            {
                                var hostName = oLic.GetMachineName();
                                if (!hostNames.Contains(hostName))
                                {
                                    hostNames.Add(hostName);
                                }
                            }
                        }
                    }
                }

                // This loop runs outside the lock because it reads only m_oImp.
                for (int i = 0, nClientCount = m_oImp.GetRemoteClientCount(); i < nClientCount; i++)
                {
                    var oRemoteMachineName = "";
                    var oRemoteClientID = "";
                    var oRemoteProductVersion = "";
                    var nRemoteClientFeature = 0;
                    var nRemoteCount = 0;
                    m_oImp.GetRemoteClientInfo(i, ref oRemoteMachineName, ref oRemoteClientID,
                                                 ref oRemoteProductVersion);
                    for (int j = 0, nFeatureCount = m_oImp.GetRemoteClientFeatureCount(oRemoteMachineName, oRemoteProductVersion); j < nFeatureCount; j++)
                    {
                        m_oImp.GetRemoteClientFeature(oRemoteMachineName, oRemoteProductVersion, j,
                                                        ref nRemoteClientFeature, ref nRemoteCount);
                        while (nRemoteCount-- > 0)
                        {
                            hostNames.Add(oRemoteClientID);
                        }
                    }
                }

                string[] oHostArray = new string[hostNames.Count];
                hostNames.CopyTo(oHostArray, 0);
                return oHostArray;
            }
            catch (Exception ex1)
            {
                // ThrowLicSrvException always throws, so the return below is never reached.
                ThrowLicSrvException(this, ex1, m_oImp);
            }
            return null;
        }

        /// <summary>
        /// Returns a list of all hosts with active connections
        /// </summary>
        /// <returns>List of IConnectedStationLicense instances</returns>
        internal List<IConnectedStationLicense> GetConnectedStationLicenses()
        {
            try
            {
                var result = new List<IConnectedStationLicense>();

                lock (m_oLicConnHash.SyncRoot)
                {
                    //to prevent merged threads to be displayed as different items
                    var hostKeys = new Dictionary<LicHost, string>();
                    // Connections that share one LicHost are folded into one entry. The stored
                    // HostKey is rebuilt with the distinct machine names joined by commas, keeping
                    // the other session fields of the first key seen. For example, a host first
                    // seen from A and then used from B ends up keyed for machine "A,B".
                    foreach (DictionaryEntry de in m_oLicConnHash)
                    {
                        var oLic = (LicConnection)de.Value;
                        Debug.Assert(oLic != null);

                        if (oLic.IsDead == false)
                        {
                            if (!hostKeys.ContainsKey(oLic.LicHost))
                                hostKeys.Add(oLic.LicHost, oLic.Session.HostKey);
                            else
                            {
                                var key = hostKeys[oLic.LicHost];
                                var sal = new SALicSession(key);
                                var cm = sal.MachineName.Split(new[] { ',' }).ToList();
                                cm.Add(oLic.Session.MachineName);
                                var sn = new SALicSession(string.Join(",", cm.Distinct()), sal.SessionID, sal.InstanceID, sal.IsMerge, sal.ClusterID, sal.User);
                                if (key != oLic.Session.HostKey)
                                    hostKeys[oLic.LicHost] = sn.HostKey;
                            }
                        }
                    }
                    foreach (var licHostKey in hostKeys)
                    {
                        // Each LicHost reports its station licenses under its possibly merged key.
                        result.AddRange((licHostKey.Key as LicHost).GetConnectedStationLicenses(licHostKey.Value));
                    }
                }

                for (int i = 0, nClientCount = m_oImp.GetRemoteClientCount(); i < nClientCount; i++)
                {
                    var oRemoteMachineName = "";
                    var oRemoteClientID = "";
                    var oRemoteProductVersion = "";
                    var nRemoteClientFeature = 0;
                    var nRemoteCount = 0;
                    m_oImp.GetRemoteClientInfo(i, ref oRemoteMachineName, ref oRemoteClientID,
                                                 ref oRemoteProductVersion);
                    for (int j = 0, nFeatureCount = m_oImp.GetRemoteClientFeatureCount(oRemoteMachineName, oRemoteProductVersion); j < nFeatureCount; j++)
                    {
                        m_oImp.GetRemoteClientFeature(oRemoteMachineName, oRemoteProductVersion, j,
                                                        ref nRemoteClientFeature, ref nRemoteCount);
                        // Each feature of each remote client becomes one ClientStation entry
                        // carrying its license name and count.
                        result.Add(new SALicConnectedStationLicense(oRemoteClientID, nRemoteClientFeature,
                          m_oImp.GetSystemLicenseName(nRemoteClientFeature), nRemoteCount,
                          ConnectedStationType.ClientStation));
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                ThrowLicSrvException(this, ex, m_oImp);
            }
            return null;
        }

        //=========================
        // Plumbing Service facade
        //=========================

        public void GetLicSrvKeyWithException(string strHost, string strName, ref long lLicServerKey,
           ref Guid oBootGuid, ref SALicSrvExceptionWcf retEx)
        {
            // Turns GetLicSrvKey's byte-array error convention into an exception object that WCF
            // can carry. retEx stays null on success, and the cast below holds because
            // GetLicSrvKey serializes only SALicSrvException.
            retEx = null;

            byte[] arr = GetLicSrvKey(strHost, strName, ref lLicServerKey, ref oBootGuid);

            if (arr != null)
            {
                var exH = (SALicSrvException)SALicObjectSerializer.DeserializeObject(arr);
                retEx = new SALicSrvExceptionWcf(exH);
            }
        }

        /// <summary>
        /// Same conversion for Execute. An error that is not an SALicSrvException is wrapped with
        /// code 7002 and the GotException response.
        /// </summary>
        public void ExecuteWithException(long lLicServerKey, Guid oBootGuid, int eOperation, object[] oArgArray, ref object oReturn,
           ref object[] oRefArgArray, ref SALicSrvExceptionWcf retEx)
        {
            retEx = null;

            byte[] arr = this.Execute(lLicServerKey, oBootGuid, (LicOperationEnum)eOperation, oArgArray, ref oReturn,
                ref oRefArgArray);

            if (eOperation == (int)LicOperationEnum.hosts || eOperation == 850)
            {
                // For the hosts operation, the string array is moved from oReturn into
                // oRefArgArray and oReturn is cleared.
                oRefArgArray = (string[])oReturn;
                oReturn = null;
            }

            if (arr != null)
            {
                var ex = (Exception)SALicObjectSerializer.DeserializeObject(arr);

                SALicSrvException exH = null;
                if (!(ex is SALicSrvException))
                {
                    exH = new SALicSrvException(this, 7002,
                       SALicClientErrResponseEnum.SALicClientErrResponseGotException, ex);
                }
                else
                {
                    exH = (SALicSrvException)ex;
                }

                retEx = new SALicSrvExceptionWcf(exH);
            }
        }

        /// <summary>
        /// Performs one operation per call: clock check, optional connect, the operation, then
        /// optional disconnect. A key of -1 means no connection exists yet, so one is created and
        /// any failure is raised as a fault. If the operation fails on a connection made in this
        /// same call, that connection is disconnected regardless of bDisposeConnection.
        /// </summary>
        public Object Execute2(string strHost, string strName, ref long lLicServerKey,
             ref Guid oBootGuid, DateTime clientDate, LicOperationEnum eOperation, bool bDisposeConnection,
             Object[] oArgArray, ref Object[] oRefArgArray)
        {
            ValidateDateDiff(clientDate);

            bool bFirstTime = false;

            if (lLicServerKey == -1)
            {
                SALicSrvExceptionWcf retEx = null;
                GetLicSrvKeyWithException(strHost, strName, ref lLicServerKey, ref oBootGuid, ref retEx);

                if (retEx != null)
                {
                    throw new FaultException<SALicSrvExceptionWcf>(retEx);
                }

                bFirstTime = true;
            }
            try
            {
                return this.ExecuteWithFaultException(lLicServerKey, oBootGuid, eOperation, oArgArray, ref oRefArgArray);
            }
            catch
            {
                if (bFirstTime) // only desconnect immediately with problems for first connection.
                {
                    bDisposeConnection = true;
                }
                throw;
            }
            finally
            {
                // The disconnect goes through the same fault path, so a failing disconnect raises
                // its own fault. Afterwards lLicServerKey is reset to -1 for the caller's next
                // call.
                if (bDisposeConnection)
                {
                    object[] tmpArr = null;
                    this.ExecuteWithFaultException(lLicServerKey, oBootGuid, LicOperationEnum.disconnect, null, ref tmpArr);
                    lLicServerKey = -1;
                }
            }
        }

        /// <summary>
        /// Returns the version that LicConnection.GetModuleVersion gave when the field was
        /// initialized.
        /// </summary>
        public String GetServerVersion()
        {
            return m_strServerVersion;
        }

        /// <summary>
        /// Converts the retEx convention into a thrown FaultException, so Execute2 can rely on try,
        /// catch and finally.
        /// </summary>
        private Object ExecuteWithFaultException(long lLicServerKey, Guid oBootGuid, LicOperationEnum eOperation,
           Object[] oArgArray, ref Object[] oRefArgArray)
        {
            SALicSrvExceptionWcf retEx = null;
            Object oReturn = null;

            this.ExecuteWithException(lLicServerKey, oBootGuid, (int)eOperation, oArgArray, ref oReturn, ref oRefArgArray,
               ref retEx);

            if (retEx != null)
            {
                throw new FaultException<SALicSrvExceptionWcf>(retEx);
            }

            return oReturn;
        }

        /// <summary>
        /// Both times are converted to UTC before subtracting, so time zones do not shift the
        /// result. TimeSpan.Days truncates, so a gap of 2 days 23 hours passes and one of 3 days
        /// fails, in either direction because of Math.Abs. The fault carries code 7003 and both
        /// dates as text.
        /// </summary>
        private static void ValidateDateDiff(DateTime clientDate)
        {
            const int ALLOWED_DAYS_DIFFERENCE = 2;

            var diff = DateTime.Now.ToUniversalTime() - clientDate.ToUniversalTime();

            var diffHrs = Math.Abs(diff.Days);
            if (diffHrs > ALLOWED_DAYS_DIFFERENCE)
            {
                var retEx = new SALicSrvExceptionWcf
                {
                    Error = 7003,
                    Message = DateTime.Now.ToShortDateString() + " " + clientDate.ToShortDateString()
                };

                throw new FaultException<SALicSrvExceptionWcf>(retEx);
            }
        }

        /// <summary>
        /// On success the operation must leave a serialized SALicenseInfo in oReturn as a byte
        /// array; anything else produces a generic error. On failure, only SALicSrvException
        /// payloads keep their code and details, and every other payload gets a generic message.
        /// </summary>
        public void GetLicenseInfo(long lLicServerKey, Guid oBootGuid, int eOperation, object[] oArgArray, ref object oReturn,
          ref object[] oRefArgArray, ref SALicenseInfo licInfo, ref SALicSrvExceptionWcf retEx)
        {
            byte[] arr = Execute(lLicServerKey, oBootGuid, (LicOperationEnum)eOperation, oArgArray, ref oReturn, ref oRefArgArray);

            if (arr == null)
            {
                object obj = SALicObjectSerializer.DeserializeObject(oReturn as byte[]);
                if (obj is SALicenseInfo)
                {
                    licInfo = (SALicenseInfo)obj;
                    retEx = null;
                    return;
                }
                retEx = new SALicSrvExceptionWcf();
                retEx.Message = "Internal error occurred while sending the license data from the server."; //No need to localize this message since its an internal case.
                licInfo = null;
                Debug.Assert(false, "Internal error occurred while sending the license data from the server."); //No need to localize this message since its an internal case.
                return;
            }
            else
            {
                object obj = SALicObjectSerializer.DeserializeObject(arr);
                if (obj is SALicSrvException)
                {
                    retEx = new SALicSrvExceptionWcf((SALicSrvException)obj);
                    licInfo = null;
                    return;
                }
                retEx = new SALicSrvExceptionWcf();
                retEx.Message = "SAL Internal Exception while sending the license data from the server."; //No need to localize this message since its an internal case.
                licInfo = null;
                Debug.Assert(false, "Internal error occurred while sending the license data from the server. "); //No need to localize this message since its an internal case.
            }
        }

        //============================
        // Error handling and Support
        //============================

        private static SALicClientErrResponseEnum DetermineClientResponse(ILicInterfaceImp oImp, int eError)
        {
            // The response is RevertToUnlicensed when CheckForBackgroundException on the
            // implementation throws, and GotException otherwise.
            SALicClientErrResponseEnum eResponse = SALicClientErrResponseEnum.SALicClientErrResponseGotException;

            if (eResponse == SALicClientErrResponseEnum.SALicClientErrResponseGotException)
            {
                try
                {
                    oImp.CheckForBackgroundException();
                }
                catch
                {
                    eResponse = SALicClientErrResponseEnum.SALicClientErrResponseRevertToUnlicensed;
                }
            }

            return eResponse;
        }

        private static int GetLicSrvError(int nComErrorCode)
        {
            // Keeps the low 16 bits of the COM error code. For example, an HRESULT of 0x80041F4A
            // leaves 0x1F4A, which is 8010 and inside 8000–9999, so 8010 is returned. A value
            // whose low bits fall outside that range returns 0.
            int nSalError = (nComErrorCode & 0xFFFF);
            if (nSalError >= 8000 && nSalError <= 9999)
            {
                return nSalError;
            }

            return 0;
        }

        // Use this to translate a COMException into a SA exception.
        private static SALicSrvException TranslateToLicSrvException(object oSource, Exception oException, ILicInterfaceImp oImp)
        {
            // An SALicSrvException passes through unchanged. A COM error whose low bits fall in
            // 8000–9999 keeps that code, with a response from DetermineClientResponse. Other COM
            // errors become 9000, and all remaining exceptions become 9001 with the original as
            // the inner exception; both of these use RevertToUnlicensed.
            if (oException is SALicSrvException)
            {
                return (SALicSrvException)oException;
            }
            else if (oException is COMException)
            {
                COMException tmp = (COMException)oException;
                int nLicSrvError = GetLicSrvError(tmp.ErrorCode);
                if (nLicSrvError > 0)
                {
                    SALicClientErrResponseEnum response = DetermineClientResponse(oImp, nLicSrvError);

                    return new SALicSrvException(oSource, nLicSrvError, response, tmp.Message, "");
                }
                else
                {
                    return new SALicSrvException(oSource, 9000,
                      SALicClientErrResponseEnum.SALicClientErrResponseRevertToUnlicensed, nLicSrvError.ToString() + " " + tmp.Message);
                }
            }
            else
            {
                return new SALicSrvException(oSource, 9001,
                   SALicClientErrResponseEnum.SALicClientErrResponseRevertToUnlicensed, oException);
            }
        }

        public static void ThrowLicSrvException(object oSource, Exception oException, ILicInterfaceImp oImp)
        {
            // Never returns normally, which is why callers can place unreachable returns after it.
            throw TranslateToLicSrvException(oSource, oException, oImp);
        }

        /// <summary>
        /// Use this to generated a new exception of the type "SALicServerException".  This function should only be
        /// called when calling the function from Initialization.
        /// </summary>
        /// <param name="oSource">Instance of the class object that contains method that generated this exception.</param>
        /// <param name="oException">Exception returned from functions that were called.</param>
        /// <param name="nCode">New Exception Code.</param>
        internal static void WrapLicSrvException(object oSource, Exception oException, ILicInterfaceImp oImp, int nCode)
        {
            // Always throws a new SALicSrvException carrying nCode, unlike
            // TranslateToLicSrvException, which keeps the original code. The original code
            // survives only in the message text. The client response is kept from an
            // SALicSrvException, derived for COM errors whose code is in range, and otherwise left
            // as RevertToUnlicensed.
            string strMessage;
            SALicClientErrResponseEnum response = SALicClientErrResponseEnum.SALicClientErrResponseRevertToUnlicensed;

            if (oException is SALicSrvException)
            {
                SALicSrvException tmp = (SALicSrvException)oException;
                strMessage = tmp.Error + " " + tmp.Source + " " + tmp.Message;
                response = tmp.ClientResponse;
            }
            else if (oException is COMException)
            {
                COMException tmp = (COMException)oException;
                strMessage = tmp.ErrorCode + " " + tmp.Source + " " + tmp.Message;
                int nLicSrvError = GetLicSrvError(tmp.ErrorCode);
                if (nLicSrvError > 0)
                {
                    response = DetermineClientResponse(oImp, nLicSrvError);
                }
            }
            else
            {
                strMessage = oException.Source + " " + oException.Message;
            }
            throw new SALicSrvException(oSource, nCode, response, strMessage);
        }

        /// <summary>
        /// Created once when the type is initialized, before the first instance is constructed, and
        /// separate from each instance's m_oActivator.
        /// </summary>
        private static ManifestActivateLicInterfaceImp sm_oActivator =
           new ManifestActivateLicInterfaceImp();
    }
}
