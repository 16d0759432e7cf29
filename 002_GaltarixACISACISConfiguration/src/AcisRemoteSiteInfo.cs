/*
 * Represents one remote site known to the central site. It reads and writes the site's row and
 * answers questions about the site's profile by passing them to that profile. Once a profile
 * object is attached, it decides ProfileID; the stored ID string is used only when no profile
 * resolved. While no profile is attached, every profile-based member returns false, null, an empty
 * list or an empty name. A site whose profile is missing therefore has no valid batch classes or
 * processes, no overridden routing, no priorities and no licences.
 */
using System;
using System.Collections;
using Galtarix.IKdoLib;
using Galtarix.ACIS.ACISInterface;

namespace Galtarix.ACIS.ACISConfiguration
{
	/// <summary>
	/// A remote site registered at the central site (a row of AcisCSite) and the profile assigned
	/// to it.
	/// </summary>
	public class AcisRemoteSiteInfo : IAcisRemoteSiteInfo
	{
		private string m_strSiteGUID = "";
		private string m_strSiteName = "";
		private int m_nSiteID;
		private string m_strProfileID = "";
		private IAcisSiteProfile m_oProfile;
		/// <summary>
		/// A new site starts at revision 1; the recordset constructor overwrites this value.
		/// </summary>
		private int m_nRevision = 1;
		private string m_strACVersion = "";
		private DateTime m_dtLastUpload;
		private DateTime m_dtLastDownloadStart;
		private DateTime m_dtLastDownloadComplete;
		private int m_nLastACISAdminRevision;
		private int m_nBatchCatalogRevision;
		private int m_nLicenseVersion;
		private int m_nDatabaseVersion;

		public AcisRemoteSiteInfo()
		{
		}

		/// <summary>
		/// Reads the current AcisCSite row; the profile is looked up through the manager and stays
		/// null when it does not resolve.
		/// </summary>
		public AcisRemoteSiteInfo(IAcisProfileManager oManager, IKdoRecordset oRecordset)
		{
			m_strSiteGUID = oRecordset.get_FieldValueString(AcisConstant.Site_Fld_SiteGUID.FieldName);
			m_strSiteName = oRecordset.get_FieldValueString(AcisConstant.Site_Fld_SiteName.FieldName);
			m_nSiteID = oRecordset.get_FieldValueLong(AcisConstant.Site_Fld_SiteID.FieldName);
			m_strProfileID = oRecordset.get_FieldValueString(AcisConstant.Site_Fld_ProfileID.FieldName);
			m_nRevision = oRecordset.get_FieldValueLong(AcisConstant.Site_Fld_Revision.FieldName);
			m_strACVersion = oRecordset.get_FieldValueString(AcisConstant.Site_Fld_ACVersion.FieldName);
			m_dtLastUpload = AcisConstant.GetDateTimeField(oRecordset, AcisConstant.Site_Fld_LastUpload.FieldName);
			m_dtLastDownloadStart = AcisConstant.GetDateTimeField(oRecordset, AcisConstant.Site_Fld_LastDownloadStart.FieldName);
			m_dtLastDownloadComplete = AcisConstant.GetDateTimeField(oRecordset, AcisConstant.Site_Fld_LastDownloadComplete.FieldName);
			m_nLastACISAdminRevision = oRecordset.get_FieldValueLong(AcisConstant.Site_Fld_LastACISAdminRevision.FieldName);
			m_nBatchCatalogRevision = oRecordset.get_FieldValueLong(AcisConstant.Site_Fld_BatchCatalogRevision.FieldName);
			m_nLicenseVersion = oRecordset.get_FieldValueLong(AcisConstant.Site_Fld_LicenseVersion.FieldName);
			m_nDatabaseVersion = oRecordset.get_FieldValueLong(AcisConstant.Site_Fld_DatabaseVersion.FieldName);
			// The lookup comes after m_strProfileID is read because it needs that ID. If it
			// returns null, the site keeps only the ID string.
			m_oProfile = oManager.GetProfileByID(m_strProfileID);
		}

		/// <summary>Writes this site into the current row; the caller saves the recordset.</summary>
		internal void Update(IKdoRecordset oRs)
		{
			oRs.set_FieldValue(AcisConstant.Site_Fld_SiteGUID.FieldName, m_strSiteGUID);
			oRs.set_FieldValue(AcisConstant.Site_Fld_SiteName.FieldName, m_strSiteName);
			oRs.set_FieldValue(AcisConstant.Site_Fld_SiteID.FieldName, m_nSiteID);
			// Uses the property rather than the field, so the ID of an attached profile is what
			// gets stored.
			oRs.set_FieldValue(AcisConstant.Site_Fld_ProfileID.FieldName, ProfileID);
			oRs.set_FieldValue(AcisConstant.Site_Fld_Revision.FieldName, m_nRevision);
			oRs.set_FieldValue(AcisConstant.Site_Fld_ACVersion.FieldName, m_strACVersion);
			oRs.set_FieldValue(AcisConstant.Site_Fld_LastUpload.FieldName, m_dtLastUpload);
			oRs.set_FieldValue(AcisConstant.Site_Fld_LastDownloadStart.FieldName, m_dtLastDownloadStart);
			oRs.set_FieldValue(AcisConstant.Site_Fld_LastDownloadComplete.FieldName, m_dtLastDownloadComplete);
			oRs.set_FieldValue(AcisConstant.Site_Fld_LastACISAdminRevision.FieldName, m_nLastACISAdminRevision);
			oRs.set_FieldValue(AcisConstant.Site_Fld_BatchCatalogRevision.FieldName, m_nBatchCatalogRevision);
			// DatabaseVersion is read by the constructor but not written here.
			oRs.set_FieldValue(AcisConstant.Site_Fld_LicenseVersion.FieldName, m_nLicenseVersion);
		}

		/// <summary>
		/// It has no setter, so its value only ever comes from the row.
		/// </summary>
		public int DatabaseVersion { get { return m_nDatabaseVersion; } }
		public string SiteGUID { get { return m_strSiteGUID; } set { m_strSiteGUID = value; } }
		public string SiteName { get { return m_strSiteName; } set { m_strSiteName = value; } }
		public int SiteID { get { return m_nSiteID; } set { m_nSiteID = value; } }

		public string ProfileID
		{
			// For example, a row naming profile "A" whose lookup failed reports "A", and after
			// Profile is set to a profile with ID "B" it reports "B", whatever the row said.
			get { return m_oProfile != null ? m_oProfile.ProfileID : m_strProfileID; }
		}

		public IAcisSiteProfile Profile
		{
			get { return m_oProfile; }
			// Setting null detaches the profile and clears the ID to "", so ProfileID then reads
			// "" and Update stores an empty profile ID.
			set
			{
				m_oProfile = value;
				m_strProfileID = value != null ? value.ProfileID : "";
			}
		}

		public string ProfileName
		{
			get { return m_oProfile != null ? m_oProfile.Name : ""; }
		}

		public int Revision { get { return m_nRevision; } set { m_nRevision = value; } }
		public string ACVersion { get { return m_strACVersion; } set { m_strACVersion = value; } }
		public DateTime LastUpload { get { return m_dtLastUpload; } set { m_dtLastUpload = value; } }
		public DateTime LastDownloadStart { get { return m_dtLastDownloadStart; } set { m_dtLastDownloadStart = value; } }
		public DateTime LastDownloadComplete { get { return m_dtLastDownloadComplete; } set { m_dtLastDownloadComplete = value; } }
		public int LastACISAdminRevision { get { return m_nLastACISAdminRevision; } set { m_nLastACISAdminRevision = value; } }
		public int BatchCatalogRevision { get { return m_nBatchCatalogRevision; } set { m_nBatchCatalogRevision = value; } }
		public int LicenseVersion { get { return m_nLicenseVersion; } set { m_nLicenseVersion = value; } }

		/// <summary>The admin revision the central site holds for this site.</summary>
		public int GetAdminVersion()
		{
			return m_nLastACISAdminRevision;
		}

		public IACIProperties GetPollingSettings()
		{
			// With a profile attached, the bag comes from the GetProperties of the profile's
			// polling setting.
			return m_oProfile != null ? m_oProfile.PollingSetting.GetProperties() : null;
		}

		/// <summary>The site needs the central site's settings again when its admin version is behind.</summary>
		public bool NeedAcisSiteActivation(int nAdminVersion)
		{
			// Any difference counts, not only a lower number. A site reporting 7 while the central
			// site holds 5 needs activation just as one reporting 3 does.
			return nAdminVersion != m_nLastACISAdminRevision;
		}

		public bool ValidateBatchClass(int nOriginalBatchClassID)
		{
			return m_oProfile != null && m_oProfile.ValidateBatchClass(nOriginalBatchClassID);
		}

		public bool ValidateProfileProcess(string strUniqueID)
		{
			return m_oProfile != null && m_oProfile.ValidateProfileProcess(strUniqueID);
		}

		public bool IsBatchRoutingOverridden(int nOriginalBatchClassID)
		{
			return m_oProfile != null && m_oProfile.IsBatchRoutingOverridden(nOriginalBatchClassID);
		}

		public ICollection SitePriorityList
		{
			// Returns a new empty list on each call when no profile is attached, so callers can
			// enumerate it without a null check.
			get { return m_oProfile != null ? m_oProfile.SitePriorityList : new ArrayList(); }
		}

		/// <summary>A site holds licences while its profile carries feature licences or volume limits.</summary>
		public bool HasLicensesAssigned
		{
			get
			{
				// Either list being non-empty is enough.
				return m_oProfile != null
					&& (m_oProfile.FeatureLicenseList.Count > 0 || m_oProfile.VolumeLicenseLimitList.Count > 0);
			}
		}
	}
}
