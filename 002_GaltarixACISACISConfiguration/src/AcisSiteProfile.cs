/*
 * Holds one site profile: scalar settings, a polling setting, keyed tables of modules, batch
 * classes, feature licenses and volume license limits, and a list of site priorities. A profile
 * starts empty with a fresh ID, as a copy of another profile under a fresh ID, or from a database
 * recordset. Update writes the scalar fields and polling back to a recordset. Each table follows
 * its own add rule: duplicate module and batch class keys throw, feature license counts add up,
 * and volume limits replace one another. Lookups give null, false, zero or an empty string when a
 * key is absent.
 */
using System;
using System.Collections;

using Galtarix.CaptureDataObjects;
using Galtarix.IKdoLib;

using Galtarix.ACIS.ACISInterface;

namespace Galtarix.ACIS.ACISConfiguration
{
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.Guid("E276C25C-03A2-4d9a-9714-3BBAE1AB3374")]
    [System.Runtime.InteropServices.ProgId("ACISConfiguration.AcisSiteProfile")]
    [System.Runtime.InteropServices.ComVisible(true)]    
    public class AcisSiteProfile:IAcisSiteProfile
    {
        private int		m_nRevision;
        private ProfileEnum m_nSystemProfile;
        private bool        m_bAllBatchClasses;
        private AcisPolling m_oPollingSetting;

        private ACIProcessLocationEnum m_eRescanLocation;

        private string m_strProfileID = "";
        private string m_strName = "";

        /// <summary>
        /// Modules are keyed by UniqueID, batch classes by BatchClassID, and both license tables by
        /// LicenseID.
        /// </summary>
        private Hashtable   m_oModuleHash       = new Hashtable();
        private Hashtable   m_oBatchClassHash   = new Hashtable();
        private Hashtable   m_oFeatureLicenseHash   = new Hashtable();
        private Hashtable   m_oVolumeLicenseLimitHash   = new Hashtable();

        private bool m_bRetainImages = true;

        /// <summary>
        /// Holds SitePriority objects, at most one per site GUID as long as entries arrive through
        /// AddSitePriority, which updates an existing entry instead of appending.
        /// </summary>
        private System.Collections.ArrayList m_oSitePriorityList = new System.Collections.ArrayList();
        

		/// <summary>
		/// Each new profile gets its own ID from AcisConstant.NewGuid, with an empty name, empty
		/// tables and a new polling setting.
		/// </summary>
		public AcisSiteProfile()
		{
			m_strProfileID = AcisConstant.NewGuid();
			m_oPollingSetting = new AcisPolling();
		}

		/// <summary>
		/// Takes a fresh ID before copying, so the copy never shares the source's ID. The ID must
		/// be set first because CopyProfileSettings stamps it onto each copied module and batch
		/// class. The name is not among the copied settings and stays empty.
		/// </summary>
		public AcisSiteProfile( IAcisSiteProfile oProfile)
		{
            m_strProfileID = AcisConstant.NewGuid();
            CopyProfileSettings(oProfile);
		}

        /// <summary>
        /// Loads only the scalar fields and the polling setting from the current record; the tables
        /// and site priorities stay empty here. Stored shorts become booleans by comparison with
        /// zero. Stored longs are cast straight to the enums, so an unknown number yields an
        /// undeclared enum value rather than an error.
        /// </summary>
        internal AcisSiteProfile(IKdoRecordset oRecordset)
        {
            m_strProfileID = "";
            m_strName = "";

            m_oModuleHash       = new Hashtable();
            m_oBatchClassHash   = new Hashtable();
            m_oFeatureLicenseHash   = new Hashtable();
            m_oVolumeLicenseLimitHash   = new Hashtable();

            m_bRetainImages = true;

            m_oSitePriorityList = new System.Collections.ArrayList();
            
            m_strProfileID      = oRecordset.get_FieldValueString(AcisConstant.Profile_Fld_ProfileID.FieldName);
            m_strName           = oRecordset.get_FieldValueString(AcisConstant.Profile_Fld_Name.FieldName);
            m_nRevision         = oRecordset.get_FieldValueLong(AcisConstant.Profile_Fld_Revision.FieldName);
            m_nSystemProfile    = (ProfileEnum)oRecordset.get_FieldValueLong(AcisConstant.Profile_Fld_SystemProfile.FieldName);
            m_bAllBatchClasses  = (oRecordset.get_FieldValueShort(AcisConstant.Profile_Fld_AllBatchClasses.FieldName) != 0);
            m_oPollingSetting   = new AcisPolling(oRecordset);
            m_eRescanLocation   = (ACIProcessLocationEnum)oRecordset.get_FieldValueLong(AcisConstant.Profile_Fld_RescanLocation.FieldName);       
            m_bRetainImages     = (oRecordset.get_FieldValueShort(AcisConstant.Profile_Fld_RetainImages.FieldName) != 0);
       }

        public string ProfileID
        {
            get{return m_strProfileID;}
            set{m_strProfileID = value;}
        }

        public string Name
        {
            get{return m_strName;}
            set{m_strName = value;}
        }

        public int Revision
        {
            get{return m_nRevision; }
            set{ m_nRevision = value; }
        }

        public bool AllBatchClasses
        {
            get {return m_bAllBatchClasses;}
            set {m_bAllBatchClasses = value;}
        }

        public ProfileEnum SystemProfile
        {
            get{return m_nSystemProfile;}
            set{m_nSystemProfile = value;}
        }

        public AcisPolling PollingSetting
        {
            get{return m_oPollingSetting; }
            set{ m_oPollingSetting = value; }
        }

        /// <summary>
        /// Returns the live Values view of the table rather than a copy, so it reflects later adds
        /// and removes, and changing the table while enumerating the view throws. The same applies
        /// to the other three table lists.
        /// </summary>
        public ICollection ModuleList
        { 
            get{return m_oModuleHash.Values; }
        }

        public ICollection BatchClassList
        { 
            get{return m_oBatchClassHash.Values; }
        }

        public ICollection FeatureLicenseList
        {
            get{return m_oFeatureLicenseHash.Values;}
        }

        public ICollection VolumeLicenseLimitList       
        {
            get {return m_oVolumeLicenseLimitHash.Values;}
        }      

        public ACIProcessLocationEnum RescanLocation
        {
            get{return m_eRescanLocation; }
            set{ m_eRescanLocation = value; }
        }

        public bool RetainImages
        {
            get{return m_bRetainImages; }
            set{ m_bRetainImages = value; }
        }

        /// <summary>
        /// Unlike the table lists, this hands out a new ArrayList, so callers can change it without
        /// touching the profile; the SitePriority entries themselves are shared.
        /// </summary>
        public ICollection SitePriorityList
        {
            get 
            {         
                return new System.Collections.ArrayList(m_oSitePriorityList);
            }
        }

        /// <summary>
        /// Changes the priority of an existing entry for the same site in place; otherwise it
        /// appends an entry tagged with this profile's ID, which must parse as a GUID or the Guid
        /// constructor throws.
        /// </summary>
        public void AddSitePriority(int nPriority, Guid oSiteGUID)
        {
            foreach(SitePriority sitePriority in m_oSitePriorityList)
            {
                if (sitePriority.SiteGuid.Equals(oSiteGUID))
                {
                    sitePriority.Priority = nPriority;                    
                    return;
                }
            }
            m_oSitePriorityList.Add(new SitePriority(nPriority, oSiteGUID, new Guid(this.ProfileID)));
        }

        /// <summary>
        /// Returning right after Remove keeps the foreach from advancing over the changed list,
        /// which would throw; an unknown GUID leaves the list as it is.
        /// </summary>
        public void DeleteSitePriority(Guid oSiteGUID)
        {
            foreach(SitePriority sitePriority in m_oSitePriorityList)
            {
                if (sitePriority.SiteGuid.Equals(oSiteGUID))
                {
                    m_oSitePriorityList.Remove(sitePriority);
                    return;
                }
            }
        }

        public void ClearSitePriorityList()
        {
            m_oSitePriorityList.Clear();
        }


        /// <summary>
        /// Copies only when the IDs differ ignoring case. That guard also blocks a self-copy:
        /// CopyProfileSettings replaces the tables before reading the source's lists, so copying a
        /// profile onto itself would empty them.
        /// </summary>
        public void CopyFrom(IAcisSiteProfile oProfile)
        {
            if (String.Compare(oProfile.ProfileID, this.ProfileID, StringComparison.OrdinalIgnoreCase) != 0)
            {
                CopyProfileSettings(oProfile);
            }
        }
        /// <summary>
        /// Hashtable.Add throws ArgumentException when the key is already present, and
        /// AddBatchClass behaves the same way.
        /// </summary>
        public void AddModule(AcisProfileModule oModule)
        {
            m_oModuleHash.Add(oModule.UniqueID, oModule);
        }
        /// <summary>
        /// Removing an absent key does nothing, here and in RemoveBatchClass.
        /// </summary>
        public void RemoveModule(string strUniqueID)
        {
            m_oModuleHash.Remove(strUniqueID);
        }
        public void AddBatchClass(AcisProfileBatchClass oBatchClass)
        {
            m_oBatchClassHash.Add(oBatchClass.BatchClassID, oBatchClass);
        }
        public void RemoveBatchClass(int nBatchClassID)
        {            
            m_oBatchClassHash.Remove(nBatchClassID);
        }

        /// <summary>
        /// A license already present absorbs the incoming count, and the incoming object is not
        /// stored: adding Count 2 to an entry of 3 leaves one entry of 5.
        /// </summary>
        public void AddFeatureLicense(AcisProfileFeatureLicense oLicense)
        {
            if (!m_oFeatureLicenseHash.ContainsKey(oLicense.LicenseID))
            {
                m_oFeatureLicenseHash.Add(oLicense.LicenseID, oLicense);
            }
            else
            {
                AcisProfileFeatureLicense oLic = (AcisProfileFeatureLicense)m_oFeatureLicenseHash[oLicense.LicenseID];
                oLic.Count += oLicense.Count;
            }
                
        }

        /// <summary>
        /// Subtracts while the stored count stays above the incoming one and otherwise drops the
        /// entry: from 5, removing 2 leaves 3, while removing 5 or more deletes it. An unknown
        /// license does nothing.
        /// </summary>
        public void RemoveFeatureLicense(AcisProfileFeatureLicense oLicense)
        {
            if (m_oFeatureLicenseHash.ContainsKey(oLicense.LicenseID))
            {
                AcisProfileFeatureLicense oLic = (AcisProfileFeatureLicense)m_oFeatureLicenseHash[oLicense.LicenseID];
                if (oLic.Count > oLicense.Count)
                {
                    oLic.Count -= oLicense.Count;
                }
                else
                {
                    m_oFeatureLicenseHash.Remove(oLicense.LicenseID);
                }
            }
        }

        /// <summary>
        /// A second limit with the same LicenseID replaces the first instead of being summed.
        /// </summary>
        public void AddVolumeLicenseLimit(AcisProfileVolLicenseLimit oLimit)
        {
            if (!m_oVolumeLicenseLimitHash.ContainsKey(oLimit.LicenseID))
            {
                m_oVolumeLicenseLimitHash.Add(oLimit.LicenseID, oLimit);
            }
            else
            {
                m_oVolumeLicenseLimitHash[oLimit.LicenseID] = oLimit;
            }
        }

        public void RemoveVolumeLicenseLimit(AcisProfileVolLicenseLimit oLimit)
        {   
            m_oVolumeLicenseLimitHash.Remove(oLimit.LicenseID);            
        }

        public void ClearVolumeLicenseLimits()
        {
            m_oVolumeLicenseLimitHash.Clear();
        }

        /// <summary>
        /// When AllBatchClasses is set, every ID passes, even one with no entry in the table.
        /// </summary>
        public bool ValidateBatchClass(int nBatchClassID)
        {
            if (AllBatchClasses == true)
            {
                return true;
            }
            else
            {
                return ContainsBatchClass(nBatchClassID);
            }
        }

        public bool ValidateProfileProcess(string strUniqueID)
        {
            return ContainsModule(strUniqueID);
        }

        /// <summary>
        /// The Hashtable indexer returns null for a missing key, so an unlisted batch class counts
        /// as not overridden.
        /// </summary>
        public bool IsBatchRoutingOverridden(int nOriginalBatchClassID)
        {
            AcisProfileBatchClass oBC = (AcisProfileBatchClass)m_oBatchClassHash[nOriginalBatchClassID];
            if (oBC != null)
            {
        	    return oBC.IsOverriden();
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Returns null, not an empty collection, when the batch class is not listed.
        /// </summary>
        public ICollection GetOverriddenBatchRoutingProcesses(int nOriginalBatchClassID)
        {
            ICollection oOverride = null;
            AcisProfileBatchClass oBC = (AcisProfileBatchClass)m_oBatchClassHash[nOriginalBatchClassID];
            if (oBC != null)
            {
                oOverride = oBC.OverriddenModuleList;
            }
            return oOverride;
        }


        public AcisProfileModule GetModuleByID(string strUniqueID)
        {
            if (ContainsModule(strUniqueID))
            {
                return (AcisProfileModule)m_oModuleHash[strUniqueID];
            }
            else
            {
                return null;
            }
        }

        public AcisProfileBatchClass GetBatchClass(int nBatchClassID)
        {
            AcisProfileBatchClass oBC = null;
            if (ContainsBatchClass(nBatchClassID))
            {
                oBC = (AcisProfileBatchClass)m_oBatchClassHash[nBatchClassID];   
            }
            return oBC;
        }
		public bool ContainsModule(string strUniqueID)
		{
			return m_oModuleHash.ContainsKey(strUniqueID);
		}
        public bool ContainsBatchClass(int nBatchClassID)
        {
            return m_oBatchClassHash.ContainsKey(nBatchClassID);
        }
		/// <summary>
		/// An unknown license gives a count of 0 here and an empty name from GetLicenseNameByID.
		/// </summary>
		public int GetLicenseCount(int nLicenseID)
		{
			if (m_oFeatureLicenseHash.ContainsKey(nLicenseID))
			{
				return ((AcisProfileFeatureLicense)m_oFeatureLicenseHash[nLicenseID]).Count;
			}
			else
			{
				return 0;
			}
		}

		public string GetLicenseNameByID(int nLicenseID)
		{
			if (m_oFeatureLicenseHash.ContainsKey(nLicenseID))
			{
				return ((AcisProfileFeatureLicense)m_oFeatureLicenseHash[nLicenseID]).LicenseName;
			}
			else
			{
				return string.Empty;
			}
		}

        /// <summary>
        /// Writes the scalar fields that the recordset constructor reads, then lets the polling
        /// setting write its own fields; the tables and site priorities are not written here.
        /// Booleans are passed as bool, and the constructor reads them back as shorts compared with
        /// zero.
        /// </summary>
        internal void Update(IKdoRecordset oRs)
        {
            oRs.set_FieldValue(AcisConstant.Profile_Fld_ProfileID.FieldName, m_strProfileID);
            oRs.set_FieldValue(AcisConstant.Profile_Fld_Name.FieldName, m_strName);
            oRs.set_FieldValue(AcisConstant.Profile_Fld_Revision.FieldName, m_nRevision);
            oRs.set_FieldValue(AcisConstant.Profile_Fld_SystemProfile.FieldName, m_nSystemProfile);
            oRs.set_FieldValue(AcisConstant.Profile_Fld_AllBatchClasses.FieldName, m_bAllBatchClasses);
            oRs.set_FieldValue(AcisConstant.Profile_Fld_RescanLocation.FieldName, (int)m_eRescanLocation);
            oRs.set_FieldValue(AcisConstant.Profile_Fld_RetainImages.FieldName, m_bRetainImages);

            m_oPollingSetting.Update(oRs);
        }

        /// <summary>
        /// Replaces every setting except ID and name with the source's. Modules and batch classes
        /// are rebuilt through their copy constructors and given this profile's ID. Feature
        /// licenses and volume limits pass through the Add methods as the source's own objects, so
        /// repeated license IDs merge as in AddFeatureLicense. Site priorities go into a new list
        /// but keep their entries, which still carry the source's profile ID. The polling setting
        /// is built anew from the source's.
        /// </summary>
        private void CopyProfileSettings(IAcisSiteProfile oProfile)
        {
            this.m_nRevision        = oProfile.Revision;
            this.m_nSystemProfile   = oProfile.SystemProfile;
            this.m_bAllBatchClasses = oProfile.AllBatchClasses;
            this.m_eRescanLocation  = oProfile.RescanLocation;
            this.m_bRetainImages    = oProfile.RetainImages;
           
            this.m_oSitePriorityList = new System.Collections.ArrayList(oProfile.SitePriorityList);
            
            this.m_oPollingSetting  = new AcisPolling(oProfile.PollingSetting);

            // Fresh tables are needed because the Add methods would otherwise merge into, or throw
            // on, whatever this profile already held.
            this.m_oModuleHash      = new Hashtable();
            this.m_oBatchClassHash  = new Hashtable();
            this.m_oFeatureLicenseHash  = new Hashtable();
            this.m_oVolumeLicenseLimitHash  = new Hashtable();

            ICollection oModules = oProfile.ModuleList;
            // A null source list is skipped, which leaves that table empty.
            if (oModules != null)
            {
                foreach(AcisProfileModule oModule in oModules)
                {
                    AcisProfileModule oNewModule = new AcisProfileModule(oModule);
                    oNewModule.ProfileID = this.ProfileID;
                    AddModule(oNewModule);
                }
            }

            ICollection oBatchClasses = oProfile.BatchClassList;
            if (oBatchClasses != null)
            {
                foreach(AcisProfileBatchClass oClass in oBatchClasses)
                {
                    AcisProfileBatchClass oNewClass = new AcisProfileBatchClass(oClass);
                    oNewClass.ProfileID = this.ProfileID;
                    AddBatchClass(oNewClass);
                }
            }

            ICollection oLicenses = oProfile.FeatureLicenseList;
            if (oLicenses != null)
            {
                foreach(AcisProfileFeatureLicense oLic in oLicenses)
                {
                    AddFeatureLicense(oLic);
                }
            }

            ICollection oLimits = oProfile.VolumeLicenseLimitList;
            if (oLimits != null)
            {
                foreach (AcisProfileVolLicenseLimit oLimit in oLimits)
                {
                    AddVolumeLicenseLimit(oLimit);
                }
            }            
        }        
    }
}
