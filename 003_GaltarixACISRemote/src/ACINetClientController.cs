/*
 * Chooses which central-site web client a remote station talks to, using a cache of clients built
 * from the central-site rows in the system database. InitCentralSiteCache fills an ArrayList of
 * ACINetClient objects, GUID and URL dictionaries that hold positions in that list, and a
 * SortedList of sites with a positive priority. With no priorities, the current site is a URL kept
 * in a text file in the local folder and shared by processes under a machine-wide named mutex, and
 * the next site is picked round robin. Otherwise sites are tried in priority order.
 * NextAciNetClient runs that search on a worker thread that pings each candidate under a
 * configurable time limit. Init must run before any lookup, because it loads site info, the cache,
 * the current site and the time limit in that order.
 */
using System;
using System.Timers;
using System.Threading;
using System.Collections.Generic;
using System.Collections;
using System.Runtime.InteropServices;
using System.IO;
using System.Security.Principal;

using Galtarix.ACIS.ACISInterface;
using Galtarix.AbsDB;
using Galtarix.RENLETEC.Configuration;
using Galtarix.ACIS.ACISConfiguration;
using Galtarix.IKdoLib;
using Galtarix.CaptureDataObjects;
using Galtarix.ACConfiguration;
using Galtarix.RENLETEC.Log;
using Galtarix.RENLETEC.Xml;

namespace Galtarix.ACIS.Remote
{
	#region Class: ACINetClientController

	/// <summary>
	/// With ClassInterfaceType.None, COM callers reach this class only through
	/// IACINetClientController; the fixed GUID keeps its COM registration stable.
	/// </summary>
	[Guid("0FF866DC-C54F-4b6a-8BB3-02B0C02020E0"),
	ClassInterface(ClassInterfaceType.None),
	ComVisible(true)]
    public class ACINetClientController: IACINetClientController, IDisposable
	{
        #region embedded classes

        internal class UrlString
        {
            string m_strUrl = string.Empty;

            internal UrlString()
            {
                // The default instance holds an empty string with no slash, so it matches no
                // stored URL; the string constructor turns "" into "/".
                m_strUrl = string.Empty;
            }

            internal UrlString(string strUrl)
            {
                // Adds the suffix only when it is missing, so a URL that already ends in "/" is
                // stored unchanged rather than as "//".
                if (!strUrl.EndsWith(cm_strUrlSuffix))
                    strUrl += cm_strUrlSuffix;

                m_strUrl = strUrl;
            }

            public override string ToString()
            {
                return m_strUrl;
            }

            public override bool Equals(object obj)
            {
                // Compares against the ToString of any object, so a UrlString equals another
                // UrlString, or a plain string, with the same text; GetHashCode uses the same
                // text, which keeps dictionary lookups consistent.
                string strUri = obj.ToString();
                return (m_strUrl == strUri);
            }

            public override int GetHashCode()
            {
                return m_strUrl.GetHashCode();
            }
        }

        #endregion

        #region private constants

        const string cm_AcisElement = "ACIServer";
        const string cm_AcisFindSiteTimeout = "AlternateSiteTimeout";
        const string cm_TimeoutAttribute = "TimeoutSeconds";
        const string cm_strUrlSuffix = "/";
        /// <summary>
        /// The retry loop in GetNextAciNetClientFromList runs from 0 up to and including this
        /// value, so it makes three passes.
        /// </summary>
        const int cm_nMaxTries = 2;
        /// <summary>
        /// The "Global\" prefix puts the mutex in the machine-wide namespace, so every process on
        /// the station serializes its access to the current-site file.
        /// </summary>
        const string cm_CentralSiteMonitorMutex = "Global\\CentralSiteMonitor";

        #endregion

        #region private member variables

        //the itemreference to the primary central site in the m_oAciNetClients arraylist
        private Guid m_oPrimaryCentralSiteGUID;
        //the current item in the m_oAciNetClients arraylist
        private UrlString m_strCurrentURL;
        //a list of all possible alternate connections sorted on their priority
        private SortedList<int, AcisRCentralSite> m_PriorityList;

		/// <summary>
		/// Holds ACINetClient objects in the order the database returns the rows. Both indexers
		/// store positions in this list, so they must be rebuilt together with it.
		/// </summary>
		private ArrayList m_oAciNetClients;
        //an indexer for the m_oAciNetClients arraylist based on the guid of the site
        private Dictionary<Guid, int> m_oSiteGUIDIndexer;
        //an indexer for the m_oAciNetClients arraylist based on the url of the site
        private Dictionary<UrlString, int> m_oUrlIndexer;

        /// <summary>
        /// Created on first use by AuthAciNetClient and kept apart from the cached site list and
        /// indexers.
        /// </summary>
        private IACINetClient m_oAuthAciNetClient;

        private KdoDatabase m_oACSysDB;

        private readonly string cm_strActivatePassword;

        #endregion
        //////////////////////////////////////////////////////////////////

        #region ction/dtion

        public ACINetClientController()
		{
            this.m_PriorityList = new SortedList<int, AcisRCentralSite>();
			// Set on the database object before its first Open in ACSysDB.
			this.cm_strActivatePassword = "<ACTIVATE_PASSWORD>";
			this.cm_strCentralSiteDir = Galtarix.RENLETEC.Configuration.AscentInfo.LocalPath;
			this.cm_strCentralSiteFile = "CurrentAcisCentralSite.txt";
			this.m_strSiteName = "";
			this.m_strStationID = "";
            System.Guid oGuid = Guid.Empty;
            this.m_strSiteGUID = oGuid.ToString();
            // Time limit in seconds for NextAciNetClient; InitSiteListTraversalTime replaces it
            // only with a positive configured value.
            this.m_lSiteListTraversalTime = 270;

            this.m_oSiteGUIDIndexer = new Dictionary<Guid, int>();
            this.m_oUrlIndexer = new Dictionary<UrlString, int>();

            // Full path of the file that records the URL of the central site currently in use.
            m_strCurrentCentralSiteFile = Path.Combine(cm_strCentralSiteDir, cm_strCentralSiteFile);
		}
		#endregion	// ction/dtion
        //////////////////////////////////////////////////////////////////

        #region Public properties
        public string PrimaryURL
        {
            get
            {
                IACINetClient oAciNetClient = this.PrimaryAciNetClient;
                if (oAciNetClient != null)
                {
                    return oAciNetClient.URL;
                }
                return string.Empty ;
            }
        }

        public bool CanUseAlternateSites
        {
            get
            {
                // True only when no site has a priority above zero; the round-robin path through
                // the current-site file is then used instead of the priority list.
                return (m_PriorityList.Count == 0);
            }
        }

        public IACINetClient PrimaryAciNetClient
        {
            get
            {
                return GetAciNetClientByIndex(m_oPrimaryCentralSiteGUID, this.m_oSiteGUIDIndexer);
            }
        }

        public IACINetClient CurrentAciNetClient
        {
            get
            {
                try
                {
                    // The mutex is held so that reading, and possibly creating, the current-site
                    // file does not overlap another process writing it.
                    this.SeizeMutex();

                    if (this.CanUseAlternateSites)
                    {
                        // Refreshes the cached current URL from the file, because another process
                        // may have moved to a different site since this one last read it.
                        m_strCurrentURL = ReadCurrentCentralSite();
                        // Returns null when the URL in the file matches no cached client.
                        return GetAciNetClientByIndex(m_strCurrentURL, this.m_oUrlIndexer);
                    }
                    else
                    {
                        // Priority mode uses the site whose priority key is 1; the SortedList
                        // indexer throws KeyNotFoundException when no row has priority 1.
                        return GetAciNetClientByIndex(this.m_PriorityList[1].SiteGuid, this.m_oSiteGUIDIndexer);
                    }
                }
                finally
                {
                    this.ReleaseMutex(); ;
                }
            }
        }

        public IACINetClient NextAciNetClient
        {
            get
            {
                // Shared between this thread and the worker: the worker sets Data or Exception,
                // and they are read only after Join returns.
                ACINetClientParam oACINetClientData = new ACINetClientParam();
                Thread oWorkerThread = new Thread(new ParameterizedThreadStart(SelectNextAciNetClientToUse));
                oWorkerThread.Start(oACINetClientData);

                // Waits m_lSiteListTraversalTime seconds (270 by default). Interrupt takes effect
                // when the worker next blocks, such as in its Thread.Sleep, and the worker
                // swallows the resulting ThreadInterruptedException.
                if (!oWorkerThread.Join(TimeSpan.FromSeconds(m_lSiteListTraversalTime)))
                {
                    oWorkerThread.Interrupt();
                    throw new System.TimeoutException(ACINetworkControllerRes.TimeoutConnection);
                }

                if (oACINetClientData.Exception != null)
                {
                    // Rethrows the worker's failure on the calling thread, for example
                    // AllConnectionsFailed from GetNextRoundRobinConnection.
                    throw oACINetClientData.Exception;
                }

                if (oACINetClientData.Data != null)
                {
                    return oACINetClientData.Data;
                }

                // Reached when the worker ended without a client, which happens after an
                // interrupt.
                throw new Exception(ACINetworkControllerRes.NoCentralSitesFound);
            }
        }

        public IACINetClient AuthAciNetClient
        {
            get 
            {
                // Built lazily with the parameterless constructor, so it carries none of the site
                // info copied into the cached clients.
                if (this.m_oAuthAciNetClient == null)
                {
                    this.m_oAuthAciNetClient = new ACINetClient();
                }

                return this.m_oAuthAciNetClient;
            }
        }
        #endregion
        private void SelectNextAciNetClientToUse(object oACINetClientData)
        {
            ACINetClientParam oACINetParam = (ACINetClientParam)oACINetClientData;
            // Clear runs first, so Data and Exception start unset on each run.
            oACINetParam.Clear();

            try
            {
                // Priorities are walked as keys 1, 2, 3… and wrap back to 1 after
                // m_PriorityList.Count; with three prioritized sites the order is 1, 2, 3, 1, and
                // so on until a ping succeeds. In round-robin mode the number is ignored.
                int nPriorityToUse = 1;
                while (Thread.CurrentThread.ThreadState != (ThreadState.StopRequested | ThreadState.AbortRequested))
                {
                    if (nPriorityToUse > m_PriorityList.Count)
                    {
                        nPriorityToUse = 1;
                    }

                    ACINetClient oACINetClient = GetNextAciNetClientFromList(nPriorityToUse);
                    // Only a client whose web server answers the ping is returned; otherwise the
                    // loop moves to the next priority.
                    if (oACINetClient.PingWebServer() == true)
                    {
                        oACINetParam.Data =  oACINetClient;
                        break;
                    }

                    nPriorityToUse++;
                    // The short sleep gives Interrupt from NextAciNetClient a point where it can
                    // stop the loop.
                    Thread.Sleep(1);
                }
            }
            catch (ThreadInterruptedException)
            {
            }
            catch (Exception exception)
            {
                // Recorded instead of thrown, because an exception on a worker thread would not
                // reach the caller waiting in Join.
                oACINetParam.Exception = exception;
            }
        }

        #region private methods

        private ACINetClient GetNextAciNetClientFromList(int nPriorityToUse)
        {
            try
            {
                SeizeMutex();

                // Round-robin mode: start from the site named in the file and move to the next
                // usable client after it.
                if (CanUseAlternateSites)
                {
                    m_strCurrentURL = ReadCurrentCentralSite();

                    for (int i = 0, iLimit = cm_nMaxTries; i <= iLimit; i++)
                    {
                        int nCurrentIndex;

                        // The cache may be stale when the URL in the file was removed from the
                        // database, so the lookup is retried after a reload.
                        if (m_oUrlIndexer.TryGetValue(m_strCurrentURL, out nCurrentIndex))
                        {
                            return GetNextRoundRobinConnection(nCurrentIndex);
                        }
                        else
                        {
                            //the current url might have been removed from the central site cache so be sure and initialize the cache
                            InitCentralSiteCache();

                            //this is an attempt to overcome cases where the current central site may have been deleted and the only
                            //way of fixing it is to delete the file containing the url of the current central site
                            if (i == (iLimit - 1))
                            {
                                // On the second pass the file is deleted, so the following
                                // ReadCurrentCentralSite finds no file and falls back to the first
                                // cached client, writing its URL to a new file.
                                FileInfo oCurrentCentralSite = new FileInfo(m_strCurrentCentralSiteFile);
                                oCurrentCentralSite.Delete();
                            }

                            m_strCurrentURL = ReadCurrentCentralSite();
                        }
                    }
                }
                else
                {
                    // In priority mode the given number is used as a SortedList key; a priority
                    // with no matching row throws KeyNotFoundException, and a GUID with no cached
                    // client gives null.
                    return GetAciNetClientByIndex(this.m_PriorityList[nPriorityToUse].SiteGuid, m_oSiteGUIDIndexer);
                }

                // Reached only when all three passes fail to match the URL from the file, for
                // example when the cache is empty and the fallback URL is "/".
                throw new System.Exception(ACINetworkControllerRes.NoCentralSitesFound);

            }
            finally
            {
                // Runs on every return and throw path, so the named mutex is not left held after
                // an early return.
                ReleaseMutex();
            }
        }

        #endregion
        //////////////////////////////////////////////////////////////////

        # region Implementation of IACINetClientController

        public string SiteName
		{
			get{return m_strSiteName;}
		}

		public string SiteGuid
		{
			get{return m_strSiteGUID;}
		}

		public string StationID
		{
			get{return m_strStationID;}
		}

		public int SiteID
		{
			get{return m_nSiteID;}
		}

		public int BatchCatSchemaVersion
		{
			get{return m_nBatchCatalogSchema;}
		}

		public int BatchSchemaVersion
		{
			get{return m_nBatchSchemaVersion;}
		}
		//////////////////////////////////////////////////////////////////

		public void SetCentralSiteURL(string strUrl, string strUsername, string strPassword, string strSiteGuid)
		{
			// Stores a new URL for the given site GUID; the cache is then rebuilt so the indexers
			// pick up the change.
			IKdoCommand oCmd = ((IKdoDatabase)ACSysDB).GetNewCommand("procSetAcisRCentralSiteUrl", CommandType.cmdText);
			using (KcCommand kcDisposer = new KcCommand(ref oCmd))
			{
				KdoParameter oParam = oCmd.AddParameter("strSiteGUID", strSiteGuid, 38);
				using (KcParameter kcParamDisposer = new KcParameter(ref oParam))
				{
					oParam = oCmd.AddParameter("strSiteURL", strUrl, 255);
					using (KcParameter kcParamDisposer2 = new KcParameter(ref oParam))
					{
						oCmd.Execute(false);
					}
				}
			}
            InitCentralSiteCache();
		}
		//////////////////////////////////////////////////////////////////

		public void SetCentralSiteInfo(string strUrl, string strUsername, string strPassword, IACIRemoteInfo oNewCentralSiteInfo)
		{
			// Adds the site as the primary site with priority 0. Since InitCentralSiteCache only
			// puts priorities above zero in m_PriorityList, this site alone does not switch the
			// controller to priority mode.
			IKdoCommand oCmd = ((IKdoDatabase)ACSysDB).GetNewCommand("procAddAcisRCentralSite", CommandType.cmdText);
			using (KcCommand kcDisposer = new KcCommand(ref oCmd))
			using (KcParameter kcSiteGuid = AddKcParameter(oCmd, "strSiteGUID", oNewCentralSiteInfo.SiteGuidString, 38))
			using (KcParameter kcSiteUrl = AddKcParameter(oCmd, "strSiteURL", strUrl, 255))
			using (KcParameter kcSiteName = AddKcParameter(oCmd, "strSiteName", oNewCentralSiteInfo.SiteName, 38))
			using (KcParameter kcLocalizationID = AddKcParameter(oCmd, "strLocalizationID", "", 38))
			using (KcParameter kcDecimalSymbol = AddKcParameter(oCmd, "strDecimalSymbol", "", 10))
			using (KcParameter kcDateFormat = AddKcParameter(oCmd, "strDateFormat", "", 12))
			using (KcParameter kcTimeFormat = AddKcParameter(oCmd, "strTimeFormat", "", 12))
			using (KcParameter kcBatchUploadOption = AddKcParameter(oCmd, "nBatchUploadOption", 0, 0))
			using (KcParameter kcPrimarySite = AddKcParameter(oCmd, "bPrimarySite", true, 0))
			using (KcParameter kcUserID = AddKcParameter(oCmd, "strUserID", strUsername, 255))
			using (KcParameter kcPassword = AddKcParameter(oCmd, "strPassword", strPassword, 255))
			using (KcParameter kcDomain = AddKcParameter(oCmd, "strDomain", "", 255))
			using (KcParameter kcPriority = AddKcParameter(oCmd, "nPriority", 0, 0))
			{
				oCmd.Execute(false);
			}
            InitCentralSiteCache();
        }

        public IACINetClient GetAciNetClientByBatchGUID(string strBatchGUID)
        {
            // An empty result means no transfer row exists for the batch, and the method then
            // returns null.
            string csGuid = GetCSGuidFromAcisTransfer(strBatchGUID);
            if (!csGuid.Equals(string.Empty))
            {
                // The Guid constructor throws FormatException when the stored value is not a valid
                // GUID string.
                Guid oCSGuid = new Guid(csGuid);
                int nCentralSiteCloneIndex;
                // A transfer that names a central site no longer in the cache is treated as an
                // error and not as "no site".
                if (this.m_oSiteGUIDIndexer.TryGetValue(oCSGuid, out nCentralSiteCloneIndex))
                {
                    return GetAciNetClientByIndex(oCSGuid, m_oSiteGUIDIndexer);
                }
                else
                {
                    //current configured central site has been deleted
                    throw new System.Exception(ACINetworkControllerRes.CentralSiteHasBeenRemoved);
                }
            }
            else
            {
                return null;
            }
        }

        public IACINetClient GetAciNetClientBySiteGUID(string strSiteGUID)
        {
            try
            {
                // Any failure, including a malformed GUID string, ends in the catch and returns
                // null; an unknown GUID also returns null.
                Guid oSiteGuid = new Guid(strSiteGUID);
                return GetAciNetClientByIndex(oSiteGuid, m_oSiteGUIDIndexer);
            }
            catch (System.Exception)
            {
                return null;
            }
        }

        public IACINetClient GetAciNetClientByURL(string strURL)
        {
            // Wrapping the argument in UrlString adds the trailing slash, so callers may pass the
            // URL with or without it.
            return GetAciNetClientByIndex(new UrlString(strURL), m_oUrlIndexer);
        }

		public ArrayList GetAciNetClients()
        {
            // Returns the live list, so callers see the new list only after the next
            // InitCentralSiteCache replaces it.
            return this.m_oAciNetClients;
        }

        bool IACINetClientController.ValidateUrl(string strUrl, string strUserName, string strPassword, ref int nLastHttpError)
        {
            // Forwards to the static method, so COM callers and static callers share one code
            // path.
            return ACINetClientController.ValidateUrl(strUrl, strUserName, strPassword, ref nLastHttpError);
        }

        public static bool ValidateUrl(string strUrl, string strUsername, string strPassword, ref int nLastHttpError)
        {
            ACINetworkClient oAcisClient = new ACINetworkClient();

            try
            {
                oAcisClient.UserAccountInfo(strUsername, strPassword);
                // Reset before validating, so a successful call reports 0 rather than a previous
                // error code.
                nLastHttpError = 0;

                bool bResult = oAcisClient.ValidateURL(strUrl);

                if (!bResult)
                {
                    nLastHttpError = oAcisClient.LastHttpError;
                }

                return bResult;
            }
            catch
            {
                // Records the HTTP error from the failed call before rethrowing the original
                // exception to the caller.
                nLastHttpError = oAcisClient.LastHttpError;
                throw;
            }
        }

        IACIRemoteInfo IACINetClientController.GetCentralSiteInfo(string strUrl, string strUsername, string strPassword)
        {
            return ACINetClientController.GetCentralSiteInfo(strUrl, strUsername, strPassword);
        }

        public static IACIRemoteInfo GetCentralSiteInfo(string strUrl, string strUsername, string strPassword)
        {
            ACINetworkClient oAcisClient = new ACINetworkClient();
            oAcisClient.UserAccountInfo(strUsername, strPassword);
            // Uses a new network client built from the supplied credentials; the cached site
            // clients are not used.
            return oAcisClient.GetCentralSiteInfo(strUrl);
        }

        /// <summary>
        /// Initialize all the iternal variables
        /// </summary>
		public void Init()
		{
            // Must come first: AddACINetClient copies the site ID, name, station ID, GUID and
            // schema versions into each client it builds.
            InitSiteInfo();
			InitCentralSiteCache();
            // Runs after the cache is filled, since ReadCurrentCentralSite falls back to the first
            // cached client when the file is missing.
            InitCurrentSite();
            InitSiteListTraversalTime();
        }

		# endregion


        #region Implementation of IDisposable

        public void Dispose()
        {
	        Dispose(true);
	        // The finalizer has nothing left to do after an explicit Dispose, so finalization is
	        // suppressed.
	        GC.SuppressFinalize(this);
        }

        ~ACINetClientController()
        {
            // The finalizer passes false, so the mutex is not released from the finalizer thread,
            // which would not own it.
            Dispose(false);
        }

        #endregion

        #region private methods

        private void InitSiteInfo()
        {
            CAbsLogin oAbsLogin = new CAbsLoginClass();
            // The disposers release the COM login object and its SiteInfo object when the block
            // ends.
            using (Galtarix.ACIS.ACISConfiguration.ComDisposer aciDisposer = new Galtarix.ACIS.ACISConfiguration.ComDisposer(oAbsLogin))
            {
                using (Galtarix.ACIS.ACISConfiguration.ComDisposer aciDisposerSiteInfo = new Galtarix.ACIS.ACISConfiguration.ComDisposer(oAbsLogin.SiteInfo))
                {
                    AbsSiteInfo oSiteInfo = oAbsLogin.SiteInfo;
                    m_nSiteID = oSiteInfo.SiteID;
                    m_strSiteName = oSiteInfo.SiteName;
                    m_strSiteGUID = oSiteInfo.SiteGUID;
                }
            }

            m_strStationID = AscentInfo.StationIDRaw;

            IKdoCommand oCmd = ((IKdoDatabase)ACSysDB).GetNewCommand("procGetVersion", CommandType.cmdText);
            using (KcCommand kcDisposer = new KcCommand(ref oCmd))
            {
                IKdoRecordset oRs = oCmd.OpenRecordset();
                using (KcRecordset aciRecDisposer = new KcRecordset(ref oRs))
                {
                    // The catalog schema version is read from the first row only; with no rows it
                    // stays 0.
                    if (!oRs.EOF)
                    {
                        m_nBatchCatalogSchema = oRs.get_FieldValueLong("Version");
                    }
                    oRs.Close();
                }
            }

            // The batch schema version comes from the open database's schema object, cast to
            // IDorvolinSchema and narrowed to int.
            m_nBatchSchemaVersion = (int)((IDorvolinSchema)((IKdoDatabase)ACSysDB).Schema).Version;
        }
        //////////////////////////////////////////////////////////////////

		private void InitCentralSiteCache()
		{
            using (KdbLog kdbLogger = new KdbLog())
            {
                // Only the exact value "1" turns the option on; a missing property reads as "" and
                // leaves credentials stored.
                bool bDontStoreCredentials = GetAcisRProperty("DontStoreCredentials") == "1";
                // Sets a static flag on ACINetworkClient, so the setting applies to every client
                // in the process.
                ACINetworkClient.ACINCDontStoreCredentials = bDontStoreCredentials;

                //explicity set mutiple attributes to make a point that they need to be in sync
                m_oAciNetClients = new ArrayList();
                // The list, both indexers, the primary GUID, the current URL and the priority list
                // are all reset here because they describe one snapshot and must stay consistent.
                m_oSiteGUIDIndexer.Clear();
                m_oUrlIndexer.Clear();
                m_oPrimaryCentralSiteGUID = Guid.Empty;
                m_strCurrentURL = new UrlString();
                m_PriorityList.Clear();

                IKdoCommand oCmd = ((IKdoDatabase)ACSysDB).GetNewCommand("procSelectAcisRCentralSite", CommandType.cmdText);
                using (KcCommand kcDisposer = new KcCommand(ref oCmd))
                {
                    IKdoRecordset oRs = oCmd.OpenRecordset();
                    using (KcRecordset aciRecDisposer = new KcRecordset(ref oRs))
                    {
                        while (!oRs.EOF)
                        {
                            string strSiteUrl = oRs.get_FieldValueString("SiteURL");
                            string strSiteGuid = oRs.get_FieldValueString("SiteGUID");
                            string strSiteName = oRs.get_FieldValueString("SiteName");
                            int nPriority = oRs.get_FieldValueLong("Priority");
                            string strUser = bDontStoreCredentials ? "" : oRs.get_FieldValueString("UserID");
                            string strPassword = bDontStoreCredentials ? "" : oRs.get_FieldValueString("Password");
                            bool bPrimary = (oRs.get_FieldValueShort("PrimarySite") != 0) ? true : false;

                            AcisRCentralSite oAcisCentralSIte = new AcisRCentralSite(strSiteUrl, strSiteGuid, strSiteName, nPriority, strUser, strPassword, bPrimary);

                            // When several rows are flagged primary, the last one read wins.
                            if (oAcisCentralSIte.Primary == true)
                            {
                                //the central site has been configured as the primary communications server 
                                m_oPrimaryCentralSiteGUID = oAcisCentralSIte.SiteGuid;
                            }

                            // Each client gets the primary GUID known so far, so clients built
                            // from rows read before the primary row receive Guid.Empty.
                            AddACINetClient(oAcisCentralSIte);

                            if (oAcisCentralSIte.Priority > 0)
                            {
                                // Priorities are SortedList keys, so two rows with the same
                                // positive priority make Add throw ArgumentException and stop the
                                // rebuild.
                                m_PriorityList.Add(oAcisCentralSIte.Priority, oAcisCentralSIte);
                            }
                            
                            oRs.MoveNext();
                        }
                        oRs.Close();
                    }
                }
            }
		}

        private void AddACINetClient(IAcisRCentralSite oSite)
        {
            // The station-wide values come from fields set by InitSiteInfo, so they are zero or
            // empty when it has not run.
            ACINetClient aciNetClient = new ACINetClient(m_nSiteID, m_strSiteName, m_strStationID, m_strSiteGUID, m_nBatchCatalogSchema, m_nBatchSchemaVersion, oSite, m_oPrimaryCentralSiteGUID);
            IKdoCommand oCmd = ((IKdoDatabase)ACSysDB).GetNewCommand("procGetSiteInfo2", CommandType.cmdText);
            using (Galtarix.ACIS.ACISConfiguration.ComDisposer aciDisposer = new Galtarix.ACIS.ACISConfiguration.ComDisposer(oCmd))
            {
                IKdoRecordset oRs = oCmd.OpenRecordset();
                using (Galtarix.ACIS.ACISConfiguration.ComDisposer aciRSDisposer = new Galtarix.ACIS.ACISConfiguration.ComDisposer(oRs))
                {
                    if (!oRs.EOF)
                    {
                        // Appends the service pack number to the client's version; for example
                        // "10.0" with service pack "3" becomes "10.0.3".
                        aciNetClient.ACVersion = String.Format("{0}.{1}", aciNetClient.ACVersion, oRs.get_FieldValueString("ServicePackNum"));
                    }
                }
            }

            m_oAciNetClients.Add(aciNetClient);
            Guid siteGuid = oSite.SiteGuid;
            // Both indexers point at the newly appended last position. A repeated GUID or URL
            // overwrites its earlier entry, while the list keeps both clients.
            m_oSiteGUIDIndexer[siteGuid] = m_oAciNetClients.Count - 1;
            // The URL key is normalized through UrlString, so it matches lookups made with or
            // without a trailing slash.
            m_oUrlIndexer[new UrlString(aciNetClient.URL)] = m_oAciNetClients.Count - 1;
        }

        private void InitCurrentSite()
        {
            try
            {
                SeizeMutex();
                // Loads the shared current URL once at start-up; when the file is missing this
                // also creates it from the first cached client.
                m_strCurrentURL = ReadCurrentCentralSite();
            }
            finally
            {
                ReleaseMutex();
            }
        }

		//////////////////////////////////////////////////////////////////

		private KdoDatabase ACSysDB
		{
			get
			{
				// Created once, and reopened on any later access that finds it closed, so callers
				// can always issue commands through this property.
				if	( m_oACSysDB == null )
				{
					m_oACSysDB = new	KdoDatabaseClass();
					m_oACSysDB.ActivatePassword = cm_strActivatePassword;
				}

				if ( !m_oACSysDB.IsOpen )
				{
					m_oACSysDB.Open();
				}

				return m_oACSysDB;
			}
		}
		//////////////////////////////////////////////////////////////////

		private static KcParameter AddKcParameter(IKdoCommand oCmd, string strName, object oValue, int nSize)
		{
			KdoParameter oParam = oCmd.AddParameter(strName, oValue, nSize);
			// The returned wrapper lets a using block release the COM parameter when the command
			// finishes.
			return new KcParameter(ref oParam);
		}
		//////////////////////////////////////////////////////////////////

		private string GetAcisRProperty(string strName)
		{
			// Returns "" when no property row exists, which callers compare against values such as
			// "1".
			string strValue = "";

			IKdoCommand oCmd = ((IKdoDatabase)ACSysDB).GetNewCommand("procGetAcisRProperty", CommandType.cmdText);
			using (KcCommand kcDisposer = new KcCommand(ref oCmd))
			{
				KdoParameter oParam = oCmd.AddParameter("strName", strName, 255);
				using (KcParameter kcParamDisposer = new KcParameter(ref oParam))
				{
					IKdoRecordset oRs = oCmd.OpenRecordset();
					using (KcRecordset aciRecDisposer = new KcRecordset(ref oRs))
					{
						if (!oRs.EOF)
						{
							strValue = oRs.get_FieldValueString("Value");
						}
						oRs.Close();
					}
				}
			}

			return strValue;
		}
		//////////////////////////////////////////////////////////////////

		private void SetAcisRProperty(string strName, string strValue)
		{
			IKdoCommand oCmd = ((IKdoDatabase)ACSysDB).GetNewCommand("procSetAcisRProperty", CommandType.cmdText);
			using (KcCommand kcDisposer = new KcCommand(ref oCmd))
			{
				KdoParameter oParam = oCmd.AddParameter("strName", strName, 255);
				using (KcParameter kcParamDisposer = new KcParameter(ref oParam))
				{
					oParam = oCmd.AddParameter("strValue", strValue, 255);
					using (KcParameter kcParamDisposer2 = new KcParameter(ref oParam))
					{
						oCmd.Execute(false);
					}
				}
			}
		}
		//////////////////////////////////////////////////////////////////

		private string GetCSGuidFromAcisTransfer(string strBatchGUID)
		{
			// Returns "" when the batch has no transfer row, which GetAciNetClientByBatchGUID
			// turns into a null result.
			string strValue = "";

			IKdoCommand oCmd = ((IKdoDatabase)ACSysDB).GetNewCommand("procGetAcisRTransfer", CommandType.cmdText);
			using (KcCommand kcDisposer = new KcCommand(ref oCmd))
			{
				KdoParameter oParam = oCmd.AddParameter("strBatchGUID", strBatchGUID, 38) ;
				using (KcParameter kcParamDisposer = new KcParameter(ref oParam))
				{
					IKdoRecordset oRs = oCmd.OpenRecordset();
					using (KcRecordset aciRecDisposer = new KcRecordset(ref oRs))
					{
						if (!oRs.EOF)
						{
							strValue = oRs.get_FieldValueString("CentralSiteGUID") ;
						}
						oRs.Close();
					}
				}
			}

            return strValue;
        }
        //////////////////////////////////////////////////////////////////

        private ACINetClient GetAciNetClientByIndex(Guid oKey, Dictionary<Guid, int> oIndexer)
        {
            int nCurrentIndex;
            if (oIndexer.TryGetValue(oKey, out nCurrentIndex))
            {
                // The stored position is valid only while m_oAciNetClients is the list the indexer
                // was built with.
                return (ACINetClient)m_oAciNetClients[nCurrentIndex];
            }

            return null;
        }

        private ACINetClient GetAciNetClientByIndex(UrlString strKey, Dictionary<UrlString, int> oIndexer)
        {
            int nCurrentIndex;
            if (oIndexer.TryGetValue(strKey, out nCurrentIndex))
            {
                return (ACINetClient)m_oAciNetClients[nCurrentIndex];
            }

            return null;
        }

        private UrlString ReadCurrentCentralSite()
        {
            string strValue = "";

            FileInfo oCurrentCentralSite = new FileInfo(m_strCurrentCentralSiteFile);

            // When no file exists, the first cached client becomes the current site and is written
            // out, so other processes then use the same site.
            if (!oCurrentCentralSite.Exists)
            {
                //there is no current central site file init current to the first established central site
                if (m_oAciNetClients.Count > 0)
                {
                    ACINetClient oAciNetClient = (ACINetClient)m_oAciNetClients[0];
                    strValue = oAciNetClient.URL;

                    //be sure and update the config so other connections use this same site
                    WriteCurrentCentralSite(strValue);
                }
            }
            else
            {
                FileStream oFilestream = null;
                TextReader oReader = null;
                try
                {
                    int nRetries = 0;
                    while (oFilestream == null)
                    { 
                        try
                        {
                            oFilestream = oCurrentCentralSite.OpenRead(); 
                        }
                        catch (IOException)
                        {
                            // The post-increment allows seven open attempts with six 50 ms sleeps
                            // between them, about 300 ms in all, before giving up with an empty
                            // UrlString.
                            if (nRetries++ <= 5)
                            {
                                Thread.Sleep(TimeSpan.FromMilliseconds(50));
                            }
                            else
                            {
                                return new UrlString();
                            }
                        }
                    }

                    oReader = new StreamReader(oFilestream);
                    // Only the first line is read; an empty file gives "", which the UrlString
                    // constructor turns into "/".
                    if (oReader.Peek() >= 0)
                    {
                        strValue = oReader.ReadLine();
                    }
                }
                finally
                {
                    if (oReader != null)
                    {
                        oReader.Close();
                    }
                    if (oFilestream != null)
                    {
                        oFilestream.Close();
                    }
                }
            }

            return new UrlString(strValue);
        }

        private void WriteCurrentCentralSite(string strCurrentCSUrl)
        {
            FileStream oFileStream = null;
            TextWriter oWriter = null;
            try
            {
                int nRetries = 0;
                while (oFileStream == null) 
                {
                    try
                    {
                        // FileMode.Create truncates any earlier URL. FileShare.None blocks other
                        // readers and writers during the write, which is why both read and write
                        // retry on IOException.
                        oFileStream = new FileStream(m_strCurrentCentralSiteFile, FileMode.Create, FileAccess.Write, FileShare.None);
                    }
                    catch (IOException)
                    {
                        if (nRetries++ <= 5)
                        {
                            Thread.Sleep(TimeSpan.FromMilliseconds(50));
                        }
                        else
                        {
                            // After seven failed opens the write is dropped silently, and the file
                            // keeps its previous content.
                            return;
                        }
                    }
                }

                oWriter = new StreamWriter(oFileStream);
                oWriter.Write(strCurrentCSUrl);
            }
            finally
            {
                if (oWriter != null)
                {
                    // Flushing before Close makes sure the URL reaches the file before the stream
                    // is closed.
                    oWriter.Flush();
                    oWriter.Close();
                }
                if (oFileStream != null)
                {
                    oFileStream.Close();
                }
            }
        }
           
        private void SeizeMutex()
        {
            // Clearing the field first means a handle left from an earlier call is not reused.
            m_oMutex = null;
            bool createdNew = false;
            int nTries = 0;
            while (createdNew == false)
            {
                if (m_oMutex == null)
                {
                    try
                    {
                        // Owning the mutex at creation counts as acquired; otherwise another
                        // process holds it and the thread waits for it.
                        m_oMutex = new Mutex(initiallyOwned: true, name: cm_CentralSiteMonitorMutex, createdNew: out createdNew);
                        if (!createdNew)
                        {
                            //if the mutex was not created new(ie it was already created) then wait the specified amount of time for a chance to access it
                            createdNew = m_oMutex.WaitOne(500, false);
                        }
                        // Up to five waits of 500 ms are made. After that the loop exits with a
                        // mutex object that is not owned, and the catch in ReleaseMutex absorbs
                        // the error its release raises.
                        if ((createdNew == true) || (nTries++ > 3))
                            break;

                        m_oMutex.Close();
                        m_oMutex = null;
                    }
                    catch (AbandonedMutexException)
                    {
                        //an abandoned wait still grants ownership to this thread, so treat it as acquired
                        createdNew = (m_oMutex != null);
                    }
                }
            }
        }

        /// <summary>
        /// Releasing and closing are paired, so each SeizeMutex must be matched by one call here,
        /// as the try/finally blocks do.
        /// </summary>
        private void ReleaseMutex()
        {
            try
            {
                if (m_oMutex != null)
                {
                    m_oMutex.ReleaseMutex();
                    m_oMutex.Close();
                }
            }
            catch (System.Exception)
            {
                //eat the exception since the mutex being gone is not the end of the world
            }
        }

        /// <summary>
        /// The flag makes repeated calls harmless. The database is closed and its COM object
        /// released on both the Dispose and finalizer paths.
        /// </summary>
        protected virtual void Dispose(bool bIsDisposing)
        {
	        if (!m_bAlreadyDisposed)
            {
		        if (bIsDisposing)
                {
                    this.ReleaseMutex();
                }

                if (m_oACSysDB != null)
                {
                    if (m_oACSysDB.IsOpen)
                    {
                        m_oACSysDB.Close();
                    }

                    if (Marshal.IsComObject(m_oACSysDB)) Marshal.ReleaseComObject(m_oACSysDB);
                }

	            m_bAlreadyDisposed = true;
	        }
        }

        private ACINetClient GetNextRoundRobinConnection(int nCurrentIndex)
        {
            ACINetClient oNextAcis = null;

            //find next best central site to connect to in a round robin fashion
            for (int i = 0; i < m_oAciNetClients.Count; i++)
            {
                // Starts at the entry after the current one and wraps with modulo. With three
                // clients and current index 2 it checks 0, 1 and then 2, so the current site is
                // tried last.
                nCurrentIndex = (nCurrentIndex + 1) % m_oAciNetClients.Count;
                oNextAcis = (ACINetClient)m_oAciNetClients[nCurrentIndex];

                if (oNextAcis.HasFailed == false && oNextAcis.HasFailedAllRetries == false)
                {
                    m_strCurrentURL = new UrlString(oNextAcis.URL);
                    // Writing the chosen URL makes it the current site for every process sharing
                    // the file.
                    WriteCurrentCentralSite(m_strCurrentURL.ToString());

                    //found a connection that never failed. use it as the next connection
                    return oNextAcis;
                }
            }

            // Reached when every cached client has failed, or when the list is empty.
            throw new System.Exception(ACINetworkControllerRes.AllConnectionsFailed);
        }
        #endregion //end of private methods
        //////////////////////////////////////////////////////////////////

        #region private properties

        private void InitSiteListTraversalTime()
        {
            ACConfig oConfig = new ACConfig();
            oConfig.Initialize(AscentInfo.ServerPath, AscentInfo.LocalPath);
            DataElement RootElement = new DataElement();
            // Loads the whole configuration as XML, then looks for ACIServer /
            // AlternateSiteTimeout with a TimeoutSeconds attribute.
            RootElement.SetXmlString(oConfig.Read());

            DataElement ACISElement = RootElement.FindChildElementByName(cm_AcisElement);
            if ((ACISElement == null) || (ACISElement.IsNull()))
            {
                return;
            }

            DataElement siteFindTimeout = ACISElement.FindChildElementByName(ACINetClientController.cm_AcisFindSiteTimeout);
            if ((siteFindTimeout != null) && (!siteFindTimeout.IsNull()))
            {
                Int64 nSiteListTimeout = 0;
                try
                {
                    // A value that cannot be read as a number is swallowed and leaves 0, which
                    // keeps the default.
                    nSiteListTimeout = siteFindTimeout.GetLongAttribute(cm_TimeoutAttribute, 0);
                }
                catch (System.Exception) { }

                // Zero or negative values are ignored, so the 270 second default stays unless a
                // positive value is configured.
                if (nSiteListTimeout > 0)
                {
                    m_lSiteListTraversalTime = nSiteListTimeout;
                }
            }
        }
        #endregion //end of private properties

        #region private member variables

        private readonly string cm_strCentralSiteDir;
        private readonly string cm_strCentralSiteFile;
        /// <summary>
        /// Built from the local path and a fixed file name, so every process on the station shares
        /// the same file.
        /// </summary>
        private string m_strCurrentCentralSiteFile;

        private int m_nSiteID;
        private string m_strSiteName;
        private string m_strStationID;
        private string m_strSiteGUID;
        private int m_nBatchCatalogSchema;
        private int m_nBatchSchemaVersion;

        private bool m_bAlreadyDisposed;
        /// <summary>
        /// Holds the handle from the latest SeizeMutex, to be released by the next ReleaseMutex.
        /// </summary>
        private Mutex m_oMutex;
        /// <summary>
        /// Seconds NextAciNetClient waits for its worker thread before interrupting it.
        /// </summary>
        private long m_lSiteListTraversalTime;
        #endregion //end of private member variables

    }
	#endregion	// Class: ACINetClientController
}
