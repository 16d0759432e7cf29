/*
 * Manages the configuration a central site keeps for itself and its remote sites. It caches
 * profiles, remote sites, failover sites and license counts loaded from database tables, and keeps
 * each remote site's license checkouts on the license server matching the profile the site is
 * assigned. Refresh drives reloading: Init loads licenses, module data, options, profiles, sites
 * and failover sites, and InitAfterTooLong or InitIfChanged call it when an interval passes, a
 * change is notified, or the stored admin revision differs from the cached one. Writes run in
 * transactions under AcisAdminLock, which pairs an in-process monitor with a database semaphore so
 * threads and processes take turns. A checksum kept in the options table sums the license server's
 * boot GUID hash, its activation checksum and every site's admin revision, so other processes can
 * tell when to resynchronize.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Resources;
using System.Collections;
using System.Collections.Specialized;
using System.Threading;
using System.Security.Cryptography;
using System.Security.Permissions;
using System.Security.Principal;
using System.Globalization;

using Galtarix.RENLETEC.ACLicClnt;
using Galtarix.RENLETEC.Log;
using Galtarix.RENLETEC.Configuration;
using Galtarix.ACConfiguration;
using Galtarix.ACLicDefsLib;
using Galtarix.ACIS.ACISInterface;
using Galtarix.IKdoLib;
using Galtarix.ACIS.ACISConfiguration;
using Galtarix.CaptureDataObjects;

namespace Galtarix.ACIS.ACISConfiguration
{
  /// <summary>
  /// COM-visible implementation of IAcisProfileManager; each instance owns a database connection, a
  /// license client and a database semaphore, all released by Dispose, so callers should dispose it
  /// when done.
  /// </summary>
  [ClassInterface(ClassInterfaceType.None)]
  [ProgId("ACISConfiguration.AcisProfileManager")]
  [Guid("F1565214-AE67-40ad-9F6A-EF157894BF11")]
  [ComVisible(true)]
  public class AcisProfileManager : IAcisProfileManager, IDisposable
  {
    #region private classes

    private enum LicMessagesEnum
    {
      EVAL = 32171,
      LIMITED = 32172,
      ENTERPRISE_REQUIRED = 32173,
      ACIS_REQUIRED = 32174,
      VOLUME_LOW = 32175,
      VOLUME_RAN_OUT = 32176,
      CHALLENGE_FAILED = 32178,
    }

    /// <summary>
    /// Site description built by InitSites and the failover-site code; which fields are filled
    /// depends on the constructor used, and the others keep their defaults of an empty URL and
    /// database version 0.
    /// </summary>
    internal class SiteInfo : ICentralSiteInfo
    {
      private Guid m_oGuid;
      private string m_strSiteName = string.Empty;
      private string m_strSiteURL = string.Empty;
      private int m_nDatabaseVersion;

      /// <summary>
      /// The Guid constructor throws FormatException for text that is not a GUID, so a malformed
      /// GUID read from the database makes construction fail.
      /// </summary>
      internal SiteInfo(string strSiteGUID, string strSiteName)
      {
        this.m_oGuid = new Guid(strSiteGUID);
        this.m_strSiteName = strSiteName;
      }

      internal SiteInfo(Guid oSiteGuid, string strSiteName, string strSiteURL)
      {
        this.m_oGuid = oSiteGuid;
        this.m_strSiteName = strSiteName;
        this.m_strSiteURL = strSiteURL;
      }

      internal SiteInfo(string strSiteGUID, string strSiteName, int nDatabaseVersion)
      {
        this.m_oGuid = new Guid(strSiteGUID);
        this.m_strSiteName = strSiteName;
        this.m_nDatabaseVersion = nDatabaseVersion;
      }

      /// <summary>
      /// Displays the site name followed by a localized label for the primary central site; each
      /// call creates a new resource reader to fetch that label.
      /// </summary>
      public override string ToString()
      {
        string strPrimaryCentralSiteLabel = new AcisConfigRes().GetString("PrimaryCentralSite"); 
        return string.Format("{0} ({1})", SiteName, strPrimaryCentralSiteLabel);
      }

      public Guid SiteGuid
      {
        get
        {
          return this.m_oGuid;
        }
      }

      public string SiteGuidString
      {
        get
        {
          // Braced form with upper-case hex digits; SiteCanProcessBatch lower-cases both sides
          // before comparing against it, and RemoveSiteRouting passes it to the database as is.
          return this.m_oGuid.ToString("B").ToUpper();
        }
      }

      public string SiteName
      {
        get
        {
          return this.m_strSiteName;
        }
      }

      public int DatabaseVersion
      {
        get
        {
          return this.m_nDatabaseVersion;
        }
      }
        public string SiteURL
        {
            get
            {
                return m_strSiteURL;
            }
        }
    }

    /// <summary>
    /// Failover site entry read from AcisCFailoverSite; it differs from SiteInfo only in showing
    /// the URL in brackets instead of the central-site label.
    /// </summary>
    internal class AlternateSiteInfo : SiteInfo, ICentralSiteInfo
    {
      internal AlternateSiteInfo(Guid oSiteGuid, string strSiteName, string strUrl)
        : base(oSiteGuid, strSiteName, strUrl)
      { 
      }

      public override string ToString()
      {
        return string.Format("{0} ({1})", SiteName, SiteURL);
      }
    }

    /// <summary>
    /// Two-level lock for configuration writes: an in-process monitor shared by all instances, plus
    /// the database semaphore, which only the first holder in the process seizes and the last one
    /// relinquishes. Because Monitor is re-entrant, a thread already holding one AcisAdminLock can
    /// take another (AddSite does this inside GetACISRemoteSiteInfo) without seizing the semaphore
    /// again. Use it in a using block so Dispose always unlocks.
    /// </summary>
    internal class AcisAdminLock : IDisposable
    {
      private bool m_bDisposed = false;
      private bool m_bLocked = false;
      /// <summary>
      /// Number of instances in the process currently holding the lock; it changes only while the
      /// monitor is held, and the semaphore is seized at 0 and relinquished on the way back to 0.
      /// </summary>
      private static int sm_nGlobalSemaphoreUsage;

      private IKdoSemaphore m_oDatabaseLock = null;
      /// <summary>
      /// Used only by the blocking Lock overload; TryLock passes zero retries instead.
      /// </summary>
      private int cm_nLockRetryCount = 120;
      private int cm_nLockRetryDelay = 1000; // 2 minutes

      private AcisAdminMemoryLock m_oMemoryLock = new AcisAdminMemoryLock();

      public AcisAdminLock()
      {
        return;
      }

      /// <summary>
      /// Waits on the monitor without a timeout and lets Seize retry; a Seize failure is logged and
      /// rethrown.
      /// </summary>
      public virtual void Lock(IKdoSemaphore oDatabaseLock)
      {
        Lock(oDatabaseLock, Timeout.Infinite, cm_nLockRetryCount, cm_nLockRetryDelay);
      }

      /// <summary>
      /// Waits at most 1 ms for the monitor and makes no Seize retries; it returns false instead of
      /// throwing when either part cannot be taken.
      /// </summary>
      public virtual bool TryLock(IKdoSemaphore oDatabaseLock)
      {
        return Lock(oDatabaseLock, 1, 0, 1);
      }

      /// <summary>
      /// Checks only that some instance in this process holds the lock, not that the calling thread
      /// does; the site-revision helpers call it to insist on a surrounding AcisAdminLock.
      /// </summary>
      public static void VerifyLocked()
      {
        bool bLocked = sm_nGlobalSemaphoreUsage > 0;

        if (!bLocked)
        {
          throw new InvalidOperationException("Lock required.");
        }
      }

      /// <summary>
      /// Takes the monitor first, then seizes the semaphore only when no other instance in the
      /// process holds it. On success the semaphore is kept for Unlock, the counter goes up and
      /// m_bLocked records that this instance counted itself, so Unlock knows to undo it.
      /// </summary>
      protected bool Lock(IKdoSemaphore oDatabaseLock, int monitorTimeout, int nLockRetryCount, int nLockRetryDelay)
      {
        if (m_oMemoryLock.TryLock(monitorTimeout))
        {
          if (sm_nGlobalSemaphoreUsage == 0)
          {
            try
            {
              oDatabaseLock.Seize(true, nLockRetryCount, nLockRetryDelay);
            }
            catch (Exception exc)
            {
              // Releasing the monitor here leaves m_bLocked false, so a later Dispose does not
              // touch the counter and only calls the memory lock's Dispose again, which its own
              // flag makes do nothing.
              m_oMemoryLock.Dispose();
              // The blocking overload reports failure by exception and the try overload by its
              // return value.
              if (monitorTimeout == Timeout.Infinite)
              {
                AcisProfileManager.LogError("AcisProfileManager.AcisAdminLock", 299, 0, 0, 0, 0, exc.Message, exc.StackTrace.ToString(), "");
                throw; 
              }
              else
              {
                return false;
              }
            }
          }

          m_oDatabaseLock = oDatabaseLock;
          sm_nGlobalSemaphoreUsage++;
          m_bLocked = true;

          return true;
        }
        else
        {
          // Cannot block forever in the above Try-Catch without potential deadlock issues. Other solutions would be better.
          return false;
        }
      }

      /// <summary>
      /// Undoes Lock: the holder that takes the counter from 1 to 0 relinquishes the semaphore, and
      /// the monitor is released in finally even when relinquishing throws, so other threads are
      /// not left blocked.
      /// </summary>
      private void Unlock()
      {
        // using should never throw an exception and leave the file locked
        try
        {
          if (m_bLocked)
          {
            // A zero count while this instance thinks it is locked means the counter and lock
            // state disagree; this is logged and raised rather than letting the counter go
            // negative.
            if (sm_nGlobalSemaphoreUsage == 0)
            {
              AcisProfileManager.LogError("AcisProfileManager.AcisAdminLock", 321, 0, 0, 0, 0, string.Format("sm_nGlobalSemaphoreUsage={0}", sm_nGlobalSemaphoreUsage.ToString(NumberFormatInfo.InvariantInfo)), System.Environment.StackTrace.ToString(), "");
              throw new InvalidOperationException("sm_nGlobalSemaphoreUsage=" + sm_nGlobalSemaphoreUsage.ToString(NumberFormatInfo.InvariantInfo));
            }

            // Only the last holder in the process relinquishes; nested holders just decrement.
            if (sm_nGlobalSemaphoreUsage == 1)
            {
              try
              {
                m_oDatabaseLock.Relinquish();
                m_oDatabaseLock = null;
              }
              catch (Exception exc)
              {
                AcisProfileManager.LogError("AcisProfileManager.AcisAdminLock", 340, 0, 0, 0, 0, exc.Message, exc.StackTrace.ToString(), "");
                throw;
              }
            }

            sm_nGlobalSemaphoreUsage--;
          }
        }
        finally
        {
          m_oMemoryLock.Dispose();
        }
      }

      /// <summary>
      /// Repeat calls do nothing after the first, so the counter is decremented at most once per
      /// instance.
      /// </summary>
      public void Dispose()
      {
        if (!m_bDisposed)
        {
          Unlock();

          m_bDisposed = true;
        }
      }
    }

    /// <summary>
    /// Process-wide monitor on a static object, used alone when only the in-memory caches need
    /// serializing (licenses, sites, profiles) and as the first level of AcisAdminLock. Since it is
    /// a Monitor, one thread can nest acquisitions, for example HasLicenseServerChanged holding it
    /// while LoadSiteUtility takes it again.
    /// </summary>
    internal class AcisAdminMemoryLock : IDisposable
    {
      private bool m_bDisposed = false;
      /// <summary>
      /// Records whether this instance entered the monitor, so Dispose exits only what it entered.
      /// </summary>
      protected bool m_bMonitorLockTaken = false;
      protected static object sm_oGlobalMonitorLock = new object();

      public AcisAdminMemoryLock()
      {
        return;
      }

      /// <summary>
      /// With Timeout.Infinite, TryEnter returns only after the monitor is entered, so this always
      /// succeeds or blocks.
      /// </summary>
      public void Lock()
      {
        TryLock(Timeout.Infinite);
      }

      /// <summary>
      /// Returns false when the monitor is not entered within monitorTimeout milliseconds;
      /// AcisAdminLock.TryLock uses 1 ms.
      /// </summary>
      public bool TryLock(int monitorTimeout)
      {
        m_bMonitorLockTaken = false;

        if (Monitor.TryEnter(sm_oGlobalMonitorLock, monitorTimeout))
        {
          m_bMonitorLockTaken = true;
        }

        return m_bMonitorLockTaken;
      }

      /// <summary>
      /// Exits at most once and only if TryLock succeeded; Monitor.Exit throws when called from a
      /// thread that does not own the monitor, so an instance must be disposed on the thread that
      /// locked it.
      /// </summary>
      public void Dispose()
      {
        if (!m_bDisposed)
        {
          if (m_bMonitorLockTaken)
          {
            Monitor.Exit(sm_oGlobalMonitorLock);
          }

          m_bDisposed = true;
        }
      }
    }

    #endregion

    /// <summary>
    /// Reads refresh-interval overrides from the registry, opens the database, resolves the current
    /// and central sites and obtains the AcisAdmin semaphore used by every AcisAdminLock here.
    /// Caches are not loaded here; the first InitAfterTooLong does it because m_bChanged starts
    /// true.
    /// </summary>
    public AcisProfileManager()
    {
      try
      {
        IAscentInfo oAscentInfo = new Galtarix.RENLETEC.Configuration.AscentInfo();
        object obj = oAscentInfo.GetRegistrySetting("MinutesToRefreshProfileManager", m_MinutesToRefresh, false);
        // Only integer values replace the defaults of 24 × 60 minutes and 5 seconds; any other
        // type is ignored.
        if ((obj != null) && (obj is int))
        {
          m_MinutesToRefresh = (int)obj;
        }

        obj = oAscentInfo.GetRegistrySetting("SecondsToRefreshProfileManager", m_SecondsToRefresh, false);
        if ((obj != null) && (obj is int))
        {
          m_SecondsToRefresh = (int)obj;
        }
        // The current and central site info resolved next is needed by most license calls, which
        // pass the central or current site GUID.
        OpenDatabase("AcisProfileManager");
        InitSites();
        // Every AcisAdminLock taken by this instance seizes this semaphore, so writers in other
        // processes that seize the same name wait for each other.
        m_oGlobalSemaphore = m_oDatabase.GetSemaphore(SemaphoreType.kdoCustom, "AcisAdmin");
      }
      catch (Exception exc)
      {
        // Dispose null-checks each resource, so it releases whatever was created before the
        // failure.
        Dispose();
        AcisConfigException.ThrowAcisConfigException(this, exc);
      }
    }

    /// <summary>
    /// Creates and opens a new connection under the given name; a previous connection held in
    /// m_oDatabase is replaced, not closed.
    /// </summary>
    private void OpenDatabase(string strName)
    {
      m_oDatabase = new KdoDatabaseClass();
      m_oDatabase.ActivatePassword = "<ActivatePassword>";
      m_oDatabase.OpenWithName(strName);
    }

    /// <summary>
    /// Opens the database and resolves sites but reads no registry values and obtains no semaphore,
    /// so the refresh interval keeps its defaults and m_oGlobalSemaphore stays null.
    /// </summary>
    internal AcisProfileManager(IAcisBatchRouting oAcisBatchRouting)
    {
      try
      {
        OpenDatabase("AcisProfileManager");
        InitSites();
      }
      catch (Exception exc)
      {
        Dispose();
        AcisConfigException.ThrowAcisConfigException(this, exc);
      }
    }

    #region IAcisProfileManager Members

    /// <summary>
    /// Returns true and sets the override when the static constructor read a RescanSite value and
    /// the batch definition does not belong to a batch class of a Central profile. The query joins
    /// BatchDef through OriginalBatchDefID to AcisCBatchClass and AcisCProfile; any database error
    /// is swallowed, which leaves the batch treated as not central, so the override then applies.
    /// </summary>
    public bool GetRescanSiteOverride(
        int lBatchDefID,
        ref string strRescanSiteOverride)
    {
      if (!string.IsNullOrWhiteSpace(sm_strRescanSiteOverride))
      {
        bool bIsCentralBatch = false;
        string strSQL = "SELECT DISTINCT BatchClassID " +
                        "FROM AcisCBatchClass " +
                        "INNER JOIN AcisCProfile " +
                        "ON AcisCProfile.ProfileID=AcisCBatchClass.ProfileID " +
                        "INNER JOIN BatchDef ON BatchDef.OriginalBatchDefID = AcisCBatchClass.BatchClassID " +
                        "WHERE AcisCProfile.System=" + ((int)ProfileEnum.Central).ToString() +
                        " AND BatchDef.BatchDefID=" + lBatchDefID.ToString();
        IKdoRecordset oRecordset = null;
        try
        {
          try
          {
            // The connection can be null when construction failed and disposed it, so it is
            // reopened here.
            if (m_oDatabase == null)
            {
              OpenDatabase("AcisProfileManager");
            }
            oRecordset = this.OpenRecordset(strSQL);
            bIsCentralBatch = !(oRecordset.EOF);
          }
          catch
          {
          }
        }
        finally
        {
          if (oRecordset != null)
          {
            oRecordset.Close();
            if (Marshal.IsComObject(oRecordset)) Marshal.ReleaseComObject(oRecordset);
            oRecordset = null;
          }
        }
        // With no override configured, or for a central batch, the ref argument keeps its value
        // and false is returned.
        if (!bIsCentralBatch)
        {
          strRescanSiteOverride = sm_strRescanSiteOverride;
          return true;
        }
      }
      return false;
    }

    /// <summary>
    /// Reads the site GUID recorded for one batch and queue from the caller's batch database, not
    /// this manager's connection; returns an empty string when no such row exists.
    /// </summary>
    [CLSCompliant(false)]
    public string GetDefaultSiteForQueue( int nBatchID, int nQueueID,
                                          IKdoDatabase oBatchDatabase)
    {
      string strSiteGUID = string.Empty;
      IKdoRecordset oRecordset = null;
      try
      {
        string strSQL = "SELECT SiteGUID FROM BatchQueue WHERE " +
                        "BatchID=" + nBatchID.ToString() + " AND " +
                        "QueueID = " + nQueueID.ToString();

        oRecordset = oBatchDatabase.OpenRecordset(strSQL);
        if (!oRecordset.EOF)
        {
          strSiteGUID = oRecordset.get_FieldValueString(AcisConstant.Site_Fld_SiteGUID.FieldName);
        }
        oRecordset.Close();
      }
      catch (Exception exc)
      {
        AcisConfigException.ThrowAcisConfigException(this, exc);
      }
      finally
      {
        if (oRecordset != null)
        {
          oRecordset.Close();
          if (Marshal.IsComObject(oRecordset)) Marshal.ReleaseComObject(oRecordset);
          oRecordset = null;
        }
      }
      return strSiteGUID;
    }

    /// <summary>
    /// Returns the live values of the failover-site table, not a copy.
    /// </summary>
    public ICollection GetAlternateSites()
    {
      return m_oAlternateSitesHash.Values;
    }

    /// <summary>
    /// Adds a failover site through a stored procedure under the admin lock and a transaction. A
    /// GUID or name already present makes the call do nothing, without error; on success every
    /// remote site's admin revision is bumped, which changes the license checksum other processes
    /// compare.
    /// </summary>
    public void AddAlternateSite(Guid oSiteGuid, string strSiteName, string strSiteURL)
    {
      // Braced lower-case form; the case-insensitive table still matches keys read from the
      // database in another case.
      string strSiteGUID = oSiteGuid.ToString("B");

      using (AcisAdminLock oLock = new AcisAdminLock())
      {
        oLock.Lock(m_oGlobalSemaphore);

        // Enforce a max of one site with a particular name and/or guid
        if (!m_oAlternateSitesHash.Contains(strSiteGUID) 
            && GetAlternateSiteByName(strSiteName) == null)
        {
          try
          {
            BeginTransactionUpdateOnlyOnce();

            IKdoCommand oCommand = null;

            // NOTE!!!!!! Do NOT add an INSERT INTO command here!!!!!
            // Sites can only be added manually by operations to help failover and 
            // adding a raw INSERT here opens a security hole in the app
            oCommand = m_oDatabase.GetNewCommand("procAddAcisCFailoverSite", CommandType.kdoCommandTypeSP);

            using (new KcCommand(ref oCommand))
            {
              KdoParameter oSiteGuidParameter = oCommand.AddParameter("strSiteGUID", strSiteGUID, 38, ParameterType.kdoParamInput);
              using (new KcParameter(ref oSiteGuidParameter))
              {
                KdoParameter oSiteNameParameter = oCommand.AddParameter("strSiteName", strSiteName, 255, ParameterType.kdoParamInput);
                using (new KcParameter(ref oSiteNameParameter))
                {
                  KdoParameter oSiteURLParameter = oCommand.AddParameter("strSiteURL", strSiteURL, 255, ParameterType.kdoParamInput);
                  using (new KcParameter(ref oSiteURLParameter))
                    oCommand.Execute(false);
                }
              }
            }

            SiteInfo oSite = new AlternateSiteInfo(oSiteGuid, strSiteName, strSiteURL);
            m_oAlternateSitesHash.Add(strSiteGUID, oSite);

            // Requires the lock taken above; VerifyLocked inside throws when no AcisAdminLock is
            // held.
            UpdateAllRemoteSiteAdminVersions();

            CommitTransaction();
          }
          catch (Exception exc)
          {
            RollbackTransaction();
            AcisConfigException.ThrowAcisConfigException(this, exc);
          }
        }
      }
    }

    /// <summary>
    /// Rewrites an existing failover site through a stored procedure and replaces its cache entry;
    /// an unknown GUID makes the call do nothing.
    /// </summary>
    public void UpdateAlternateSite(Guid oSiteGuid, string strSiteName, string strSiteURL)
    {
      string strSiteGUID = oSiteGuid.ToString("B");

      using (AcisAdminLock oLock = new AcisAdminLock())
      {
        oLock.Lock(m_oGlobalSemaphore);

        if (m_oAlternateSitesHash.Contains(strSiteGUID))
        {
          try
          {
            BeginTransactionUpdateOnlyOnce();

            IKdoCommand oCommand = null;
            oCommand = m_oDatabase.GetNewCommand("procUpdateAcisCFailoverSite", CommandType.kdoCommandTypeSP);

            using (new KcCommand(ref oCommand))
            {
              KdoParameter oSiteGuidParameter = oCommand.AddParameter("strSiteGUID", strSiteGUID, 38, ParameterType.kdoParamInput);
              using (new KcParameter(ref oSiteGuidParameter))
              {
                KdoParameter oSiteNameParameter = oCommand.AddParameter("strSiteName", strSiteName, 255, ParameterType.kdoParamInput);
                using (new KcParameter(ref oSiteNameParameter))
                {
                  KdoParameter oSiteURLParameter = oCommand.AddParameter("strSiteURL", strSiteURL, 255, ParameterType.kdoParamInput);
                  using (new KcParameter(ref oSiteURLParameter))
                    oCommand.Execute(false);
                }
              }
            }

            SiteInfo oSite = new AlternateSiteInfo(oSiteGuid, strSiteName, strSiteURL);
            // Remove then Add, because Hashtable.Add throws ArgumentException for a key that is
            // already present.
            m_oAlternateSitesHash.Remove(strSiteGUID);
            m_oAlternateSitesHash.Add(strSiteGUID, oSite);

            UpdateAllRemoteSiteAdminVersions();

            CommitTransaction();
          }
          catch (Exception exc)
          {
            RollbackTransaction();
            AcisConfigException.ThrowAcisConfigException(this, exc);
          }
        }
      }
    }

    /// <summary>
    /// Deletes a failover site through a stored procedure whose result rows list each profile that
    /// referenced the site in its priority list, with that site's priority. For each row the
    /// profile's remaining priorities are fixed; after commit the affected profile names are logged
    /// as a warning rather than thrown.
    /// </summary>
    public void RemoveAlternateSite(Guid oSiteGuid)
    {
      string strSiteGUID = oSiteGuid.ToString("B");

      using (AcisAdminLock oLock = new AcisAdminLock())
      {
        oLock.Lock(m_oGlobalSemaphore);

        string strProfileNames = string.Empty;
        string strSiteName = string.Empty;

        try
        {
          BeginTransactionUpdateOnlyOnce();

          IKdoCommand oCommand = null;
          oCommand = m_oDatabase.GetNewCommand("procRemoveAcisCFailoverSite", CommandType.kdoCommandTypeSP);

          using (new KcCommand(ref oCommand))
          {
            KdoParameter oSiteGuidParameter = oCommand.AddParameter("strSiteGUID", strSiteGUID, 38, ParameterType.kdoParamInput);
            using (new KcParameter(ref oSiteGuidParameter))
            {
              IKdoRecordset oRecordset = oCommand.OpenRecordset();
              using (new KcRecordset(ref oRecordset))
              {
                while (!oRecordset.EOF)
                {
                  strSiteName = oRecordset.get_FieldValueString("SiteName");
                  // Builds a comma-terminated list; rows for profiles A and B give "A,B,".
                  strProfileNames += string.Format("{0},", oRecordset.get_FieldValueString("Name"));
                  string strProfileID = oRecordset.get_FieldValueString("ProfileID");
                  int nPriority = oRecordset.get_FieldValueLong("Priority");
                  // Runs a second command while the procedure's recordset is still being read.
                  UpdateRemainingCSitePriorities(strProfileID, nPriority);
                  oRecordset.MoveNext();
                }
                oRecordset.Close();
              }
            }
          }

          m_oAlternateSitesHash.Remove(strSiteGUID);
          UpdateAllRemoteSiteAdminVersions();

          CommitTransaction();

          // Logged only after commit, so the warning never undoes the removal.
          if (strProfileNames.Length > 0)
          {
            AcisConfigException e = new AcisConfigException(this, AcisConfigExceptionEnum.RemoveAlternateSite, strSiteName, strProfileNames);
            AcisProfileManager.LogError("AcisProfileManager.RemoveAlternateSite()", 0, 0, 0, 0, 0, e.Message, "", e.StackTrace);
          }
        }
        catch (Exception exc)
        {
          RollbackTransaction();
          AcisConfigException.ThrowAcisConfigException(this, exc);
        }
      }
    }

    /// <summary>
    /// Calls the priority-fix procedure for one profile with the priority of the removed site; how
    /// rows are renumbered is decided by the procedure.
    /// </summary>
    private void UpdateRemainingCSitePriorities(string strProfileID, int nPriority)
    {
      IKdoCommand oCommand = m_oDatabase.GetNewCommand("procFixAcisCSitePriorities", CommandType.kdoCommandTypeSP);

      using (new KcCommand(ref oCommand))
      {
        KdoParameter oProfileIDParameter = oCommand.AddParameter("strProfileID", strProfileID, 38, ParameterType.kdoParamInput);
        using (new KcParameter(ref oProfileIDParameter))
        {
          KdoParameter oPriorityParameter = oCommand.AddParameter("nPriority", nPriority, 0, ParameterType.kdoParamInput);
          using (new KcParameter(ref oPriorityParameter))
            oCommand.Execute(false);
        }
      }
    }

    /// <summary>
    /// Returns an empty string when the batch may be recalled to the site, otherwise a localized
    /// message. A message is produced only at the central site, for a site other than the current
    /// one, whose row exists and whose database version differs from the current site's.
    /// </summary>
    public string SiteCanProcessBatch(string strSiteGUID, string strSiteName)
    {
      string strReturnValue = string.Empty;

      // Both GUIDs are lower-cased, so braced GUIDs that differ only in letter case compare equal.
      if (IsAtCentral() && strSiteGUID.ToLower().CompareTo(m_oCurrentSiteInfo.SiteGuidString.ToLower()) != 0)
      {
        string strWhere = string.Format(" WHERE {0} = {1} ", AcisConstant.Site_Fld_SiteGUID.FieldName,
          m_oDatabase.FormatValue("AcisCSite", AcisConstant.Site_Fld_SiteGUID.FieldName, strSiteGUID));
        // A temporary case-insensitive table keeps this lookup out of the site cache.
        Hashtable oSites = CollectionsUtil.CreateCaseInsensitiveHashtable();
        LoadSiteUtility(strWhere, oSites);
        if (oSites.Contains(strSiteGUID))
        {
          IAcisRemoteSiteInfo oSite = (IAcisRemoteSiteInfo)oSites[strSiteGUID];
          if (oSite.DatabaseVersion != m_oCurrentSiteInfo.DatabaseVersion)
          {
            strReturnValue = m_oRes.GetFormattedString((int)AcisConfigExceptionEnum.CannotRecallBatchDatabaseVersionMismatch, strSiteName);
          }
        }
      }

      return strReturnValue;
    }

    /// <summary>
    /// Runs procRemoveSiteRouting in the caller's batch database with the central site's GUID and
    /// name; the name parameter is sized 32. A log entry is written only when both an error code
    /// and a message are given.
    /// </summary>
    [CLSCompliant(false)]
    public void RemoveSiteRouting(int nBatchID, IKdoDatabase oBatchDatabase, int nErr, string strLogMessage)
    {
      try
      {
        IKdoCommand oCommand = null;

        oCommand = oBatchDatabase.GetNewCommand("procRemoveSiteRouting", CommandType.kdoCommandTypeSP);

        using (new KcCommand(ref oCommand))
        {
          oCommand.AddParameter("lBatchID", nBatchID, 0, ParameterType.kdoParamInput);
          KdoParameter oSiteGuidParameter = oCommand.AddParameter("strCentralSiteGUID", m_oCentralSiteInfo.SiteGuidString, 38, ParameterType.kdoParamInput);
          using (new KcParameter(ref oSiteGuidParameter))
          {
            KdoParameter oSiteNameParameter = oCommand.AddParameter("strCentralSiteName", m_oCentralSiteInfo.SiteName, 32, ParameterType.kdoParamInput);
            using (new KcParameter(ref oSiteNameParameter))
              oCommand.Execute(false);
          }
        }
        if (nErr != 0 && strLogMessage.Length > 0)
        {
          AcisProfileManager.LogError("AcisProfileManager.RemoveSiteRouting", 449, 0, nErr, 0, 0, strLogMessage, "", "");
        }
      }
      catch (Exception exc)
      {
        AcisConfigException.ThrowAcisConfigException(this, exc);
      }
    }

    /// <summary>
    /// Reads the output parameter at index 1, the second one added; a value that does not parse as
    /// an integer leaves 0, which reads as not recalled.
    /// </summary>
    public bool IsBatchRecalled(int nBatchID)
    {
      IKdoCommand oCommand = null;

      oCommand = m_oDatabase.GetNewCommand("procIsBatchRecalled", CommandType.kdoCommandTypeSP);

      int nRecalled = 0;
      using (new KcCommand(ref oCommand))
      {
        KdoParameter oBatchIDParameter = oCommand.AddParameter("lBatchID", nBatchID, 0, ParameterType.kdoParamInput);
        using (new KcParameter(ref oBatchIDParameter))
        {
          KdoParameter oRecalledParameter = oCommand.AddParameter("bRecalled", 0, 0, ParameterType.kdoParamOutput);
          using (new KcParameter(ref oRecalledParameter))
          {
            oCommand.Execute(false);
            int.TryParse(oCommand.get_ParameterValue(1).ToString(), out nRecalled);
          }
        }
      }
      return (0 == nRecalled) ? false : true;
    }

    /// <summary>
    /// Same as the two-argument overload with bNewSiteConnect false.
    /// </summary>
    public IAcisRemoteSiteInfo GetACISRemoteSiteInfo(IACIRemoteInfo oInfo)
    {
      return GetACISRemoteSiteInfo(oInfo, false);
    }

    /// <summary>
    /// Returns the entry for a connecting remote site, creating it on first contact. A cached site
    /// only gets its download start time refreshed in memory and, on a new connection or when it
    /// holds no licenses, its profile reassigned so licenses are checked out again. An unknown site
    /// gets a new row with default values and its default profile; if remote-site licensing is
    /// exhausted it gets the None profile and AssignNoneProfile is thrown.
    /// </summary>
    public IAcisRemoteSiteInfo GetACISRemoteSiteInfo(IACIRemoteInfo oInfo, bool bNewSiteConnect)
    {
      // May reload every cache first, so the lookup below sees sites added by other processes.
      InitAfterTooLong();

      string strSiteGUID = oInfo.SiteGuid.ToString("B");

      if (strSiteGUID == "")
      {
        throw new AcisConfigException(this, AcisConfigExceptionEnum.DataMissing);
      }

      if (m_oSiteHash.ContainsKey(strSiteGUID))
      {
        AcisRemoteSiteInfo oSite = (AcisRemoteSiteInfo)m_oSiteHash[strSiteGUID];
        if (oSite != null)
        {
          oSite.LastDownloadStart = System.DateTime.Now.ToUniversalTime();

          // Passing true makes a failed license checkout end in an AssignNoneProfile exception
          // after the site falls back to None.
          if (bNewSiteConnect || oSite.HasLicensesAssigned == false)
          {
            AssignProfileToSite(oSite.Profile, oSite, true);
          }

          return oSite;
        }
      }

      using (AcisAdminLock oLock = new AcisAdminLock())
      {
        oLock.Lock(m_oGlobalSemaphore);

        // Rechecked under the lock because another process may have inserted the site after the
        // cache miss; GetSiteByID loads it from the table.
        IAcisRemoteSiteInfo oSiteCached = GetSiteByID(strSiteGUID);
        if (oSiteCached != null)
        {
          if (oSiteCached.Profile == null)
          {
            // Gracefully delete the SITE with an empty PROFILE
            RemoveSite(strSiteGUID);
          }
          else
          {
            return oSiteCached;
          }
        }

        if (oInfo.ACVersion == "" || oInfo.SiteName == "")
        {
          throw new AcisConfigException(this, AcisConfigExceptionEnum.DataMissing);
        }

        // Site names must be unique; a different GUID under the same name is logged with both
        // GUIDs and rejected.
        IAcisRemoteSiteInfo oSite1 = GetSiteByName(oInfo.SiteName);

        if (oSite1 != null)
        {
          string strMessage = new AcisConfigRes().GetString("DuplicateSiteNameGUIDS");
          strMessage = string.Format(strMessage, oInfo.SiteName, oSite1.SiteGUID, oInfo.SiteGuidString);
          AcisProfileManager.LogError("AcisProfileManager.GetACISRemoteSiteInfo()", 0, 0, 0, 0, 0, strMessage, "", "");
          throw new AcisConfigException(this, AcisConfigExceptionEnum.DuplicateSiteName, oInfo.SiteName);
        }

        AcisRemoteSiteInfo oACISRemoteSiteInfo = new AcisRemoteSiteInfo();
        oACISRemoteSiteInfo.SiteGUID = strSiteGUID;
        oACISRemoteSiteInfo.ACVersion = oInfo.ACVersion;
        oACISRemoteSiteInfo.SiteID = System.Convert.ToInt32(oInfo.SiteID);
        oACISRemoteSiteInfo.SiteName = oInfo.SiteName;
        // Chosen before the row exists, from the site-assignment option and current license
        // availability.
        IAcisSiteProfile oDefaultProfile = GetDefaultProfileForSite(oACISRemoteSiteInfo);
        oACISRemoteSiteInfo.Profile = oDefaultProfile;
        // Counters and dates start at the defaults defined for the table columns; only
        // LastDownloadStart is set to now, in UTC.
        oACISRemoteSiteInfo.BatchCatalogRevision = System.Convert.ToInt32(AcisConstant.Site_Fld_BatchCatalogRevision.DefaultValue);
        oACISRemoteSiteInfo.LastACISAdminRevision = System.Convert.ToInt32(AcisConstant.Site_Fld_LastACISAdminRevision.DefaultValue);
        oACISRemoteSiteInfo.LastDownloadComplete = (DateTime)AcisConstant.GetNullValue(AcisConstant.DataTypeT.DATETIME);
        oACISRemoteSiteInfo.LastUpload = (DateTime)AcisConstant.GetNullValue(AcisConstant.DataTypeT.DATETIME);
        oACISRemoteSiteInfo.LastDownloadStart = System.DateTime.Now.ToUniversalTime();
        oACISRemoteSiteInfo.Revision = System.Convert.ToInt32(AcisConstant.Site_Fld_Revision.DefaultValue);
        oACISRemoteSiteInfo.LicenseVersion = System.Convert.ToInt32(AcisConstant.Site_Fld_LicenseVersion.DefaultValue);

        // AddSite takes the admin lock again; the monitor is re-entrant and the semaphore is
        // already held, so only the counter changes.
        AddSite(oACISRemoteSiteInfo);

        // Counts all sites on licensed non-system profiles with no station license; -1 means the
        // remote-site license has room, any other value is the exhausted license ID.
        int nLicenseId = CheckForSufficientACISRemoteSiteLicensing(null as IAcisSiteProfile, 0);

        if (nLicenseId != -1)
        {
          // The new row is kept but placed on None before the exception names the license that ran
          // out.
          AssignProfileToSite(m_oNoneProfile, oACISRemoteSiteInfo, false);
          throw new AcisConfigException(this, AcisConfigExceptionEnum.AssignNoneProfile, oDefaultProfile.Name, oACISRemoteSiteInfo.SiteName, GetSystemLicenseName(nLicenseId));
        }

        AssignProfileToSite(oDefaultProfile, oACISRemoteSiteInfo, true);

        // Bumps the stored admin revision so other processes reload their caches.
        UpdateAcisAdminRevision();

        return oACISRemoteSiteInfo;
      }
    }

    /// <summary>
    /// Stores the profile from GetDefaultProfileForSite on the site object and then checks out its
    /// licenses through the non-throwing AssignProfileToSites path.
    /// </summary>
    internal void AssignDefaultProfileToSite(IAcisRemoteSiteInfo oSite)
    {
      IAcisSiteProfile oProfile = GetDefaultProfileForSite(oSite);
      oSite.Profile = oProfile;
      AssignProfileToSite(oProfile, oSite);
    }

    /// <summary>
    /// Picks the profile for a new site by m_nSiteAssignmentOption: Default uses the default
    /// profile; SiteNameDefault and SiteNameNone use a profile named like the site, else the
    /// default or None profile; None uses None; any other value uses the central profile only when
    /// the site's profile ID equals the stored central profile ID. With SiteNameDefault, a site
    /// named Branch1 gets profile Branch1 if it exists. A profile whose licenses cannot be covered
    /// is replaced by None.
    /// </summary>
    private IAcisSiteProfile GetDefaultProfileForSite(IAcisRemoteSiteInfo oSite)
    {
      IAcisSiteProfile oProfile = m_oNoneProfile;

      switch (m_nSiteAssignmentOption)
      {
        case AcisOption.Default:
          oProfile = m_oDefaultProfile;
          break;
        case AcisOption.SiteNameDefault:
          if ((oProfile = GetProfileByName(oSite.SiteName)) == null)
          {
            oProfile = m_oDefaultProfile;
          }
          break;
        case AcisOption.SiteNameNone:
          if ((oProfile = GetProfileByName(oSite.SiteName)) == null)
          {
            oProfile = m_oNoneProfile;
          }
          break;
        case AcisOption.None:
          oProfile = m_oNoneProfile;
          break;
        default:
          if (oSite.ProfileID == m_strCentralSiteProfileID)
          {
            oProfile = m_oCentralProfile;
          }
          break;
      }

      // With no site list the per-license demand is 0, so this fails only on a negative remaining
      // count other than -1 or on the remote-site license check.
      if (CheckForSufficientLicensing(null, oProfile) > -1)
      {
        oProfile = m_oNoneProfile;
      }

      return oProfile;
    }

    /// <summary>
    /// Passes the activation pair to the license server and, in finally, reloads caches if the
    /// license server changed, whether or not the call succeeded.
    /// </summary>
    public string UseVolumeActivations(string strOldActivation, string strNewActivation, ref int nChallenge)
    {
      try
      {
        return LicClientConn.UseVolumeActivations(strOldActivation, strNewActivation, ref nChallenge);
      }
      catch (Exception exc)
      {
        AcisConfigException.ThrowAcisConfigException(this, exc);
        return "";
      }
      finally
      {
        CheckForLicenseServerChange();
      }
    }

    /// <summary>
    /// Marks caches stale; the next InitAfterTooLong reloads regardless of elapsed time.
    /// </summary>
    public void ChangeNotified()
    {
      m_bChanged = true;
    }

    /// <summary>
    /// Init copies this into the module data reader and the database connection.
    /// </summary>
    public bool DisabledResourceLookup
    {
      get { return m_bDisabledResourceLookup; }
      set { m_bDisabledResourceLookup = value; }
    }

    /// <summary>
    /// Bumps the stored admin revision before notifying, so listeners that check the revision see
    /// the new value.
    /// </summary>
    public void BroadcastChangeNotification()
    {
      try
      {
        UpdateAcisAdminRevision();
        ACIAdmin.BroadcastChangeNotification();
      }
      catch (Exception exc)
      {
        AcisConfigException.ThrowAcisConfigException(this, exc);
      }
    }

    /// <summary>
    /// Runs the revision procedure and increments the cached revision alongside, so
    /// RevisionHasChanged does not take this process's own write for an outside change as long as
    /// the procedure advances the stored value by one.
    /// </summary>
    private void UpdateAcisAdminRevision()
    {
      KdoCommand oCommand = null;

      try
      {
        oCommand = m_oDatabase.GetNewCommand("procUpdateAcisAdminRevision", CommandType.kdoCommandTypeSP);
        m_oDatabase.ExecuteCommand(oCommand, false);
        m_nAdminRevision++;
      }
      finally
      {
        if (oCommand != null)
        {
          if (Marshal.IsComObject(oCommand)) Marshal.ReleaseComObject(oCommand);
          oCommand = null;
        }
      }
    }

    public AcisOption GetOption()
    {
      return m_nSiteAssignmentOption;
    }

    /// <summary>
    /// The UPDATE matches the row by its current cached value: switching from option 1 to 3 sets
    /// the column to 3 where it is 1. The cache changes only after the statement succeeds.
    /// </summary>
    public void SaveOption(AcisOption eOption)
    {
      try
      {
        string strSQL = "UPDATE AcisCOptions SET "
            + AcisConstant.Option_Fld_DefaultBehavior.FieldName + " = " + ((int)eOption)
            + " WHERE " + AcisConstant.Option_Fld_DefaultBehavior.FieldName + " = "
            + ((int)m_nSiteAssignmentOption);

        ExecuteSQL(strSQL);
        m_nSiteAssignmentOption = eOption;
      }
      catch (Exception e)
      {
        throw e;
      }
    }

    /// <summary>
    /// Copies the values into a new array under the table's SyncRoot, so callers can iterate while
    /// other code adds or removes sites.
    /// </summary>
    public ICollection GetSites()
    {
      ICollection oValues;
      lock (m_oSiteHash.SyncRoot)
      {
        oValues = new AcisRemoteSiteInfo[m_oSiteHash.Count];
        m_oSiteHash.Values.CopyTo((Array)oValues, 0);
      }
      return oValues;
    }

    /// <summary>
    /// On a cache miss the row is loaded from AcisCSite into the cache; null when no such row
    /// exists or its profile did not resolve.
    /// </summary>
    public IAcisRemoteSiteInfo GetSiteByID(string strSiteGUID)
    {
      if (!m_oSiteHash.ContainsKey(strSiteGUID))
      {
        LoadSiteByID(strSiteGUID);
        if (!m_oSiteHash.ContainsKey(strSiteGUID))
        {
          return null;
        }
      }
      return ((IAcisRemoteSiteInfo)m_oSiteHash[strSiteGUID]);
    }

    /// <summary>
    /// Linear search over a snapshot with a culture-sensitive, case-sensitive comparison; the first
    /// match wins.
    /// </summary>
    public IAcisRemoteSiteInfo GetSiteByName(string strSiteName)
    {
      IAcisRemoteSiteInfo iSite = null;
      foreach (IAcisRemoteSiteInfo oSite in GetSites())
      {
        if (strSiteName.CompareTo(oSite.SiteName) == 0)
        {
          iSite = oSite;
          break;
        }
      }
      return iSite;
    }

    /// <summary>
    /// Inserts the site row and caches it in one transaction under the admin lock. The cache entry
    /// is added before commit, and Hashtable.Add throws for a GUID already cached, which rolls the
    /// insert back.
    /// </summary>
    private void AddSite(AcisRemoteSiteInfo oSite)
    {
      using (AcisAdminLock oLock = new AcisAdminLock())
      {
        IKdoRecordset oRecordset = null;
        oLock.Lock(m_oGlobalSemaphore);

        try
        {
          BeginTransactionUpdateOnlyOnce();
          oRecordset = OpenTableForInsert("AcisCSite");
          oRecordset.AddNew();
          oSite.Update(oRecordset);
          oRecordset.Update();
          m_oSiteHash.Add(oSite.SiteGUID, oSite);
          CommitTransaction();
        }
        catch (Exception exc)
        {
          RollbackTransaction();
          AcisConfigException.ThrowAcisConfigException(this, exc);
        }
        finally
        {
          if (oRecordset != null)
          {
            oRecordset.Close();
            if (Marshal.IsComObject(oRecordset)) Marshal.ReleaseComObject(oRecordset);
            oRecordset = null;
          }
        }
      }
    }

    /// <summary>
    /// Checks the site's features back in on the license server, deletes its row and cache entry,
    /// then rewrites the stored license checksum so other processes see the change.
    /// </summary>
    public void RemoveSite(string strSiteGuid)
    {
      using (AcisAdminLock oLock = new AcisAdminLock())
      {
        oLock.Lock(m_oGlobalSemaphore);

        try
        {
          LicClientConn.RemoteCheckInFeatures(strSiteGuid, m_oCurrentSiteInfo.SiteGuidString);

          string strSQL = "DELETE FROM AcisCSite WHERE " + AcisConstant.Site_Fld_SiteGUID.FieldName + " = "
            + m_oDatabase.FormatValue("AcisCSite", AcisConstant.Site_Fld_SiteGUID.FieldName, strSiteGuid);
          ExecuteSQL(strSQL);

          m_oSiteHash.Remove(strSiteGuid);

          // Passing true first reloads caches if the admin revision moved, so the checksum is
          // computed over current sites.
          UpdateLicenseServerChecksum(true);
        }
        catch (Exception exc)
        {
          AcisConfigException.ThrowAcisConfigException(this, exc);
        }
      }          
    }

    /// <summary>
    /// Writes the cached revision plus one and updates the cached value only after the statement
    /// succeeds; cached 4 writes 5, then caches 5. A new revision changes the sum
    /// ComputeLicenseChecksum builds, which is how HasLicenseServerChanged in other processes
    /// notices it.
    /// </summary>
    private void UpdateSiteAdminVersion(AcisRemoteSiteInfo oSite)
    {
      try
      {
        string strSQL = "UPDATE AcisCSite SET "
            + AcisConstant.Site_Fld_LastACISAdminRevision.FieldName + " = "
            + (oSite.LastACISAdminRevision + 1)
            + " WHERE " + AcisConstant.Site_Fld_SiteGUID.FieldName + " = '" + oSite.SiteGUID + "'";
        ExecuteSQL(strSQL);
        oSite.LastACISAdminRevision = oSite.LastACISAdminRevision + 1;
      }
      catch (Exception exc)
      {
        AcisConfigException.ThrowAcisConfigException(this, exc);
      }
    }

    /// <summary>
    /// This member and the next five pass straight to the module and batch class data reader that
    /// Init loads.
    /// </summary>
    public ICollection GetACModuleList()
    {
      return m_oACDataReader.GetModuleList();
    }

    public ICollection GetACBatchClassList()
    {
      return m_oACDataReader.GetBatchClassList();
    }

    public ICollection GetUsers()
    {
      return m_oACDataReader.GetUsers();
    }

    public ICollection GetACModulesByUser(int nProfilePrimaryKey)
    {
      return m_oACDataReader.GetModulesByUser(nProfilePrimaryKey);
    }

    public ICollection GetACBatchClassesByUser(int nProfilePrimaryKey)
    {
      return m_oACDataReader.GetBatchClassesByUser(nProfilePrimaryKey);
    }

    public void DeleteUser(int nProfilePrimaryKey)
    {
      m_oACDataReader.DeleteUser(nProfilePrimaryKey);
    }

    /// <summary>
    /// A miss loads that profile and its child rows from the database; null means no such profile
    /// exists.
    /// </summary>
    public IAcisSiteProfile GetProfileByID(string strProfileID)
    {
      if (!m_oProfileIDHash.ContainsKey(strProfileID))
      {
        LoadProfileByID(strProfileID);
        if (!m_oProfileIDHash.ContainsKey(strProfileID))
        {
          return null;
        }
      }
      return (IAcisSiteProfile)m_oProfileIDHash[strProfileID];
    }

    /// <summary>
    /// Names match case-insensitively; a miss resolves the name to an ID in AcisCProfile and loads
    /// by ID.
    /// </summary>
    public IAcisSiteProfile GetProfileByName(string strProfileName)
    {
      if (!m_oProfileNameHash.ContainsKey(strProfileName))
      {
        LoadProfileByName(strProfileName);
        if (!m_oProfileNameHash.ContainsKey(strProfileName))
        {
          return null;
        }
      }
      return (IAcisSiteProfile)m_oProfileNameHash[strProfileName];
    }

    /// <summary>
    /// Returns the live cache values, not a copy.
    /// </summary>
    public ICollection GetProfiles()
    {
      return m_oProfileIDHash.Values;
    }

    /// <summary>
    /// Inserts a profile and its child rows in one transaction under the admin lock. The row is
    /// first written with the in-progress revision -1, then children are added, then the revision
    /// becomes the old value plus one (0 becomes -1 during the write and 1 after it), so a
    /// concurrent LoadProfileUtility that sees -1 waits and reloads.
    /// </summary>
    public void AddProfile(AcisSiteProfile oProfile)
    {
      using (AcisAdminLock oLock = new AcisAdminLock())
      {
        IKdoRecordset oRecordset = null;
        oLock.Lock(m_oGlobalSemaphore);
        try
        {
          BeginTransactionUpdateOnlyOnce();
          oRecordset = OpenTableForInsert("AcisCProfile");
          oRecordset.AddNew();
          int nRevision = oProfile.Revision;
          oProfile.Revision = cm_nProfileUpdateInProgress;
          oProfile.Update(oRecordset);
          oRecordset.Update();
          // Children are deleted by profile ID before being added, licenses included because the
          // flag is true.
          UpdateProfileChildren(oProfile, true);
          AddProfileToCache(oProfile);
          oProfile.Revision = nRevision + 1;
          oProfile.Update(oRecordset);
          oRecordset.Update();
          CommitTransaction();
        }
        catch (Exception exc)
        {
          RollbackTransaction();
          AcisConfigException.ThrowAcisConfigException(this, exc);
        }
        finally
        {
          if (oRecordset != null)
          {
            oRecordset.Close();
            if (Marshal.IsComObject(oRecordset)) Marshal.ReleaseComObject(oRecordset);
            oRecordset = null;
          }
        }
      }
    }

    /// <summary>
    /// Refuses with ProfileIsAssigned when any AcisCSite row references the profile; otherwise
    /// deletes it and its children through procDeleteProfile and drops it from both caches after
    /// commit. The name must resolve through GetProfileByName first.
    /// </summary>
    public void RemoveProfile(string strProfileName)
    {
      IAcisSiteProfile oProfile = GetProfileByName(strProfileName);
      string strProfileID = oProfile.ProfileID;

      using (AcisAdminLock oLock = new AcisAdminLock())
      {
        oLock.Lock(m_oGlobalSemaphore);

        // First check to see if any site (other than central) references this profile
        // NOTE: AcisCSite contains all but the central site; AcisCProcess contains central.
        string strSQL = "SELECT * FROM AcisCSite WHERE " + AcisConstant.Site_Fld_ProfileID.FieldName + " = '" 
                        + strProfileID + "'";
        IKdoRecordset oRecordset = this.OpenRecordset(strSQL);
        bool bIsAssigned;
        using (new KcRecordset(ref oRecordset))
        {
          // Only row existence matters; the recordset is closed before the check throws.
          bIsAssigned = !(oRecordset.EOF);
          oRecordset.Close();
          if (bIsAssigned)
          {
            throw new AcisConfigException(this, AcisConfigExceptionEnum.ProfileIsAssigned);
          }
        }
        try
        {
          // A plain transaction, where the other writers here also call UpdateOnlyOnce.
          this.BeginTransaction();
          IKdoCommand oCommand = m_oDatabase.GetNewCommand("procDeleteProfile", CommandType.kdoCommandTypeSP);
          using (new KcCommand(ref oCommand))
          {
            KdoParameter oProfileIDParameter = oCommand.AddParameter("strProfileID", strProfileID, 38, ParameterType.kdoParamInput);
            using (new KcParameter(ref oProfileIDParameter))
              oCommand.Execute(false);
          }
          this.CommitTransaction();
          RemoveProfileFromCache(strProfileID, strProfileName);
        }
        catch (Exception exc)
        {
          this.RollbackTransaction();
          AcisConfigException.ThrowAcisConfigException(this, exc);
        }
      }
    }

    /// <summary>
    /// Saves the profile and refreshes its cache entries under the admin lock; returns true
    /// whenever no exception is thrown.
    /// </summary>
    public bool UpdateProfile(AcisSiteProfile oProfile, bool bLicenseChanged)
    {
      using (AcisAdminLock oLock = new AcisAdminLock())
      {
        oLock.Lock(m_oGlobalSemaphore);
        this.UpdateProfileData(oProfile, bLicenseChanged);
        this.UpdateProfileInCache(oProfile);
      }
      return true;
    }

    /// <summary>
    /// Saves every cached profile by name; the &amp;&amp; stops calling UpdateProfile after the
    /// first false result.
    /// </summary>
    public bool UpdateAllProfiles(bool bLicenseChanged)
    {
      bool bSave = true;
      string[] oProfileNames = GetProfileNames();
      foreach (string strProfileName in oProfileNames)
      {
        AcisSiteProfile oProfile = (AcisSiteProfile)GetProfileByName(strProfileName);
        bSave = bSave && UpdateProfile(oProfile, bLicenseChanged);
      }
      return bSave;
    }

    /// <summary>
    /// Returns profile names from procGetProfilesWithBchRtgToSit; the array is sized by the
    /// recordset's RowCount before reading.
    /// </summary>
    public string[] GetProfilesWithBatchRoutingsToSite(string strSiteGUID)
    {
      string strProfileName;
      string[] oNames = null;

      try
      {
        IKdoCommand oCommand = null;

        oCommand = m_oDatabase.GetNewCommand("procGetProfilesWithBchRtgToSit", CommandType.kdoCommandTypeSP);

        using (new KcCommand(ref oCommand))
        {
          KdoParameter oSiteGuidParameter = oCommand.AddParameter("strSiteGUID", strSiteGUID, 38, ParameterType.kdoParamInput);
          using (new KcParameter(ref oSiteGuidParameter))
          {
            IKdoRecordset oRowset = null;
            oRowset = oCommand.OpenRecordset();

            using (new KcRecordset(ref oRowset))
            {
              oNames = new string[oRowset.RowCount];

              int i = 0;
              while (!oRowset.EOF)
              {
                strProfileName = oRowset.get_FieldValueString(AcisConstant.Profile_Fld_Name.FieldName);
                oNames[i++] = strProfileName;
                oRowset.MoveNext();
              }
            }
          }
        }
      }
      catch (Exception exc)
      {
        oNames = new string[0];        
        AcisConfigException.ThrowAcisConfigException(this, exc);
      }
      return oNames;
    }

    /// <summary>
    /// Snapshot of profile names taken under the ID table's SyncRoot; the array size comes from
    /// Count read just before.
    /// </summary>
    public string[] GetProfileNames()
    {
      int nCount = m_oProfileIDHash.Count;
      int i = 0;
      string[] oNames = new string[nCount];
      lock (m_oProfileIDHash.SyncRoot)
      {
        foreach (AcisSiteProfile oProfile in m_oProfileIDHash.Values)
        {
          oNames[i] = oProfile.Name;
          i++;
        }
      }
      return oNames;
    }

    /// <summary>
    /// May reload every cache first, so the system profile objects returned are current.
    /// </summary>
    public IAcisSiteProfile GetSystemProfile(ProfileEnum eProfile)
    {
      InitAfterTooLong();
      switch (eProfile)
      {
        case ProfileEnum.None:
          return m_oNoneProfile;
        case ProfileEnum.Default:
          return m_oDefaultProfile; ;
        case ProfileEnum.Central:
          return m_oCentralProfile;
        default:
          return null;
      }
    }

    /// <summary>
    /// Matches on ProfileID over a snapshot of the site cache.
    /// </summary>
    public ArrayList GetAssignedSites(IAcisSiteProfile oProfile)
    {
      ArrayList oAssignedSites = new ArrayList();
      foreach (AcisRemoteSiteInfo oSite in GetSites())
      {
        if (oSite.ProfileID == oProfile.ProfileID)
          oAssignedSites.Add(oSite);
      }
      return oAssignedSites;
    }

    /// <summary>
    /// Returns -1 when moving the sites to oNewProfile fits the feature licenses, otherwise the
    /// first license ID exceeded. For each limited license the extra demand is sites × new count
    /// minus what the sites' current profiles hold: 3 sites moving to a profile needing 2, each now
    /// holding 1, need 6 - 3 = 3, which fails when only 2 remain. When the new profile carries a
    /// station license, the remote-site license is not checked.
    /// </summary>
    public int CheckForSufficientLicensing(ArrayList oSiteArray, IAcisSiteProfile oNewProfile)
    {
      ArrayList oOldProfileArray = new ArrayList();

      if (oSiteArray != null) foreach (IAcisRemoteSiteInfo oSite in oSiteArray)
      {
        oOldProfileArray.Add(GetProfileByID(oSite.ProfileID));
      }

      Hashtable oLicChangedHash = new Hashtable();
      int nAssignedSiteCount = oOldProfileArray.Count;
      bool bCheckRemoteSiteLicensing = true;

      foreach (AcisProfileFeatureLicense oLicense in oNewProfile.FeatureLicenseList)
      {
        // Available is the remaining count from LoadLicenseFromServer; -1 marks a license without
        // a maximum, which is never counted against.
        if (((AcisFeatureLicense)m_oFeatureLicenseHash[oLicense.LicenseID]).Available != -1)
        {
          oLicChangedHash.Add(oLicense.LicenseID, nAssignedSiteCount * oLicense.Count);

          // old - new counts
          if (oOldProfileArray != null) foreach (IAcisSiteProfile oOldProfile in oOldProfileArray)
            {
              oLicChangedHash[oLicense.LicenseID] = (int)oLicChangedHash[oLicense.LicenseID] - oOldProfile.GetLicenseCount(oLicense.LicenseID);
            }

          if ((int)oLicChangedHash[oLicense.LicenseID] >
              ((AcisFeatureLicense)m_oFeatureLicenseHash[oLicense.LicenseID]).Available)
          {
            return oLicense.LicenseID;
          }

          // A station license on the profile means its sites need no remote-site license.
          if (oLicense.LicenseID == cm_nLicenseStation || oLicense.LicenseID == cm_nLicenseConcurrentStation)
          {
            bCheckRemoteSiteLicensing = false;
          }
        }
      }

      if (bCheckRemoteSiteLicensing)
      {
        return CheckForSufficientACISRemoteSiteLicensing(oSiteArray, oNewProfile);
      }
      return -1;
    }

    /// <summary>
    /// Checks a changed profile against its own counts: each limited license needs assigned ×
    /// (current + change) minus assigned × GetLicenseCount. With 2 sites, current count 1, change 3
    /// and GetLicenseCount 1: 2 × 4 - 2 = 6, which fails if fewer than 6 remain. Values in
    /// oLicChangedHash are read as AcisProfileFeatureLicense objects keyed by license ID; absent
    /// keys count as 0.
    /// </summary>
    public int CheckProfileForSufficientLicensing(IAcisSiteProfile oOldProfile, Hashtable oLicChangedHash, int nAssignedSiteCount)
    {
      Hashtable oTempHash = new Hashtable();
      foreach (AcisProfileFeatureLicense oLicense in oOldProfile.FeatureLicenseList)
      {
        if (((AcisFeatureLicense)m_oFeatureLicenseHash[oLicense.LicenseID]).Available != -1)
        {
          int nCount = 0;
          if (oLicChangedHash[oLicense.LicenseID] != null)
          {
            nCount = ((AcisProfileFeatureLicense)oLicChangedHash[oLicense.LicenseID]).Count;
          }
          oTempHash.Add(oLicense.LicenseID, nAssignedSiteCount * (oLicense.Count + nCount));
          oTempHash[oLicense.LicenseID] = (int)oTempHash[oLicense.LicenseID] -
        oOldProfile.GetLicenseCount(oLicense.LicenseID) * nAssignedSiteCount;

          if ((int)oTempHash[oLicense.LicenseID] >
              ((AcisFeatureLicense)m_oFeatureLicenseHash[oLicense.LicenseID]).Available)
          {
            return oLicense.LicenseID;
          }
        }
      }

      return -1;
    }

    /// <summary>
    /// Counts sites that need the remote-site license: those on profiles other than None, Central
    /// and oCurrentProfile that hold feature licenses but no station license, plus
    /// nAssignedSiteCount. Returns -1 for a None profile, a profile with a station license,
    /// evaluation mode, no such profile, or a total within the maximum; otherwise the license ID.
    /// Four counted sites plus 1 against a maximum of 4 return the ID.
    /// </summary>
    public int CheckForSufficientACISRemoteSiteLicensing(IAcisSiteProfile oCurrentProfile, int nAssignedSiteCount)
    {
      int nSiteCount = 0;
      bool bUsesACISRemoteSite = false;

      // short-circuit if profile does not have WBK for scan.exe, central site must always have one license for itself!
      if ((oCurrentProfile != null) && (oCurrentProfile.SystemProfile == ProfileEnum.None))
      {
        return -1;
      }

      // A profile holding a station license for scan.exe needs no remote site license
      if (oCurrentProfile != null)
      {
        foreach (AcisProfileFeatureLicense oLicense in oCurrentProfile.FeatureLicenseList)
        {
          if (cm_nLicenseStation == oLicense.LicenseID
              || cm_nLicenseConcurrentStation == oLicense.LicenseID)
          {
            return -1;
          }
        }
      }

      // Also refreshes the cached flag returned by IsEvaluationMode.
      m_bIsEvalLicense = LicClientConn.IsEvaluationMode();

      if (m_bIsEvalLicense)
      {
        return -1;
      }

      foreach (AcisSiteProfile oProfile in GetProfiles())
      {
        if (oProfile.SystemProfile != ProfileEnum.None &&
            oProfile.SystemProfile != ProfileEnum.Central &&
            oProfile.FeatureLicenseList != null &&
            oProfile.FeatureLicenseList.Count > 0)
        {
          if (oCurrentProfile == null || !(oProfile.ProfileID == oCurrentProfile.ProfileID))
          {
            int nLicenseIdWb = cm_nLicenseStation;
            int nLicenseIdWbk = cm_nLicenseConcurrentStation;

            // If both license counts are 0, don't count this site
            if (oProfile.GetLicenseNameByID(nLicenseIdWb) == string.Empty &&
              oProfile.GetLicenseNameByID(nLicenseIdWbk) == string.Empty)
            {
              ArrayList oAssignedSites = GetAssignedSites(oProfile);
              nSiteCount += (oAssignedSites.Count);
              bUsesACISRemoteSite = true;
            }
          }
        }
      }

      nSiteCount += nAssignedSiteCount;

      // nAssignedSiteCount alone does not trigger the check; at least one other counted profile
      // must exist.
      if (nSiteCount > 0 && bUsesACISRemoteSite)
      {
        // there is a remote ACIS Site and we're over limit 0
        int nLicenseId = cm_nLicenseAcisRemoteSite;
        LicClientInfo oACISRemoteSiteLicense = null;
        try
        {
          // If the license server cannot describe the remote-site license, it is treated as
          // exhausted and its ID returned.
          oACISRemoteSiteLicense = LicClientConn.GetLicenseInfoFromID(nLicenseId);
        }
        catch
        {
          return nLicenseId;
        }
        if (nSiteCount > oACISRemoteSiteLicense.FeatureCountMax)
        {
          return oACISRemoteSiteLicense.ID;
        }
      }

      // we are under the limit
      return -1;
    }

    /// <summary>
    /// Variant for moving a list of sites to oNewProfile. After counting sites of all qualifying
    /// profiles it adds the list when the new profile is licensed and not a system profile, then
    /// subtracts each listed site whose current profile has feature licenses. Four counted plus 2
    /// sites moving from an unlicensed profile give 6, which fails against a maximum of 5; moving 2
    /// already licensed sites gives 4 + 2 - 2 = 4.
    /// </summary>
    private int CheckForSufficientACISRemoteSiteLicensing(ArrayList oSiteArray, IAcisSiteProfile oNewProfile)
    {
      int nSiteCount = 0;
      bool bUsesACISRemoteSite = false;

      // short-circuit if new profile does not have WBK for scan.exe, central site must always have one license for itself!
      if (oNewProfile.SystemProfile == ProfileEnum.None)
      {
        return -1;
      }

      m_bIsEvalLicense = LicClientConn.IsEvaluationMode();

      if (m_bIsEvalLicense)
      {
        return -1;
      }

      foreach (AcisSiteProfile oProfile in GetProfiles())
      {
        if (oProfile.SystemProfile != ProfileEnum.None &&
            oProfile.SystemProfile != ProfileEnum.Central &&
            oProfile.FeatureLicenseList != null &&
            oProfile.FeatureLicenseList.Count > 0)
        {
          int nLicenseIdWb = cm_nLicenseStation;
          int nLicenseIdWbk = cm_nLicenseConcurrentStation;

          // If both license counts are 0, don't count this site
          if (oProfile.GetLicenseNameByID(nLicenseIdWb) == string.Empty &&
            oProfile.GetLicenseNameByID(nLicenseIdWbk) == string.Empty)
          {
            ArrayList oAssignedSites = GetAssignedSites(oProfile);
            nSiteCount += (oAssignedSites.Count);
            bUsesACISRemoteSite = true;
          }
        }
      }

      if (bUsesACISRemoteSite)
      {
        if (oSiteArray != null)
        {
          // add for profile we are changing
          if (oNewProfile.SystemProfile != ProfileEnum.None &&
              oNewProfile.SystemProfile != ProfileEnum.Central &&
              oNewProfile.FeatureLicenseList.Count > 0)
          {
            // The new profile adds every listed site to the count when it is licensed and not None
            // or Central.
            nSiteCount += oSiteArray.Count;
          }

          // remove for sites still using old profile
          foreach (IAcisRemoteSiteInfo oSite in oSiteArray)
          {
            // A listed site already on a licensed profile is subtracted, since the counting loop
            // may already include it.
            if (oSite.Profile.FeatureLicenseList.Count > 0)
            {
              nSiteCount--;
            }
          }
        }

        if (nSiteCount > 0)
        {
          // there is a remote ACIS Site and we're over limit 0
          int nLicenseId = cm_nLicenseAcisRemoteSite;
          LicClientInfo oACISRemoteSiteLicense = null;
          try
          {
            oACISRemoteSiteLicense = LicClientConn.GetLicenseInfoFromID(nLicenseId);
          }
          catch
          {
            return nLicenseId;
          }
          if (nSiteCount > oACISRemoteSiteLicense.FeatureCountMax)
          {
            return oACISRemoteSiteLicense.ID;
          }
        }
      }

      // we are under the limit
      return -1;
    }

    /// <summary>
    /// Public entry that reassigns without throwing when a site falls back to None.
    /// </summary>
    public void AssignProfileToSites(
      IAcisSiteProfile oNewProfile, 
      ArrayList oSiteArray)
    {
      AssignProfileToSites(oNewProfile, oSiteArray, false);
    }

    /// <summary>
    /// Moves the sites to oNewProfile under the admin lock, retrying once after a license
    /// resynchronization when a checkout fails. When a single site fails first, it is put on None
    /// to release its licenses before the retry. If the retry also fails, the failed site and those
    /// after it go to None through UpdateDatabaseForRemoteSiteLicenseChanges, and AssignNoneProfile
    /// is thrown only when requested.
    /// </summary>
    private void AssignProfileToSites(
      IAcisSiteProfile oNewProfile, 
      ArrayList oSiteArray,
      bool bThrowIfNoneProfileAutoAssigned)
    {
      // An empty list returns before any lock or license call.
      if (oSiteArray.Count == 0)
      {
        return;
      }

      using (AcisAdminLock oLock = new AcisAdminLock())
      {
        oLock.Lock(m_oGlobalSemaphore);

        IAcisRemoteSiteInfo oFailedSite;
        int nFailedLicenseId;

        AssignProfileToSites(oNewProfile, oSiteArray, out oFailedSite, out nFailedLicenseId);

        if (oFailedSite == null)
        {
          return;
        }

        if (oSiteArray.Count == 1)
        {
          // If attempting to AssignProfileToSites for just one site, then
          // assign the None License profile to the remote site to save capacity.
          AssignProfileToSites(m_oNoneProfile, oSiteArray, out oFailedSite, out nFailedLicenseId);
        }

        // make sure central site license config matches licenses that new profiles are referring to
        SyncLicensesAlwaysWithoutBroadcast();
        // Second attempt, made after the central license configuration has been pushed to the
        // license server.
        AssignProfileToSites(oNewProfile, oSiteArray, out oFailedSite, out nFailedLicenseId);

        if (oFailedSite == null)
        {
          return;
        }

        // false: apart from the failed site and those after it, only sites whose license version
        // changed are rewritten.
        UpdateDatabaseForRemoteSiteLicenseChanges(oSiteArray, false, oFailedSite.SiteGUID);

        if (bThrowIfNoneProfileAutoAssigned)
        {
          throw new AcisConfigException(
            this,
            AcisConfigExceptionEnum.AssignNoneProfile,
            oNewProfile.Name,
            oFailedSite.SiteName,
            oNewProfile.GetLicenseNameByID(nFailedLicenseId));
        }
      }
    }

    /// <summary>
    /// Checks in the current licenses of every listed site that has any, then checks out the new
    /// profile's licenses site by site and saves each site row. oFailedSite holds the site being
    /// checked out and is cleared after success, so a non-null value on return names the first
    /// failure. Failures other than a checkout for a non-None profile are wrapped as
    /// AssignProfileError.
    /// </summary>
    private void AssignProfileToSites(
      IAcisSiteProfile oNewProfile,
      ArrayList oSiteArray,
      out IAcisRemoteSiteInfo oFailedSite,
      out int nFailedLicenseId)
    {
      nFailedLicenseId = 0;
      oFailedSite = null; // first failed site in case of failure

      try
      {
        foreach (IAcisRemoteSiteInfo oSite in oSiteArray)
        {
          if (oSite.HasLicensesAssigned)
          {
            LicClientConn.RemoteCheckInFeatures(oSite.SiteGUID, m_oCurrentSiteInfo.SiteGuidString);
          }
        }

        // A site holding no licenses that moves to a profile with none skips the checkout.
        bool bHasLicenses = (oNewProfile.FeatureLicenseList.Count > 0 || oNewProfile.VolumeLicenseLimitList.Count > 0);

        try
        {
          foreach (IAcisRemoteSiteInfo oSite in oSiteArray)
          {
            if (oSite.HasLicensesAssigned || bHasLicenses)
            {
              oFailedSite = oSite;
              nFailedLicenseId = 0;
              RemoteCheckoutLicense(oSite, oNewProfile, ref nFailedLicenseId);
              oFailedSite = null;
            }

            oSite.Profile = oNewProfile;
            UpdateRemoteSite(oSite);
          }
        }
        catch (Exception oTryBlockException)
        {
          // A non-None profile with a license ID still recorded means the checkout itself failed:
          // the method returns with oFailedSite and nFailedLicenseId set, and the caller chooses
          // the fallback.
          if (oNewProfile.ProfileID != m_oNoneProfile.ProfileID && nFailedLicenseId != 0)
          {
            // Indicates Exception Must Have Occured in RemoteCheckoutLicense().
            // When assigning the None Profile to a remote site with no license
            // it is possible remote site had no licenses and the license 
            // server was at max. exception in this case can be safely ignored.
            return;
          }
          throw oTryBlockException;
        }

        // Reached only when every site was assigned; the stored checksum is then rebuilt from the
        // new site revisions.
        UpdateLicenseServerChecksum(true);
      }
      catch (Exception exc)
      {
        AcisConfigException.ThrowAcisConfigExceptionOverride(this, AcisConfigExceptionEnum.AssignProfileError, exc);
      }
    }

    /// <summary>
    /// Live cache values loaded by LoadLicenseFromServer.
    /// </summary>
    public ICollection GetAvailableFeatureLicenses()
    {
      return m_oFeatureLicenseHash.Values;
    }

    public ICollection GetAvailableVolumeLicenses()
    {
      return m_oVolumeLicenseHash.Values;
    }
    /// <summary>
    /// True when checking the enterprise feature license raises no LicClientException; other
    /// exceptions propagate.
    /// </summary>
    public bool HasEnterpriseLicense()
    {
      bool bResult = false;

      int nLicenseCount = 0;
      try
      {
        LicClientConn.CheckFeatureLicense(cm_nLicenseEnterprise, ref nLicenseCount);
        bResult = true;
      }
      catch (LicClientException)
      {
      }
      return bResult;
    }

    /// <summary>
    /// Adds a batch class to a named profile and saves it without a license change. Nothing happens
    /// when the profile does not exist, already lists the class, or the class is not in the data
    /// reader's batch class list; adding clears AllBatchClasses so the explicit list applies.
    /// </summary>
    public void AddBatchClassToProfile(string strProfileName, int nBatchClassID)
    {
      AcisSiteProfile oProfile = (AcisSiteProfile)GetProfileByName(strProfileName);
      if (oProfile != null)
      {
        foreach (AcisProfileBatchClass oBatchClass in oProfile.BatchClassList)
        {
          if (oBatchClass.BatchClassID == nBatchClassID)
          {
            return;
          }
        }
        foreach (ACBatchClass oABatchClass in GetACBatchClassList())
        {
          if (oABatchClass.BatchClassID == nBatchClassID)
          {
            AcisProfileBatchClass oNewBatchClass = new AcisProfileBatchClass(oABatchClass, oProfile);
            oProfile.AllBatchClasses = false;
            oProfile.AddBatchClass(oNewBatchClass);
            UpdateProfile(oProfile, false);
          }
        }
      }
    }

    /// <summary>
    /// Clears AllBatchClasses and saves even when the class was not listed; an unknown profile name
    /// does nothing.
    /// </summary>
    public void RemoveBatchClassFromProfile(string strProfileName, int nBatchClassID)
    {
      AcisSiteProfile oProfile = (AcisSiteProfile)GetProfileByName(strProfileName);
      if (oProfile != null)
      {
        oProfile.AllBatchClasses = false;
        oProfile.RemoveBatchClass(nBatchClassID);
        UpdateProfile(oProfile, false);
      }
    }

    /// <summary>
    /// Rebuilds the feature and volume license caches from the license server under the memory
    /// lock. Feature licenses store remaining = max - current (max 10 with 3 in use gives 7), or -1
    /// when the maximum is negative; volume licenses store periodic and absolute remaining and
    /// maximum. The boot GUID and activation checksum are recorded here only when none is stored
    /// yet; later updates come from UpdateLicenseServerChecksum.
    /// </summary>
    public void LoadLicenseFromServer()
    {
      using (AcisAdminMemoryLock oLock = new AcisAdminMemoryLock())
      {
        oLock.Lock();

        try
        {
          m_oFeatureLicenseHash.Clear();
          m_oVolumeLicenseHash.Clear();

          m_bIsEvalLicense = LicClientConn.IsEvaluationMode();

          int nCount = LicClientConn.GetLicenseCount();
          for (int nIndex = 0; nIndex < nCount; ++nIndex)
          {
            LicClientInfo oInfo = LicClientConn.GetLicenseInfoFromIndex(nIndex);

            if (oInfo.IsFeatureLicense())
            {
              int nRemainingCount = -1;

              int nMax = oInfo.FeatureCountMax;
              // A negative maximum leaves the remaining count at -1, which the licensing checks
              // skip.
              if (nMax >= 0)
              {
                nRemainingCount = nMax - oInfo.FeatureCountCurrent;
              }

              m_oFeatureLicenseHash.Add(oInfo.ID, new AcisFeatureLicense(oInfo.ID, oInfo.Name, nRemainingCount, nMax));
            }
            else if (oInfo.IsVolumeLicense())
            {
              m_oVolumeLicenseHash.Add(oInfo.ID,
                new AcisVolumeLicense(
                  oInfo.ID,
                  oInfo.Name,
                  (ACLicPeriodEnumTag)oInfo.PeriodicVolumeTime,
                  oInfo.PeriodicVolumeMax - oInfo.PeriodicVolumeCurrent,
                  oInfo.PeriodicVolumeMax,
                  oInfo.AbsoluteVolumeMax - oInfo.AbsoluteVolumeCurrent,
                  oInfo.AbsoluteVolumeMax));
            }
          }

          if (string.IsNullOrEmpty(m_strLastLicenseServerGuid))
          {
            m_strLastLicenseServerGuid = LicClientConn.ServerBootGuid;

            m_nLicenseActivationChecksum = LicClientConn.GetActivationChecksum();
          }
        }
        catch (LicClientException)
        {
          // License client errors propagate unchanged; anything else is wrapped as
          // LoadLicenseError.
          throw;
        }
        catch (Exception exc)
        {
          AcisConfigException.ThrowAcisConfigExceptionOverride(this, AcisConfigExceptionEnum.LoadLicenseError, exc);
        }
      }
    }

    /// <summary>
    /// Asks the server directly rather than the cache; returns -1 for volume licenses and for
    /// features without a maximum.
    /// </summary>
    public int GetLicenseRemainingCountByID(int nLicenseID)
    {
      int nRemainingCount = -1;
      try
      {
        LicClientInfo oInfo = LicClientConn.GetLicenseInfoFromID(nLicenseID);

        if (oInfo.IsFeatureLicense())
        {
          int nMax = oInfo.FeatureCountMax;
          if (nMax >= 0)
          {
            nRemainingCount = nMax - oInfo.FeatureCountCurrent;
          }
        }
      }
      catch (LicClientException)
      {
        throw;
      }
      catch (Exception exc)
      {
        AcisConfigException.ThrowAcisConfigExceptionOverride(this, AcisConfigExceptionEnum.LoadLicenseError, exc);
      }
      return nRemainingCount;
    }

    /// <summary>
    /// Localized license name from the license server; errors are handled as in
    /// LoadLicenseFromServer.
    /// </summary>
    public string GetSystemLicenseName(int nLicenseID)
    {
      string strLicenseName = "";
      try
      {
        strLicenseName = LicClientConn.GetSystemLicenseName(nLicenseID);
      }
      catch (LicClientException)
      {
        throw;
      }
      catch (Exception exc)
      {
        AcisConfigException.ThrowAcisConfigExceptionOverride(this, AcisConfigExceptionEnum.LoadLicenseError, exc);
      }
      return strLicenseName;
    }

    /// <summary>
    /// Central site values resolved by InitSites; the GUID string is braced and upper-case.
    /// </summary>
    public string GetCentralSiteGUID()
    {
      return m_oCentralSiteInfo.SiteGuidString;
    }

    public string GetCentralSiteName()
    {
      return m_oCentralSiteInfo.SiteName;
    }

    public ICentralSiteInfo GetCentralSite()
    {
      return m_oCentralSiteInfo;
    }

    /// <summary>
    /// Logs, without changing any profile, each volume limit whose license is no longer among the
    /// available volume licenses.
    /// </summary>
    public void LogDeletedLicenseLimits()
    {
      foreach (IAcisSiteProfile oProfile in GetProfiles())
      {
        foreach (AcisProfileVolLicenseLimit oLicenseLimit in oProfile.VolumeLicenseLimitList)
        {
          bool bOK = false;
          foreach (AcisVolumeLicense oLicense in GetAvailableVolumeLicenses())
          {
            if (oLicense.LicenseID == oLicenseLimit.LicenseID)
            {
              bOK = true;
              break;
            }
          }
          if (!bOK)
          {
            AcisConfigException e = new AcisConfigException(this, AcisConfigExceptionEnum.LicenseNoLongerExists,
              GetSystemLicenseName(oLicenseLimit.LicenseID), oProfile.Name);
            AcisProfileManager.LogError("AcisProfileManager.LogDeletedLicenseLimits()", 0, 0, 0, 0, 0, e.Message, "", e.StackTrace);
          }
        }
      }
    }

    public bool ContainVolumeLicense(int nLicenseID)
    {
      return m_oVolumeLicenseHash.ContainsKey(nLicenseID);
    }

    #endregion

    #region IDisposable Members

    /// <summary>
    /// Releases the data reader, relinquishes the semaphore if still seized, closes the database
    /// and disposes the license client. Each step null-checks and clears its field, so a second
    /// call, or a call from a failed constructor, finds nothing left to release.
    /// </summary>
    public void Dispose()
    {
      if (m_oACDataReader != null)
      {
        m_oACDataReader.Dispose();
        m_oACDataReader = null;
      }

      if (m_oGlobalSemaphore != null)
      {
        if (m_oGlobalSemaphore.IsSeized)
        {
          m_oGlobalSemaphore.Relinquish();
        }
        if (Marshal.IsComObject(m_oGlobalSemaphore)) Marshal.ReleaseComObject(m_oGlobalSemaphore);
        m_oGlobalSemaphore = null;
      }

      if (m_oDatabase != null)
      {
        m_oDatabase.Close();
        if (Marshal.IsComObject(m_oDatabase)) Marshal.ReleaseComObject(m_oDatabase);
        m_oDatabase = null;
      }

      if (m_oLicClient != null)
      {
        m_oLicClient.Dispose();
        m_oLicClient = null;
      }
    }
    #endregion

    /// <summary>
    /// Cached flag set by the last license load or licensing check; it does not query the server.
    /// </summary>
    public bool IsEvaluationMode()
    {
        return m_bIsEvalLicense;
    }

    /// <summary>
    /// Reloads everything only when the stored admin revision differs from the cached one.
    /// </summary>
    private void InitIfChanged()
    {
      if (RevisionHasChanged())
      {
        Refresh();
      }
    }

    /// <summary>
    /// Reads the revision from the first options row; m_nAdminRevision starts at -1, so before the
    /// first LoadOption this reports a change unless the stored value is -1.
    /// </summary>
    private bool RevisionHasChanged()
    {
      string strSQL =
        "SELECT "
        + AcisConstant.Option_Fld_AdminRevision.FieldName
        + " FROM AcisCOptions";

      IKdoRecordset oRecordset = null;
      try
      {
          oRecordset = OpenRecordset(strSQL);
          int nRevision = oRecordset.get_FieldValueLong(AcisConstant.Option_Fld_AdminRevision.FieldName);
          return (nRevision != m_nAdminRevision);
      }
      finally
      {
        if (oRecordset != null)
        {
          oRecordset.Close();
          if (Marshal.IsComObject(oRecordset)) Marshal.ReleaseComObject(oRecordset);
          oRecordset = null;
        }
      }
    }

      /// <summary>
      /// Refreshes when a change was notified or the last Init is older than the interval; the
      /// default TimeSpan(0, 1440, 5) is 24 hours and 5 seconds.
      /// </summary>
      private void InitAfterTooLong()
      {
        DateTime dtNow = System.DateTime.Now;
        TimeSpan oTimeSpan = new TimeSpan(0, m_MinutesToRefresh, m_SecondsToRefresh); 
        if (m_bChanged || m_dtmLastInit < dtNow.Subtract(oTimeSpan))
        {
          this.Refresh();
        }
      }

    /// <summary>
    /// Reloads every cache under the memory lock in dependency order: licenses and module data
    /// before profiles, which take license names and modules from them; options before profiles and
    /// sites; sites before SyncLicenses, whose checksum sums site revisions; failover sites last.
    /// The timestamp and flag are set before waiting, so this call skips the reload only if another
    /// thread entered the lock and cleared the flag after it was set here.
    /// </summary>
    private void Init()
    {
      m_dtmLastInit = System.DateTime.Now;
      m_bChanged = true;

      using (AcisAdminMemoryLock oLock = new AcisAdminMemoryLock())
      {
        oLock.Lock();

        // recheck after lock, possibility this call waits for another thread to init
        if (m_bChanged == false)
        {
          return;
        }

        m_bChanged = false;

        try
        {
          // Licenses first: LoadProfileRecords keeps only profile licenses present in
          // m_oFeatureLicenseHash.
          LoadLicenseFromServer();
          m_oACDataReader.Init(this.DisabledResourceLookup);
          m_oDatabase.DisabledResourceLookup = DisabledResourceLookup;
          LoadOption();
          LoadProfiles();
          LoadSites();
          SyncLicenses();
          LoadAlternateSites();
        }
        catch (Exception exc)
        {
          AcisConfigException.ThrowAcisConfigException(this, exc);
        }
      }
    }

    /// <summary>
    /// Loads admin extension data, checks profile batch classes against it, then sets
    /// m_bAdminRequest so later Refresh calls repeat this. The nested InitAfterTooLong does not
    /// recurse when reached from Refresh, because Init has just reset the timestamp and flag.
    /// </summary>
    public void InitAdminExtensions()
    {
      try
      {
        InitAfterTooLong();
        m_oACDataReader.InitAdminExtensions(m_oDatabase);
        ValidateBatchClasses();
      }
      catch (Exception oException)
      {
        AcisConfigException.ThrowAcisConfigException(this, oException);
      }
      // some methods also work for Capture
      m_bAdminRequest = true;
    }

    /// <summary>
    /// Full reload, then logs volume limits whose licenses vanished, then reruns the admin
    /// extensions once an admin caller has used them.
    /// </summary>
    public void Refresh()
    {
      Init();
      LogDeletedLicenseLimits();
      if (m_bAdminRequest)
      {
        InitAdminExtensions();
      }
    }

    /// <summary>
    /// Returns true and reloads everything when HasLicenseServerChanged reports a checksum
    /// mismatch.
    /// </summary>
    public bool CheckForLicenseServerChange()
    {
      bool bChanged = this.HasLicenseServerChanged();
      if (bChanged)
      {
        Refresh();
      }
      return bChanged;
    }

    /// <summary>
    /// Compares the checksum stored in AcisCOptions with one computed now. A mismatch against the
    /// cached sites is confirmed by reloading all site rows into a temporary table, so a stale
    /// cache alone does not cause a refresh. With no options row the stored value counts as 0.
    /// </summary>
    private bool HasLicenseServerChanged()
    {
      using (AcisAdminMemoryLock oLock = new AcisAdminMemoryLock())
      {
        oLock.Lock();

        int nChecksum = 0;

        IKdoRecordset oRecordset = null;

        try
        {
          string strSQL = "select * from AcisCOptions";
          oRecordset = OpenRecordset(strSQL);

          if (!oRecordset.EOF)
          {
            nChecksum = oRecordset.get_FieldValueLong(AcisConstant.Option_Fld_LicenseCheckSum.FieldName);
          }
        }
        finally
        {
          if (oRecordset != null)
          {
            oRecordset.Close();
            if (Marshal.IsComObject(oRecordset)) Marshal.ReleaseComObject(oRecordset);
            oRecordset = null;
          }
        }

        int nNewChecksum = ComputeLicenseChecksum(GetSites());
        bool bNotEqual = (nNewChecksum != nChecksum);

        if (bNotEqual)
        {
          Hashtable oSites = CollectionsUtil.CreateCaseInsensitiveHashtable();
          // Rows with a profile that does not resolve are deleted from AcisCSite during this load
          // as well.
          LoadSiteUtility(string.Empty, oSites);
          nNewChecksum = ComputeLicenseChecksum(oSites.Values);
          bNotEqual = (nNewChecksum != nChecksum);
        }

        return bNotEqual;
      }
    }

    /// <summary>
    /// Adds the hash of the server boot GUID, the activation checksum and every site's
    /// LastACISAdminRevision in a long, then casts to int, which keeps the low 32 bits in the
    /// default unchecked context. Hash 1000, activation checksum 50 and site revisions 3 and 4 give
    /// 1057; bumping any site revision changes the result.
    /// </summary>
    private int ComputeLicenseChecksum(ICollection oSiteValues)
    {
      long lChecksum = new Guid(LicClientConn.ServerBootGuid).GetHashCode();

      // calculate total of activation delta checksum and all remote site admin versions
      lChecksum += LicClientConn.GetActivationChecksum();
      foreach (IAcisRemoteSiteInfo oSite in oSiteValues)
      {
        lChecksum += oSite.LastACISAdminRevision;
      }

      return (int)lChecksum;
    }

    /// <summary>
    /// Refreshes each profile batch class from the admin data and drops classes the data reader no
    /// longer knows, saving only profiles that lost one. Removals are gathered first so the list is
    /// not changed while it is enumerated.
    /// </summary>
    private void ValidateBatchClasses()
    {
      try
      {
        foreach (AcisSiteProfile oProfile in m_oProfileIDHash.Values)
        {
          ArrayList tempRemoveArray = new ArrayList();
          foreach (AcisProfileBatchClass oBatchClass in oProfile.BatchClassList)
          {
            ACBatchClass oABatchClass = m_oACDataReader.GetBatchClassByID(oBatchClass.BatchClassID);
            if (oABatchClass != null)
            {
              oBatchClass.UpdateWithAdminData(oABatchClass, oProfile);
            }
            else
            {
              tempRemoveArray.Add(oBatchClass.BatchClassID);
            }
          }

          // We don't have to worry about System Profiles here since the List will always be empty
          if (tempRemoveArray.Count != 0)
          {
            foreach (int nClassID in tempRemoveArray)
            {
              oProfile.RemoveBatchClass(nClassID);
            }
            // Saved without a license change, so only the assigned sites' admin revisions are
            // bumped.
            UpdateProfileData(oProfile, false);
          }
        }
      }
      catch (Exception exc)
      {
        AcisConfigException.ThrowAcisConfigException(this, exc);
      }
    }

    private void ValidateLicenseLimits()
    {
    }

    /// <summary>
    /// Broadcasts only when the resync rewrote site rows.
    /// </summary>
    private void SyncLicenses()
    {
      // if license server has changed, broadcast change notification
      if (this.SyncLicensesWithoutBroadcastIfChanged())
      {
        BroadcastChangeNotification();
      }
    }

    /// <summary>
    /// If the license server GUID or checksum has changed, update all remote sites accordingly.
    /// </summary>
    /// <returns>True if the license checksum has changed.</returns>
    private bool SyncLicensesWithoutBroadcastIfChanged()
    {
      // assume license config will not change often
      if (HasLicenseServerChanged())
      {
        // TryLock waits 1 ms for the monitor and makes no Seize retries, so when another thread or
        // process holds the lock the sync is skipped and false is returned.
        using (AcisAdminLock oLock = new AcisAdminLock())
        {
          // only wait for the lock if license server changed
          if (oLock.TryLock(m_oGlobalSemaphore))
          {
            // recheck in case another thread/process fixed the issue while we waited for the lock
            return SyncLicensesAlwaysWithoutBroadcast();
          }
        }
      }

      return false;
    }

    /// <summary>
    /// Update all sites to match current license config and checksum.
    /// </summary>
    /// <returns>True if the license checksum has changed.</returns>
    private bool SyncLicensesAlwaysWithoutBroadcast()
    {
      // Requires a caller holding AcisAdminLock. Caches are reloaded first if the revision moved,
      // then all licensed sites are pushed to the server in one call; a boot GUID or activation
      // checksum differing from the recorded values makes every site row be rewritten.
      AcisAdminLock.VerifyLocked();

      // we don't want to NOT detect license server change because of a stale cache
      this.InitIfChanged();
      // GUID of the first site the server could not license, as returned through its ref argument.
      string strFirstFailedRemoteSiteGuid = AllRemoteCheckOutLicenses();

      bool bLicenseServerChanged = false;
      if (m_strLastLicenseServerGuid != LicClientConn.ServerBootGuid
        || m_nLicenseActivationChecksum != LicClientConn.GetActivationChecksum())
      {
        bLicenseServerChanged = true;
      }

      bool bSitesUpdated = false;

      if (this.UpdateDatabaseForRemoteSiteLicenseChanges(
        this.GetSites(), 
        bLicenseServerChanged, 
        strFirstFailedRemoteSiteGuid))
      {
        bSitesUpdated = true;
      }

      // false: InitIfChanged already ran above; the current boot GUID, activation checksum and
      // site revisions are recorded.
      UpdateLicenseServerChecksum(false);
      return bSitesUpdated;
    }


    /// <summary>
    /// Records the server's boot GUID and activation checksum and stores a freshly computed
    /// checksum in AcisCOptions, so this process's own change is not later taken for a
    /// license-server change. The command object is created first because FormatCommandValue takes
    /// it, and its text is set to the UPDATE afterward.
    /// </summary>
    private void UpdateLicenseServerChecksum(bool bCheckForUpdate)
    {
      if (bCheckForUpdate)
      {
        InitIfChanged();
      }

      m_strLastLicenseServerGuid = LicClientConn.ServerBootGuid;

      m_nLicenseActivationChecksum = LicClientConn.GetActivationChecksum();

      // update aggregate checksum
      int nChecksum = ComputeLicenseChecksum(GetSites());

      KdoCommand oCommand = m_oDatabase.GetNewCommand("#", CommandType.kdoCommandTypeSQL);
      string strSQL = "UPDATE AcisCOptions SET " + AcisConstant.Option_Fld_LicenseCheckSum.FieldName + " = "
      + m_oDatabase.FormatCommandValue("AcisCOptions", AcisConstant.Option_Fld_LicenseCheckSum.FieldName, nChecksum, oCommand);
      oCommand.Command = strSQL;
      oCommand.Execute(false);
    }

    /// <summary>
    /// Builds one text stream for every licensed site and sends it to the license server in a
    /// single call. Each site adds an S line with its last download start as an OLE date, its
    /// number of feature and volume entries, its GUID, the central GUID, its license version and
    /// name, then "L id count" lines for features (license 5 with count 2 gives "L 5 2") and "L id
    /// -1 period periodic absolute" lines for volume limits. The stream is prefixed "v2" and is not
    /// sent when no site contributes.
    /// </summary>
    private string AllRemoteCheckOutLicenses()
    {
      string strLicString = "";

      foreach (IAcisRemoteSiteInfo oSite in GetSites())
      {
        if (oSite.HasLicensesAssigned)
        {
          IAcisSiteProfile oProfile = oSite.Profile;
          if (oProfile != null)
          {
            // set the license tree for this site
            string strSiteChange = String.Format("S {0} {1} {2} {3} {4} {5}\r\n",
              oSite.LastDownloadStart.ToOADate(),
              oProfile.FeatureLicenseList.Count + oProfile.VolumeLicenseLimitList.Count,
              oSite.SiteGUID,
              m_oCentralSiteInfo.SiteGuidString,
              oSite.LicenseVersion,
              oSite.SiteName);
            strLicString += strSiteChange;

            // append any and all feature license definitions
            string strFeatures = "";
            foreach (AcisProfileFeatureLicense oLicense in oProfile.FeatureLicenseList)
            {
              strFeatures += String.Format("L {0} {1}\r\n", oLicense.LicenseID, oLicense.Count);
            }
            strLicString += strFeatures;

            // append any and all volume license limit definitions
            string strVolumes = "";
            foreach (AcisProfileVolLicenseLimit oLicenseLimit in oProfile.VolumeLicenseLimitList)
            {
              foreach (AcisVolumeLicense oLicense in GetAvailableVolumeLicenses())
              {
                // Only volume limits whose license is still available are written.
                if (oLicense.LicenseID == oLicenseLimit.LicenseID)
                {
                  strVolumes += String.Format("L {0} -1 {1} {2} {3}\r\n",
                    oLicenseLimit.LicenseID,
                    (int)oLicenseLimit.Period,
                    oLicenseLimit.PeriodicLimit,
                    oLicenseLimit.AbsoluteLimit);
                  break;
                }
              }
            }
            strLicString += strVolumes;
          }
        }
      }

      ValidateLicenseLimits();

      int nAssignVolumesToFailedRemoteSite = -1;
      string strFirstFailedRemoteSiteGuid = "";
      if (strLicString.Length > 0)
      {
        LicClientConn.SetAllRemoteSitesFeatures(m_oCentralSiteInfo.SiteGuidString, "v2\r\n" + strLicString, ref strFirstFailedRemoteSiteGuid, ref nAssignVolumesToFailedRemoteSite);
      }
      return strFirstFailedRemoteSiteGuid;
    }

    /// <summary>
    /// Walks the sites in collection order. Until the failed GUID is reached, each site's license
    /// version is read from the server and its row rewritten when the version changed or
    /// bUpdateAlways is set; the failed site and every one after it are logged and moved to None.
    /// Returns true when any row was written; which sites count as after the failure follows the
    /// enumeration order of the collection passed.
    /// </summary>
    private bool UpdateDatabaseForRemoteSiteLicenseChanges(ICollection oSites, bool bUpdateAlways, string strFirstFailedRemoteSiteGuid)
    {
      bool bFailed = false;
      bool bUpdated = false;

      foreach (AcisRemoteSiteInfo oSite in oSites)
      {
        // from the first failed site on, licenses could not be obtained
        if (!bFailed && oSite.SiteGUID == strFirstFailedRemoteSiteGuid)
        {
          bFailed = true;
        }

        if (!bFailed)
        {
          int nDllfVersion = LicClientConn.GetRemoteClientVersion(oSite.SiteGUID, m_oCentralSiteInfo.SiteGuidString);

          if (oSite.LicenseVersion != nDllfVersion || bUpdateAlways)
          {
            oSite.LicenseVersion = nDllfVersion;

            this.UpdateRemoteSite(oSite);
            bUpdated = true;
          }
        }
        else
        {
          // unable to validate licenses for this site, so assign to None Profile and notify admin user
          AcisConfigException e = new AcisConfigException(this, AcisConfigExceptionEnum.SiteLicNotObtained, oSite.SiteName, "");
          AcisProfileManager.LogError("AcisProfileManager.UpdateDatabaseForRemoteSiteLicenseChanges()", 1705, 0, 0, 0, 0, e.Message, "", e.StackTrace);

          // Uses the non-throwing AssignProfileToSites path, which takes the admin lock again.
          AssignProfileToSite(m_oNoneProfile, oSite);

          bUpdated = true;
        }
      }
      return bUpdated;
    }

    /// <summary>
    /// Clears and refills the cache under its SyncRoot, the same lock GetSites copies under, so a
    /// snapshot never sees a half-loaded table.
    /// </summary>
    private void LoadSites()
    {
      lock (m_oSiteHash.SyncRoot)
      {
        m_oSiteHash.Clear();
        LoadSiteUtility("");
      }
    }
    
    /// <summary>
    /// Loads one site into the cache; FormatValue renders the GUID for the column's type.
    /// </summary>
    private void LoadSiteByID(string strSiteGUID)
    {
      string strWhere = " WHERE " + AcisConstant.Site_Fld_SiteGUID.FieldName
        + " = " + m_oDatabase.FormatValue("AcisCSite", AcisConstant.Site_Fld_SiteGUID.FieldName, strSiteGUID) + " ";
      LoadSiteUtility(strWhere);
    }

    private void LoadSiteUtility(string strWhere)
    {
      LoadSiteUtility(strWhere, m_oSiteHash);
    }

    /// <summary>
    /// Reads AcisCSite rows matching strWhere (a clause with its leading WHERE, or empty for all
    /// rows) into the given table, replacing existing entries. A row whose profile does not resolve
    /// is deleted from the table instead of cached, so the site is treated as new on its next
    /// contact.
    /// </summary>
    private void LoadSiteUtility(string strWhere, Hashtable oSiteHash)
    {
      string strSQL = "SELECT *  FROM AcisCSite" + strWhere;
      IKdoRecordset oRecordset = null;

      using (AcisAdminMemoryLock oLock = new AcisAdminMemoryLock())
      {
        oLock.Lock();

        try
        {
          oRecordset = OpenRecordset(strSQL);

          while (!oRecordset.EOF)
          {
            AcisRemoteSiteInfo oSite = new AcisRemoteSiteInfo(this, oRecordset);

            if (oSiteHash.ContainsKey(oSite.SiteGUID))
            {
              oSiteHash.Remove(oSite.SiteGUID);
            }

            if (oSite.Profile != null)
            {
              oSiteHash.Add(oSite.SiteGUID, oSite);
            }
            else
            {
              // Clean the record raising the possibility by someone else that this site will
              // be defaulted to the system default profile. However, this will not happen in
              // the central site because of these same checks, only non-central sites
              oRecordset.Delete();
              oRecordset.Update();
            }
            oRecordset.MoveNext();
          }
        }
        catch (Exception e)
        {
          AcisConfigException.ThrowAcisConfigException(this, e);
        }
        finally
        {
          if (oRecordset != null)
          {
            oRecordset.Close();
            if (Marshal.IsComObject(oRecordset)) Marshal.ReleaseComObject(oRecordset);
            oRecordset = null;
          }
        }
      }
    }


    /// <summary>
    /// Reloads all profiles and records the three system profiles; a system type missing from the
    /// table leaves its field holding the previous object.
    /// </summary>
    private void LoadProfiles()
    {
      m_oProfileIDHash.Clear();
      m_oProfileNameHash.Clear();

      LoadProfileUtility("");

      foreach (AcisSiteProfile oProfile in m_oProfileIDHash.Values)
      {
        switch (oProfile.SystemProfile)
        {
          case ProfileEnum.None:
            m_oNoneProfile = oProfile;
            break;
          case ProfileEnum.Default:
            m_oDefaultProfile = oProfile;
            break;
          case ProfileEnum.Central:
            m_oCentralProfile = oProfile;
            break;
        }
      }
    }

    /// <summary>
    /// Loads one profile through the same retry loop used for a full load.
    /// </summary>
    private void LoadProfileByID(string strProfileID)
    {
      string strWhere = " WHERE " + AcisConstant.Profile_Fld_ProfileID.FieldName
        + " = " + m_oDatabase.FormatValue("AcisCProfile", AcisConstant.Profile_Fld_ProfileID.FieldName, strProfileID) + " ";
      LoadProfileUtility(strWhere);
    }

    /// <summary>
    /// Resolves the name to an ID with one query and loads by ID; an unknown name loads nothing.
    /// </summary>
    private void LoadProfileByName(string strProfileName)
    {
      string strProfileName_Value = m_oDatabase.FormatValue("AcisCProfile", AcisConstant.Profile_Fld_Name.FieldName, strProfileName);
      string strSQL = "SELECT " + AcisConstant.Profile_Fld_ProfileID.FieldName +
        " FROM AcisCProfile WHERE " + AcisConstant.Profile_Fld_Name.FieldName +
        " = " + strProfileName_Value;
      IKdoRecordset oRecordset = null;

      try
      {
        oRecordset = OpenRecordset(strSQL);

        if (!oRecordset.EOF)
        {
          string strProfileID =
            oRecordset.get_FieldValueString(AcisConstant.Process_Fld_ProfileID.FieldName);
          LoadProfileByID(strProfileID);
        }
      }
      finally
      {
        if (oRecordset != null)
        {
          oRecordset.Close();
          if (Marshal.IsComObject(oRecordset)) Marshal.ReleaseComObject(oRecordset);
          oRecordset = null;
        }
      }
    }

    /// <summary>
    /// Loads profile records, then re-reads the profile rows in the same order and compares
    /// revisions with the cache. A missing profile, a different revision or the in-progress value
    /// -1 means a writer is mid-update: the thread waits 500 ms and loads again, giving up with
    /// DatabaseNeedsRefresh once more than a minute has passed.
    /// </summary>
    private void LoadProfileUtility(string strWhere)
    {
      bool bChanged = false;
      Stopwatch timer = new Stopwatch();
      timer.Start();

      do // try again if while loading, the records are changing
      {
        LoadProfileRecords(strWhere);

        string strSQL = "SELECT * FROM AcisCProfile" + strWhere
          + " ORDER BY " + AcisConstant.Process_Fld_ProfileID.FieldName;
        IKdoRecordset oRecordset = OpenRecordset(strSQL);
        bChanged = false;
        try
        {
          while (!oRecordset.EOF)
          {
            string strProfileID = oRecordset.get_FieldValueString(AcisConstant.Profile_Fld_ProfileID.FieldName);
            int nRevision = oRecordset.get_FieldValueLong(AcisConstant.Profile_Fld_Revision.FieldName);
            if (m_oProfileIDHash.ContainsKey(strProfileID))
            {
              IAcisSiteProfile oProfile = (IAcisSiteProfile)m_oProfileIDHash[strProfileID];
              if (oProfile.Revision != nRevision || nRevision == cm_nProfileUpdateInProgress)
              {
                bChanged = true;
              }
            }
            else
            {
              bChanged = true;
            }

            if (bChanged)
            {
              // Joining the current thread with a timeout simply blocks for 500 ms.
              Thread.CurrentThread.Join(500);
              break;
            }
            oRecordset.MoveNext();
          }
        }
        finally
        {
          oRecordset.Close();
          if (Marshal.IsComObject(oRecordset)) Marshal.ReleaseComObject(oRecordset);
        }

        // expensive unless when profile are actually being changed.
        if (bChanged)
        {
          if (timer.Elapsed.TotalMinutes > 1)
          {
            throw new AcisConfigException(this, AcisConfigExceptionEnum.DatabaseNeedsRefresh);
          }
        }
      }
      while (bChanged);
    }


    /// <summary>
    /// Merges seven result sets in one pass: profiles, feature licenses, stand-alone module
    /// settings, batch classes, batch-class module overrides, volume limits and site priorities.
    /// Each inner loop consumes rows while their profile ID matches the current profile, so every
    /// set must list profiles in the same order; the override set is also ordered by batch class
    /// row ID to match the batch class set. Each built profile replaces its cache entries.
    /// </summary>
    private void LoadProfileRecords(string strWhere)
    {
      IKdoRecordset oRecordset = null;
      IKdoRecordset oRecordsetLic = null;
      IKdoRecordset oRecordsetBatchClass = null;
      IKdoRecordset oRecordsetOPC = null;
      IKdoRecordset oRecordsetVol = null;
      IKdoRecordset oRecordsetPRI = null;
      IKdoRecordset oRecordsetADCParentClass = null;

      using (AcisAdminMemoryLock oLock = new AcisAdminMemoryLock())
      {
        oLock.Lock();

        try
        {
          string strSQL = "SELECT * FROM AcisCProfile" + strWhere
            + " ORDER BY " + AcisConstant.Process_Fld_ProfileID.FieldName;
          oRecordset = OpenRecordset(strSQL);

          strSQL = "SELECT * FROM AcisCLicense" + strWhere
            + " ORDER BY " + AcisConstant.Process_Fld_ProfileID.FieldName;
          oRecordsetLic = OpenRecordset(strSQL);

          // Module rows not tied to a batch class and belonging to live, unpublished processes;
          // AppendToWhereClause merges this with the optional profile filter.
          strSQL = "SELECT * FROM AcisCProcess INNER JOIN Processes ON AcisCProcess.UniqueID="
              + "Processes.UniqueID "
              + AppendToWhereClause(strWhere, "AcisCBatchClassID is null AND PublishedBatchDefID=0 AND Deleted=0")
              + " ORDER BY " + AcisConstant.Process_Fld_ProfileID.FieldName;
          oRecordsetOPC = OpenRecordset(strSQL);

          strSQL = "SELECT * FROM AcisCBatchClass" + strWhere
            + " ORDER BY " + AcisConstant.Batch_Fld_ProfileID.FieldName
            + ", " + AcisConstant.Batch_Fld_ID.FieldName;
          oRecordsetBatchClass = OpenRecordset(strSQL);

          strSQL = "SELECT * FROM AcisCProcess"
            + AppendToWhereClause(strWhere, "AcisCBatchClassID is not null")
            + " ORDER BY " + AcisConstant.Process_Fld_ProfileID.FieldName
            + ", " + AcisConstant.Process_Fld_AcisCBatchClassID.FieldName;
          oRecordsetADCParentClass = OpenRecordset(strSQL);

          strSQL = "SELECT * FROM AcisCVolLicenseLimit" + strWhere
            + " ORDER BY " + AcisConstant.VolLicenseLimit_Fld_ProfileID.FieldName;
          oRecordsetVol = OpenRecordset(strSQL);

          // The procedure takes no filter, so it returns priorities for every profile.
          IKdoCommand oCommand = m_oDatabase.GetNewCommand("procGetAcisCSitePriorityList", CommandType.kdoCommandTypeSP);
          oRecordsetPRI = oCommand.OpenRecordset();

          while (!oRecordset.EOF)
          {
            AcisSiteProfile oProfile = new AcisSiteProfile(oRecordset);
            string strProfileID = oProfile.ProfileID;
            while (!oRecordsetLic.EOF)
            {
              if (strProfileID != GetProfileID(oRecordsetLic))
              {
                break;
              }
              AcisProfileFeatureLicense oLicense = new AcisProfileFeatureLicense(oRecordsetLic);
              // Licenses the license server no longer reports are dropped from the profile.
              if (m_oFeatureLicenseHash.ContainsKey(oLicense.LicenseID))
              {
                oLicense.LicenseName = ((AcisFeatureLicense)m_oFeatureLicenseHash[oLicense.LicenseID]).LicenseType;
                oProfile.AddFeatureLicense(oLicense);
              }
              oRecordsetLic.MoveNext();
            }
            while (!oRecordsetOPC.EOF)
            {
              if (strProfileID != GetProfileID(oRecordsetOPC))
              {
                break;
              }
              string strUniqueID = oRecordsetOPC.get_FieldValueString(AcisConstant.Process_Fld_UniqueID.FieldName);
              ACModule oClient = m_oACDataReader.GetModuleByID(strUniqueID);
              // Modules the data reader does not know are skipped.
              if (oClient != null)
              {
                AcisProfileModule oModule = new AcisProfileModule(oRecordsetOPC, oClient);
                oProfile.AddModule(oModule);
              }
              oRecordsetOPC.MoveNext();
            }

            // Load all running modules from the interface
            foreach (ACModule oModule in m_oACDataReader.GetModuleList())
            {
              // A module the reader lists but the profile lacks is added switched on, except
              // scan.exe, which starts off for every profile other than Central.
              string strModuleID = oModule.UniqueID;
              if (!oProfile.ContainsModule(strModuleID))
              {
                ACIProcessLocationEnum eLocation = ACIProcessLocationEnum.ACI_PROC_LOCATION_ON;
                if ((string.Compare(strModuleID, "scan.exe", StringComparison.OrdinalIgnoreCase) == 0) &&
                  (oProfile.SystemProfile != ProfileEnum.Central))
                {
                  eLocation = ACIProcessLocationEnum.ACI_PROC_LOCATION_OFF;
                }
                AcisProfileModule oProfileModule = 
                  new AcisProfileModule(oModule, null, oProfile.ProfileID, eLocation, null);
                oProfile.AddModule(oProfileModule);
              }
            }

            while (!oRecordsetBatchClass.EOF)
            {
              if (strProfileID != GetProfileID(oRecordsetBatchClass))
              {
                break;
              }
              AcisProfileBatchClass oBatchClass = new AcisProfileBatchClass(oRecordsetBatchClass);
              // ID is default.
              // This means whoever created this recordset doesn't know what they are doing
              if (oBatchClass.BatchClassID == 0)
              {
                oRecordsetBatchClass.MoveNext();  // skip the row
                continue;
              }
              // Consumes override rows of this profile whose AcisCBatchClassID equals this batch
              // class row's ID.
              while (!oRecordsetADCParentClass.EOF)
              {
                if (strProfileID != GetProfileID(oRecordsetADCParentClass))
                {
                  break;
                }
                string strAcisCBatchClassID = oRecordsetADCParentClass.get_FieldValueString(AcisConstant.Process_Fld_AcisCBatchClassID.FieldName);
                if (oBatchClass.ID != strAcisCBatchClassID)
                {
                  break;
                }
                string strUniqueID = oRecordsetADCParentClass.get_FieldValueString(AcisConstant.Process_Fld_UniqueID.FieldName);
                ACModule oClient = m_oACDataReader.GetModuleByID(strUniqueID);
                if (oClient != null)
                {
                  oBatchClass.AddOverriddenModule(new AcisProfileModule(oRecordsetADCParentClass, oClient));
                }
                oRecordsetADCParentClass.MoveNext();
              }
              oProfile.AddBatchClass(oBatchClass);
              oRecordsetBatchClass.MoveNext();
            }
            while (!oRecordsetVol.EOF)
            {
              if (strProfileID != GetProfileID(oRecordsetVol))
              {
                break;
              }
              oProfile.AddVolumeLicenseLimit(new AcisProfileVolLicenseLimit(oRecordsetVol));
              oRecordsetVol.MoveNext();
            }
            // The priority procedure returns rows for every profile. When only one profile is
            // loaded, rows of other profiles ahead of it are skipped.
            if (strWhere.Length > 0)
            {
              while (!oRecordsetPRI.EOF && strProfileID != GetProfileID(oRecordsetPRI))
              {
                oRecordsetPRI.MoveNext();
              }
            }
            while (!oRecordsetPRI.EOF)
            {
              if (strProfileID != GetProfileID(oRecordsetPRI))
              {
                break;
              }
              int nPriority = oRecordsetPRI.get_FieldValueLong(AcisConstant.PriorityList_Fld_Priority.FieldName);
              string strSiteGuid = oRecordsetPRI.get_FieldValueString(AcisConstant.PriorityList_Fld_SiteGUID.FieldName);
              // Site GUID text must parse; the Guid constructor throws FormatException otherwise.
              oProfile.AddSitePriority(nPriority, new Guid(strSiteGuid));
              oRecordsetPRI.MoveNext();
            }

            // Remove before add, because Hashtable.Add throws for a key already cached.
            RemoveProfileFromCache(oProfile.ProfileID, oProfile.Name);
            AddProfileToCache(oProfile);

            oRecordset.MoveNext();
          }
        }
        catch (Exception e)
        {
          AcisConfigException.ThrowAcisConfigException(this, e);
        }
        finally
        {
          if (oRecordset != null)
          {
            oRecordset.Close();
            if (Marshal.IsComObject(oRecordset)) Marshal.ReleaseComObject(oRecordset);
            oRecordset = null;
          }
          if (oRecordsetLic != null)
          {
            oRecordsetLic.Close();
            if (Marshal.IsComObject(oRecordsetLic)) Marshal.ReleaseComObject(oRecordsetLic);
            oRecordsetLic = null;
          }
          if (oRecordsetBatchClass != null)
          {
            oRecordsetBatchClass.Close();
            if (Marshal.IsComObject(oRecordsetBatchClass)) Marshal.ReleaseComObject(oRecordsetBatchClass);
            oRecordsetBatchClass = null;
          }
          if (oRecordsetOPC != null)
          {
            oRecordsetOPC.Close();
            if (Marshal.IsComObject(oRecordsetOPC)) Marshal.ReleaseComObject(oRecordsetOPC);
            oRecordsetOPC = null;
          }
          if (oRecordsetVol != null)
          {
            oRecordsetVol.Close();
            if (Marshal.IsComObject(oRecordsetVol)) Marshal.ReleaseComObject(oRecordsetVol);
            oRecordsetVol = null;
          }
          if (oRecordsetPRI != null)
          {
            oRecordsetPRI.Close();
            if (Marshal.IsComObject(oRecordsetPRI)) Marshal.ReleaseComObject(oRecordsetPRI);
            oRecordsetPRI = null;
          }
          if (oRecordsetADCParentClass != null)
          {
            oRecordsetADCParentClass.Close();
            if (Marshal.IsComObject(oRecordsetADCParentClass)) Marshal.ReleaseComObject(oRecordsetADCParentClass);
            oRecordsetADCParentClass = null;
          }
        }
      }
    }

    /// <summary>
    /// Requests an activation code and repeats the request while each attempt finds that the
    /// license server changed, which also reloads caches. If changes keep appearing past 90
    /// seconds, LoadLicenseError is thrown: a change seen 95 s after start ends the loop and
    /// throws.
    /// </summary>
    public string GetRemoteActivationCode(string strSiteGuid, ref int nChallenge)
    {
      string strActivationCode = null;

      DateTime dtStart = DateTime.Now;
      TimeSpan oResult;
      do
      {
        strActivationCode = LicClientConn.GetRemoteActivationCode(strSiteGuid, m_oCentralSiteInfo.SiteGuidString, ref nChallenge);
        if (CheckForLicenseServerChange())
        {
          oResult = DateTime.Now.Subtract(dtStart);
        }
        else
        {
          oResult = new TimeSpan(0, 0, 0, 0);
          break;
        }
      }
      while (oResult.TotalSeconds <= cm_nServerChangedTimeOutSeconds);

      if (oResult.TotalSeconds > cm_nServerChangedTimeOutSeconds)
      {
        throw new AcisConfigException(this, AcisConfigExceptionEnum.LoadLicenseError);
      }

      return strActivationCode;
    }

    /// <summary>
    /// All profile child tables are read through the same ProfileID column name.
    /// </summary>
    private string GetProfileID(IKdoRecordset oRecordset)
    {
      string strProfileID = oRecordset.get_FieldValueString(AcisConstant.Process_Fld_ProfileID.FieldName);
      return strProfileID;
    }

    private string GetWarningMessage()
    {
      return LicClientConn.GetExpireSoonWarning();
    }

    /// <summary>
    /// Inserts a profile's child rows: module settings; batch classes the data reader knows by
    /// name, where non-overridden ones take the profile's rescan location and image retention; each
    /// overridden module; feature licenses only when bLicChanged; volume limits; and site
    /// priorities. It mirrors DeleteProfileChildren, which removes licenses under the same flag, so
    /// unchanged license rows stay in place.
    /// </summary>
    private void AddProfileChildren(AcisSiteProfile oProfile, bool bLicChanged)
    {
      IKdoRecordset oRsProcess = null;
      IKdoRecordset oRsBatchClass = null;
      IKdoRecordset oRsLicense = null;
      IKdoRecordset oRsVol = null;
      IKdoRecordset oRsPri = null;
      try
      {
        oRsProcess = OpenTableForInsert("AcisCProcess");
        foreach (AcisProfileModule oModule in oProfile.ModuleList)
        {
          AddAcisCProcessRecord(oRsProcess, oProfile, oModule);
        }
        oRsBatchClass = OpenTableForInsert("AcisCBatchClass");
        foreach (AcisProfileBatchClass oBatchClass in oProfile.BatchClassList)
        {
          if (m_oACDataReader.GetBatchClassByName(oBatchClass.BatchClassName) != null)
          {
            if (!oBatchClass.IsOverriden())
            {
              oBatchClass.RescanLocation = oProfile.RescanLocation;
              oBatchClass.RetainImages = oProfile.RetainImages;
            }
            AddAcisCBatchClassRecord(oRsBatchClass, oProfile, oBatchClass);
            if (oBatchClass.IsOverriden())
            {
              foreach (AcisProfileModule oModule in oBatchClass.OverriddenModuleList)
              {
                AddAcisCProcessRecord(oRsProcess, oProfile, oModule);
              }
            }
          }
        }
        // License rows are rewritten only when they were deleted, keeping the two methods in step.
        if (bLicChanged)
        {
          oRsLicense = OpenTableForInsert("AcisCLicense");
          foreach (AcisProfileFeatureLicense oLicense in oProfile.FeatureLicenseList)
          {
            oRsLicense.AddNew();
            oLicense.Update(oRsLicense, oProfile);
            oRsLicense.Update();
          }
        }
        oRsVol = OpenTableForInsert("AcisCVolLicenseLimit");
        foreach (AcisProfileVolLicenseLimit oLicenseLimit in oProfile.VolumeLicenseLimitList)
        {
          oRsVol.AddNew();
          oLicenseLimit.Update(oRsVol, oProfile);
          oRsVol.Update();
        }

        // AcisCSitePriorityList
        oRsPri = OpenTableForInsert("AcisCSitePriorityList");
        foreach (ISitePriority oSitePriority in oProfile.SitePriorityList)
        {
          AddAcisCPriorityListRecord(oRsPri, oProfile, oSitePriority);
        }
      }
      finally
      {
        if (oRsProcess != null)
        {
          oRsProcess.Close();
          if (Marshal.IsComObject(oRsProcess)) Marshal.ReleaseComObject(oRsProcess);
          oRsProcess = null;
        }
        if (oRsBatchClass != null)
        {
          oRsBatchClass.Close();
          if (Marshal.IsComObject(oRsBatchClass)) Marshal.ReleaseComObject(oRsBatchClass);
          oRsBatchClass = null;
        }
        if (oRsLicense != null)
        {
          oRsLicense.Close();
          if (Marshal.IsComObject(oRsLicense)) Marshal.ReleaseComObject(oRsLicense);
          oRsLicense = null;
        }
        if (oRsVol != null)
        {
          oRsVol.Close();
          if (Marshal.IsComObject(oRsVol)) Marshal.ReleaseComObject(oRsVol);
          oRsVol = null;
        }
        if (oRsPri != null)
        {
          oRsPri.Close();
          if (Marshal.IsComObject(oRsPri)) Marshal.ReleaseComObject(oRsPri);
          oRsPri = null;
        }
      }
    }

    /// <summary>
    /// Delete then insert, both inside the caller's transaction.
    /// </summary>
    private void UpdateProfileChildren(AcisSiteProfile oProfile, bool bLicChanged)
    {
      DeleteProfileChildren(oProfile.ProfileID, bLicChanged);
      AddProfileChildren(oProfile, bLicChanged);
    }

    /// <summary>
    /// Deletes child rows through procDeleteProfileChildren; license rows are included only when
    /// bLicChanged is true.
    /// </summary>
    private void DeleteProfileChildren(string strProfileID, bool bLicChanged)
    {
      IKdoCommand oCommand = 
        m_oDatabase.GetNewCommand(
        "procDeleteProfileChildren", CommandType.kdoCommandTypeSP);
      using (new KcCommand(ref oCommand))
      {
        KdoParameter oProfileIDParameter = oCommand.AddParameter("strProfileID", strProfileID, 38, ParameterType.kdoParamInput);
        using (new KcParameter(ref oProfileIDParameter))
        {
          KdoParameter oDeleteLicenseParameter = oCommand.AddParameter("bDeleteLicense", bLicChanged, 0, ParameterType.kdoParamInput);
          using (new KcParameter(ref oDeleteLicenseParameter))
            oCommand.Execute(false);
        }
      }
    }

    /// <summary>
    /// Reads the site-assignment option, central-site profile ID and admin revision from the first
    /// options row; with no row the previous values stay.
    /// </summary>
    private void LoadOption()
    {
      IKdoRecordset oRecordset = null;
      try
      {
        string strSQL = "select * from AcisCOptions";
        oRecordset = OpenRecordset(strSQL);

        if (!oRecordset.EOF)
        {
          m_nSiteAssignmentOption = (AcisOption)(oRecordset.get_FieldValueLong(AcisConstant.Option_Fld_DefaultBehavior.FieldName));
          m_strCentralSiteProfileID = oRecordset.get_FieldValueString(AcisConstant.Option_Fld_CentralSiteProfileID.FieldName);
          m_nAdminRevision = oRecordset.get_FieldValueLong(AcisConstant.Option_Fld_AdminRevision.FieldName);
        }
      }
      finally
      {
        if (oRecordset != null)
        {
          oRecordset.Close();
          if (Marshal.IsComObject(oRecordset)) Marshal.ReleaseComObject(oRecordset);
          oRecordset = null;
        }
      }
    }

    /// <summary>
    /// Wraps the site in a one-element list for AssignProfileToSites.
    /// </summary>
    private void AssignProfileToSite(IAcisSiteProfile oNewProfile, IAcisRemoteSiteInfo oSite)
    {
      AssignProfileToSite(oNewProfile, oSite, false);
    }

    private void AssignProfileToSite(IAcisSiteProfile oNewProfile, IAcisRemoteSiteInfo oSite, bool bThrowIfNoneProfileAutoAssigned)
    {
      ArrayList oSiteArray = new ArrayList();
      oSiteArray.Add(oSite);
      AssignProfileToSites(oNewProfile, oSiteArray, bThrowIfNoneProfileAutoAssigned);
    }

    /// <summary>
    /// Hashtable.Add throws ArgumentException when the ID or name is already cached, so callers
    /// remove entries first.
    /// </summary>
    private void AddProfileToCache(IAcisSiteProfile oProfile)
    {
      m_oProfileIDHash.Add(oProfile.ProfileID, oProfile);
      m_oProfileNameHash.Add(oProfile.Name, oProfile);
    }

    /// <summary>
    /// Removes both keys if present; missing keys are ignored.
    /// </summary>
    private void RemoveProfileFromCache(string strProfileID, string strProfileName)
    {
      if (m_oProfileIDHash.ContainsKey(strProfileID))
      {
        m_oProfileIDHash.Remove(strProfileID);
      }
      if (m_oProfileNameHash.ContainsKey(strProfileName))
      {
        m_oProfileNameHash.Remove(strProfileName);
      }
    }

    private void UpdateProfileInCache(IAcisSiteProfile oProfile)
    {
      RemoveProfileFromCache(oProfile.ProfileID, oProfile.Name);
      AddProfileToCache(oProfile);
    }

    private void BeginTransaction()
    {
      m_oDatabase.BeginTransaction();
    }

    /// <summary>
    /// Starts a transaction and calls UpdateOnlyOnce on the connection before any write.
    /// </summary>
    private void BeginTransactionUpdateOnlyOnce()
    {
      m_oDatabase.BeginTransaction();
      m_oDatabase.UpdateOnlyOnce();
    }

    /// <summary>
    /// Commit and rollback do nothing without an open transaction, so catch blocks can call them
    /// even when the failure came before BeginTransaction.
    /// </summary>
    private void CommitTransaction()
    {
      if (m_oDatabase.IsInTransaction)
      {
        m_oDatabase.CommitTransaction();
      }
    }

    private void RollbackTransaction()
    {
      if (m_oDatabase.IsInTransaction)
      {
        m_oDatabase.RollbackTransaction();
      }
    }

    private void ExecuteSQL(string strSQL)
    {
      m_oDatabase.Execute(strSQL, false);
    }

    private IKdoRecordset OpenRecordset(string strSQL)
    {
      return m_oDatabase.OpenRecordset(strSQL);
    }

    private IKdoRecordset OpenTableForInsert(string strTable)
    {
      return m_oDatabase.OpenTableForInsert(strTable);
    }

    /// <summary>
    /// Returns null unless both the central GUID and name properties are non-empty; InitSites then
    /// uses the current site as central.
    /// </summary>
    private SiteInfo GetCentralSiteInfoFromAcisRPropertyTable()
    {
      SiteInfo oSiteInfo = null;

      string strCentralSiteGuid = GetAcisRProperty(cm_strCentralSiteGUID);
      string strCentralSiteName = GetAcisRProperty(cm_strCentralSiteName);
      
      if (strCentralSiteGuid.Length > 0 && strCentralSiteName.Length > 0)
      {
        oSiteInfo = new SiteInfo(strCentralSiteGuid, strCentralSiteName);
      }

      return oSiteInfo;
    }

    /// <summary>
    /// Returns the first column of the first row from procGetAcisRProperty, or an empty string when
    /// no row comes back.
    /// </summary>
    private string GetAcisRProperty(string strPropertyName)
    {
      string value = "";

      IKdoCommand oCommand = null;
      oCommand = m_oDatabase.GetNewCommand("procGetAcisRProperty", CommandType.kdoCommandTypeSP);
      using (new KcCommand(ref oCommand))
      {
        KdoParameter oNameParameter = oCommand.AddParameter("strName", strPropertyName, 255, ParameterType.kdoParamInput);
        using (new KcParameter(ref oNameParameter))
        {
          IKdoRecordset oRecordset = null;
          oRecordset = oCommand.OpenRecordset();
          using (new KcRecordset(ref oRecordset))
          {
            if (!oRecordset.EOF)
            {
              value = oRecordset.get_FieldValueString(0);
            }
          }
        }
      }

      return value;
    }
    
    /// <summary>
    /// Reference comparison: true only when InitSites made the current-site object the central
    /// site, not whenever the GUIDs match.
    /// </summary>
    private bool IsAtCentral()
    {
      return (m_oCentralSiteInfo == m_oCurrentSiteInfo);
    }

    /// <summary>
    /// Adds a condition to an optional filter; a filter without "where" in any case is discarded.
    /// For example "" with "Deleted=0" gives " where Deleted=0", and " WHERE ProfileID = 'x' "
    /// gives " WHERE ProfileID = 'x'  and (Deleted=0)".
    /// </summary>
    private string AppendToWhereClause(string strWhere, string strAppend)
    {
      string op = "";
      string strWhereTmp = strWhere.ToLowerInvariant();
      if (strWhereTmp.IndexOf("where") < 0)
      {
        op = " where " + strAppend;
      }
      else
      {
        op = strWhere + " and (" + strAppend + ")";
      }
      return op;
    }

    /// <summary>
    /// Writes one module setting with a new row ID; the batch class and site columns are set only
    /// for non-empty values.
    /// </summary>
    private void AddAcisCProcessRecord(IKdoRecordset rsModule, AcisSiteProfile oProfile, AcisProfileModule oModule)
    {
      rsModule.AddNew();
      rsModule.set_FieldValue(AcisConstant.Process_Fld_ID.FieldName, AcisConstant.NewGuid());
      rsModule.set_FieldValue(AcisConstant.Process_Fld_ProfileID.FieldName, oProfile.ProfileID);
      rsModule.set_FieldValue(AcisConstant.Process_Fld_UniqueID.FieldName, oModule.UniqueID);
      rsModule.set_FieldValue(AcisConstant.Process_Fld_Location.FieldName, (int)oModule.Location);
      string str = oModule.AcisCBatchClassID;
      if (str != null && str.Length > 0)
      {
        rsModule.set_FieldValue(AcisConstant.Process_Fld_AcisCBatchClassID.FieldName, str);
      }
      str = oModule.SiteGUID;
      if (str != null && str.Length > 0)
      {
        rsModule.set_FieldValue(AcisConstant.Process_Fld_SiteGUID.FieldName, str);
      }
      rsModule.Update();
    }

    /// <summary>
    /// Writes one priority row with a new ID; the site GUID is stored in braced form.
    /// </summary>
    private void AddAcisCPriorityListRecord(IKdoRecordset oSitePrioritiesRecordset, AcisSiteProfile oProfile, ISitePriority oSitePriority)
    {
      oSitePrioritiesRecordset.AddNew();
      oSitePrioritiesRecordset.set_FieldValue(AcisConstant.PriorityList_Fld_ID.FieldName, AcisConstant.NewGuid());
      oSitePrioritiesRecordset.set_FieldValue(AcisConstant.PriorityList_Fld_ProfileID.FieldName, oProfile.ProfileID);
      oSitePrioritiesRecordset.set_FieldValue(AcisConstant.PriorityList_Fld_Priority.FieldName, oSitePriority.Priority);
      oSitePrioritiesRecordset.set_FieldValue(AcisConstant.PriorityList_Fld_SiteGUID.FieldName, oSitePriority.SiteGuid.ToString("B"));
      oSitePrioritiesRecordset.Update();
    }

    /// <summary>
    /// Writes one batch class row under its existing ID.
    /// </summary>
    private void AddAcisCBatchClassRecord(IKdoRecordset rsAcisCBatchClass, AcisSiteProfile oProfile, AcisProfileBatchClass oBatchClass)
    {
      rsAcisCBatchClass.AddNew();
      rsAcisCBatchClass.set_FieldValue(AcisConstant.Batch_Fld_ID.FieldName, oBatchClass.ID);
      rsAcisCBatchClass.set_FieldValue(AcisConstant.Batch_Fld_ProfileID.FieldName, oProfile.ProfileID);
      rsAcisCBatchClass.set_FieldValue(AcisConstant.Batch_Fld_BatchClassID.FieldName, oBatchClass.BatchClassID);
      rsAcisCBatchClass.set_FieldValue(AcisConstant.Batch_Fld_RescanLocation.FieldName, (int)oBatchClass.RescanLocation);
      rsAcisCBatchClass.set_FieldValue(AcisConstant.Batch_Fld_RetainImages.FieldName, oBatchClass.RetainImages);
      rsAcisCBatchClass.Update();
    }

    /// <summary>
    /// Reads the current site's GUID, name and database version from the last row of
    /// procGetSiteInfo, then the central site from the property table, falling back to the current
    /// site when those properties are not both set.
    /// </summary>
    private void InitSites()
    {
      IKdoRecordset oRecordset = null;
      IKdoCommand oCommand = null;

      try
      {
        oCommand = m_oDatabase.GetNewCommand("procGetSiteInfo", CommandType.kdoCommandTypeSP);
        oRecordset = oCommand.OpenRecordset();
        if (!oRecordset.EOF)
        {
          // Only the last row is used when the procedure returns several.
          oRecordset.MoveLast();
          string strCurrentSiteGuid = oRecordset.get_FieldValueString("SiteGuid");
          string strSiteName = oRecordset.get_FieldValueString("SiteName");
          int nDatabaseVersion = oRecordset.get_FieldValueLong("VersionNumber");
          m_oCurrentSiteInfo = new SiteInfo(strCurrentSiteGuid, strSiteName, nDatabaseVersion);
        }
      }
      finally
      {
        if (oRecordset != null)
        {
          oRecordset.Close();
          if (Marshal.IsComObject(oRecordset)) Marshal.ReleaseComObject(oRecordset);
          oRecordset = null;
        }
        if (oCommand != null)
        {
          if (Marshal.IsComObject(oCommand)) Marshal.ReleaseComObject(oCommand);
          oCommand = null;
        }
      }

      m_oCentralSiteInfo = GetCentralSiteInfoFromAcisRPropertyTable();

      // Only used by invalid Web services calls and the unit test
      if (m_oCentralSiteInfo == null)
      {
        m_oCentralSiteInfo = m_oCurrentSiteInfo;
      }
    }

    /// <summary>
    /// Reloads the failover-site cache from AcisCFailoverSite, keyed by the GUID string as stored.
    /// </summary>
    private void LoadAlternateSites()
    {
      m_oAlternateSitesHash.Clear();
      IKdoRecordset oRecordset = m_oDatabase.OpenTable("AcisCFailoverSite");
      using (new KcRecordset(ref oRecordset))
      {
        while (!oRecordset.EOF)
        {
          string strSiteId = oRecordset.get_FieldValueString(AcisConstant.Alt_Fld_SiteGuid.FieldName);
          SiteInfo oSite = new AlternateSiteInfo(
            new Guid(strSiteId),
            oRecordset.get_FieldValueString(AcisConstant.Alt_Fld_SiteName.FieldName),
            oRecordset.get_FieldValueString(AcisConstant.Alt_Fld_SiteURL.FieldName));
          m_oAlternateSitesHash.Add(strSiteId, oSite);
          oRecordset.MoveNext();
        }
        oRecordset.Close();
      }
    }

    /// <summary>
    /// Checks out the profile's feature licenses for one site, station licenses first, then sends
    /// all volume limits in one buffer, and only then assigns the profile and records the site's
    /// license version. nFailedLicenseID holds the license being handled, so a throw tells the
    /// caller which one failed; it is reset to 0 at the end. License 12 with period 2 and limits
    /// 100 and 5000 gives the line "L 12 -1 2 100 5000".
    /// </summary>
    private void RemoteCheckoutLicense(IAcisRemoteSiteInfo oSite, IAcisSiteProfile oProfile, ref int nFailedLicenseID)
    {
      nFailedLicenseID = 0;

      foreach (AcisProfileFeatureLicense oLicense in oProfile.FeatureLicenseList)
      {
        if (IsFullOrConcurrentStation(oLicense.LicenseID))
        {
          RemoteCheckoutOneLicense(oLicense, oSite, ref nFailedLicenseID);
        }
      }

      foreach (AcisProfileFeatureLicense oLicense in oProfile.FeatureLicenseList)
      {
        if (!IsFullOrConcurrentStation(oLicense.LicenseID))
        {
          RemoteCheckoutOneLicense(oLicense, oSite, ref nFailedLicenseID);
        }
      }

      string strVolumeBuf = "";
      foreach (AcisProfileVolLicenseLimit oLicenseLimit in oProfile.VolumeLicenseLimitList)
      {
        nFailedLicenseID = oLicenseLimit.LicenseID;
        // Limits on licenses the server no longer reports are left out of the buffer.
        if (m_oVolumeLicenseHash.ContainsKey(oLicenseLimit.LicenseID))
        {
          strVolumeBuf += string.Format("L {0} -1 {1} {2} {3}\r\n",
            oLicenseLimit.LicenseID,
            (int)oLicenseLimit.Period,
            oLicenseLimit.PeriodicLimit,
            oLicenseLimit.AbsoluteLimit);
        }
      }
      // Sent even when the buffer is empty.
      LicClientConn.SetVolumeLimits(m_oCentralSiteInfo.SiteGuidString, oSite.SiteGUID, strVolumeBuf);

      // Assignment of profile to site should only occur after license has been checked out successfully
      oSite.Profile = oProfile;
      // The version is read back from the server after checkout; UpdateRemoteSite later writes it
      // to the row.
      oSite.LicenseVersion = LicClientConn.GetRemoteClientVersion(oSite.SiteGUID, m_oCurrentSiteInfo.SiteGuidString);

      nFailedLicenseID = 0;
    }

    // Station licenses for scan.exe are checked out before all other licenses
    private static bool IsFullOrConcurrentStation(int nLicenseID)
    {
      if (nLicenseID == cm_nLicenseStation
        || nLicenseID == cm_nLicenseConcurrentStation)
      {
        return true;
      }
      return false;
    }

    /// <summary>
    /// Records the license ID before the call so a throw identifies it, then checks out
    /// oLicense.Count units with a random challenge from 1 to 32000; a random value of 70000 gives
    /// 70000 % 32000 + 1 = 6001.
    /// </summary>
    private void RemoteCheckoutOneLicense(AcisProfileFeatureLicense oLicense, IAcisRemoteSiteInfo oSite, ref int nFailedLicenseID)
    {
      nFailedLicenseID = oLicense.LicenseID;

      byte[] oRandomBytes = new byte[4];
      using (RandomNumberGenerator oRandom = RandomNumberGenerator.Create())
      {
        oRandom.GetBytes(oRandomBytes);
      }
      int nAssignedChallenge = (int)(BitConverter.ToUInt32(oRandomBytes, 0) % 32000) + 1;
      LicClientConn.RemoteCheckOutFeature(oSite.SiteGUID, m_oCurrentSiteInfo.SiteGuidString, oLicense.LicenseID, oLicense.Count, ref nAssignedChallenge);
    }

    /// <summary>
    /// Increments the cached admin revision first, then writes the site's profile ID, license
    /// version and that revision, so revision 7 is written as 8. Values go through FormatValue for
    /// their column types.
    /// </summary>
    private void UpdateRemoteSite(IAcisRemoteSiteInfo oSite)
    {
      oSite.LastACISAdminRevision += 1;

      string strTable = "AcisCSite";
      string strField1 = AcisConstant.Site_Fld_ProfileID.FieldName;
      string strField2 = AcisConstant.Site_Fld_LicenseVersion.FieldName;
      string strField3 = AcisConstant.Site_Fld_LastACISAdminRevision.FieldName;
      string strField4 = AcisConstant.Site_Fld_SiteGUID.FieldName;

      string strSQL = string.Format("UPDATE {0} SET {1}={2}, {3}={4}, {5}={6} WHERE {7}={8}",
        strTable,
        strField1, m_oDatabase.FormatValue(strTable, strField1, oSite.ProfileID),
        strField2, m_oDatabase.FormatValue(strTable, strField2, oSite.LicenseVersion),
        strField3, m_oDatabase.FormatValue(strTable, strField3, oSite.LastACISAdminRevision),
        strField4, m_oDatabase.FormatValue(strTable, strField4, oSite.SiteGUID));

      ExecuteSQL(strSQL);
    }

    /// <summary>
    /// Rewrites a profile row and its children in a transaction, using the same in-progress
    /// revision marker as AddProfile. After that lock is released, a license change reassigns the
    /// profile to its sites so licenses are checked out again; otherwise each assigned site's admin
    /// revision is bumped, which changes the license checksum.
    /// </summary>
    private void UpdateProfileData(AcisSiteProfile oProfile, bool bLicenseChanged)
    {
      IKdoRecordset oRecordset = null;
      using (AcisAdminLock oLock = new AcisAdminLock())
      {
        oLock.Lock(m_oGlobalSemaphore);

        try
        {
          BeginTransactionUpdateOnlyOnce();
          string strSQL = "SELECT * FROM AcisCProfile WHERE " + AcisConstant.Profile_Fld_ProfileID.FieldName
            + " = " + m_oDatabase.FormatValue("AcisCProfile", AcisConstant.Profile_Fld_ProfileID.FieldName, oProfile.ProfileID);
          oRecordset = OpenRecordset(strSQL);
          int nRevision = oProfile.Revision;
          oProfile.Revision = cm_nProfileUpdateInProgress;
          oProfile.Update(oRecordset);
          oRecordset.Update();
          UpdateProfileChildren(oProfile, bLicenseChanged);
          oProfile.Revision = nRevision + 1;
          oProfile.Update(oRecordset);
          oRecordset.Update();
          CommitTransaction();
        }
        catch (Exception exc)
        {
          RollbackTransaction();
          AcisConfigException.ThrowAcisConfigException(this, exc);
        }
        finally
        {
          if (oRecordset != null)
          {
            oRecordset.Close();
            if (Marshal.IsComObject(oRecordset)) Marshal.ReleaseComObject(oRecordset);
            oRecordset = null;
          }
        }
      }


      ArrayList oSiteArray = GetAssignedSites(oProfile);
      if (bLicenseChanged)
      {
        // AssignProfileToSites takes its own admin lock.
        AssignProfileToSites(oProfile, oSiteArray);
      }
      else
      {
        using (AcisAdminLock oLock = new AcisAdminLock())
        {
          oLock.Lock(m_oGlobalSemaphore);

          // update each site admin version
          foreach (AcisRemoteSiteInfo oRemoteSite in oSiteArray)
          {
            UpdateSiteAdminVersion(oRemoteSite);
          }
        }
      }
    }

    /// <summary>
    /// Requires the admin lock; each cached site's revision goes up by one in its row and in the
    /// cache.
    /// </summary>
    private void UpdateAllRemoteSiteAdminVersions()
    {
      // during add, update, or remove alternate site, we can detect changes by changing all sites
      AcisAdminLock.VerifyLocked();

      foreach (IAcisRemoteSiteInfo oSite in GetSites())
      {
        UpdateSiteAdminVersion((AcisRemoteSiteInfo)oSite);
      }
    }


    /// <summary>
    /// Created on first use and initialized under the AciAdCfg name; Dispose releases it.
    /// </summary>
    private LicClientConnection LicClientConn
    {
      get
      {
        if (m_oLicClient == null)
        {
          m_oLicClient = new LicClientConnection();
          m_oLicClient.Init("AciAdCfg");
        }
        return m_oLicClient;
      }
    }

    /// <summary>
    /// Linear, culture-sensitive, case-sensitive name search over the failover cache; null when no
    /// name matches.
    /// </summary>
    public ICentralSiteInfo GetAlternateSiteByName(string strSiteName)
    {
      ICentralSiteInfo iSite = null;
      foreach (ICentralSiteInfo oSite in m_oAlternateSitesHash.Values)
      {
        if (strSiteName.CompareTo(oSite.SiteName) == 0)
        {
          iSite = oSite;
          break;
        }
      }
      return iSite;
    }

    /// <summary>
    /// Creates a new log object on every call and forwards all arguments unchanged.
    /// </summary>
    internal static void LogError(string strSource, int nLine, int nPkg, int nErr1, int nErr2, int nErr3,
    string strMsg1, string strMsg2, string strMsg3)
    {
      CaptureLog oCaptureLog = new Galtarix.RENLETEC.Log.CaptureLog();
      oCaptureLog.LogError(strSource, nLine, nPkg, nErr1, nErr2, nErr3, strMsg1, strMsg2, strMsg3);
    }

    #region member variables

    /// <summary>
    /// Loaded by LoadOption and changed by SaveOption; GetDefaultProfileForSite switches on it.
    /// </summary>
    private AcisOption m_nSiteAssignmentOption;
    private IKdoDatabase m_oDatabase = null;
    private LicClientConnection m_oLicClient = null;
    private bool m_bIsEvalLicense = false;

    /// <summary>
    /// System profiles picked out by LoadProfiles from each loaded profile's SystemProfile value.
    /// </summary>
    private AcisSiteProfile m_oNoneProfile = null;
    private AcisSiteProfile m_oDefaultProfile = null;
    private AcisSiteProfile m_oCentralProfile = null;

    /// <summary>
    /// Database semaphore named AcisAdmin, passed to every AcisAdminLock this instance takes.
    /// </summary>
    private IKdoSemaphore m_oGlobalSemaphore = null;

    // this object is instantied to perform all the work required by ISAs
    // to save one method call, the object is initialized when we download ADCs.
    // if it is initialized it means that the object has been used by an Admin process in this case,
    // it is not cleaned up by SwitchTable.
    private bool m_bAdminRequest = false;

    // Alternate Site
    private Hashtable m_oAlternateSitesHash = CollectionsUtil.CreateCaseInsensitiveHashtable();

    //local site
    private SiteInfo m_oCurrentSiteInfo = null;
    //central site
    private SiteInfo m_oCentralSiteInfo = null;

    //sites
    private AcisConfigRes m_oRes = new AcisConfigRes();
    /// <summary>
    /// Remote sites keyed by GUID string, case-insensitive; GetSites and LoadSites lock its
    /// SyncRoot.
    /// </summary>
    private Hashtable m_oSiteHash = CollectionsUtil.CreateCaseInsensitiveHashtable();

    //profiles
    private Hashtable m_oProfileIDHash = new Hashtable();
    /// <summary>
    /// Unlike m_oProfileIDHash, which compares IDs exactly, names match without regard to case.
    /// </summary>
    private Hashtable m_oProfileNameHash = CollectionsUtil.CreateCaseInsensitiveHashtable();

    //licenses
    private Hashtable m_oFeatureLicenseHash = new Hashtable();
    /// <summary>
    /// Volume licenses keyed by license ID; rebuilt together with the feature table by
    /// LoadLicenseFromServer.
    /// </summary>
    private Hashtable m_oVolumeLicenseHash = new Hashtable();
    /// <summary>
    /// Start time of the last Init; InitAfterTooLong compares it with the refresh interval.
    /// </summary>
    private DateTime m_dtmLastInit = System.DateTime.Now;
    /// <summary>
    /// Boot GUID and activation checksum recorded at the last sync; a difference from the server's
    /// values makes SyncLicensesAlwaysWithoutBroadcast rewrite every site row.
    /// </summary>
    private string m_strLastLicenseServerGuid = "";
    private int m_nLicenseActivationChecksum = 0;
    /// <summary>
    /// Admin revision last read or written; -1 until LoadOption runs.
    /// </summary>
    private int m_nAdminRevision = -1;

    // ACI reader
    private ACDataReader m_oACDataReader = new ACDataReader();
    /// <summary>
    /// Starts true so the first InitAfterTooLong loads every cache.
    /// </summary>
    private bool m_bChanged = true;
    private bool m_bDisabledResourceLookup = false;

    private string m_strCentralSiteProfileID = "";

    /// <summary>
    /// Set once per process by the static constructor from the RescanSite attribute; stays empty
    /// when the setting is absent or cannot be read.
    /// </summary>
    static private string sm_strRescanSiteOverride = string.Empty;

    /// <summary>
    /// Refresh interval parts for InitAfterTooLong; the constructor can replace either one from the
    /// registry.
    /// </summary>
    private int m_MinutesToRefresh = 24 * 60;
    private int m_SecondsToRefresh = 5;
    #endregion

    #region constants

    private const string cm_strLicMsgPrefix = "LCM_";
    private const double cm_dPAGE_WARNING_PERC = 0.05;
    /// <summary>
    /// Upper bound in seconds for GetRemoteActivationCode's retries.
    /// </summary>
    private const int cm_nServerChangedTimeOutSeconds = 90;
    /// <summary>
    /// Revision stored while a profile's children are being rewritten; LoadProfileUtility keeps
    /// retrying while it sees this value.
    /// </summary>
    private const int cm_nProfileUpdateInProgress = -1;

    private const string cm_strDateFormat = "yyyyMMdd";
    private const string cm_strMonthYearFormat = "yyyyMM";

    /// <summary>
    /// Property names read from the property table to find the central site.
    /// </summary>
    private const string cm_strCentralSiteGUID = "CentralSiteGUID";
    private const string cm_strCentralSiteName = "CentralSiteName";
    private const string cm_strRemoteSiteStreamVersion = "v2";

    /// <summary>
    /// License IDs: the first two are the station licenses checked out first and exempt from the
    /// remote-site count, the third is the remote-site license, and the fourth is tested by
    /// HasEnterpriseLicense.
    /// </summary>
    private const int cm_nLicenseStation = 37;
    private const int cm_nLicenseConcurrentStation = 10;
    private const int cm_nLicenseAcisRemoteSite = 31;
    private const int cm_nLicenseEnterprise = 15;

    /// <summary>
    /// Reads the configuration XML once per process and takes the RescanSite attribute of the
    /// ACIServer/BatchRouting element; any failure leaves the override empty, in which case
    /// GetRescanSiteOverride always returns false.
    /// </summary>
    static AcisProfileManager()
    {
      try
      {
        Galtarix.ACConfiguration.ACConfig oConfig 
          = new Galtarix.ACConfiguration.ACConfig();
        oConfig.Initialize(string.Empty, string.Empty);
        Galtarix.RENLETEC.Xml.DataElement rootDataElement 
          = new Galtarix.RENLETEC.Xml.DataElement();
        rootDataElement.SetXmlString(oConfig.Read());
        Galtarix.RENLETEC.Xml.DataElement oDE =
          rootDataElement.FindChildElementByName("ACIServer/BatchRouting");
        if (!oDE.IsNull())
        {
          sm_strRescanSiteOverride =
            oDE.GetStringAttribute("RescanSite");
        }
      }
      catch (Exception)
      {
        // no need to log, if this fails will work as it did before
        // batchad will assign sites to batches as before
      }
    }

    #endregion
  }
}
