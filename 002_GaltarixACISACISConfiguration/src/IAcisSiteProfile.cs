/*
 * Splits the site profile contract across three COM dual interfaces. IAcisSiteProfile inherits the
 * _v7 members (rescan location, retain images, module and override lookups) and the _v8 members
 * (site priorities), so one implementing object, such as AcisSiteProfile, answers through all
 * three. Each interface has its own fixed GUID, so COM clients can ask for a narrower one.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

using Galtarix.ACIS.ACISInterface;

namespace Galtarix.ACIS.ACISConfiguration
{
    [Guid("828F0CC3-F95B-49ca-B4EB-7E7B800D4D1C")]
    [ComVisible(true)]
    [InterfaceType( ComInterfaceType.InterfaceIsDual ) ]
    public interface IAcisSiteProfile: IAcisSiteProfile_v7, IAcisSiteProfile_v8
    {
        string          ProfileID { get; set; }

        string          Name { get; set; }

        ProfileEnum     SystemProfile { get; set; }

        int             Revision { get; set; }

        bool            AllBatchClasses { get; set; }

        AcisPolling     PollingSetting { get; set; }

        ICollection     ModuleList { get; }

        ICollection     BatchClassList { get; }

		ICollection		FeatureLicenseList { get; }
		ICollection		VolumeLicenseLimitList { get; }
        
		/// <summary>
		/// Removing and looking up modules and batch classes are declared here, but adding them is
		/// not; AddModule and AddBatchClass exist only on AcisSiteProfile.
		/// </summary>
		void RemoveModule( string strUnique);
		void RemoveBatchClass( int nBatchClassID);
		AcisProfileBatchClass GetBatchClass( int nBatchClassID);

		void			AddFeatureLicense( AcisProfileFeatureLicense oLicense);
		int				GetLicenseCount( int nLicenseID);
		void			RemoveFeatureLicense( AcisProfileFeatureLicense oLicense);
        
        bool ValidateBatchClass(int nOriginalBatchClassID);
        bool ValidateProfileProcess(string strUniqueID);
        bool IsBatchRoutingOverridden(int nOriginalBatchClassID);
		string			GetLicenseNameByID( int nLicenseID);
		void			AddVolumeLicenseLimit( AcisProfileVolLicenseLimit oLimit);
		void			RemoveVolumeLicenseLimit( AcisProfileVolLicenseLimit oLimit);
        void ClearVolumeLicenseLimits();
    }

    [Guid("A32F4F45-E3BC-42c6-9449-9C18D208924C")]
    [ComVisible(true)]
    [InterfaceType( ComInterfaceType.InterfaceIsDual ) ]
    public interface IAcisSiteProfile_v7
    {
        ACIProcessLocationEnum RescanLocation { get; set; }

        bool RetainImages { get; set; }

        AcisProfileModule GetModuleByID(string strUniqueID);
        ICollection GetOverriddenBatchRoutingProcesses(int nOriginalBatchClassID);
    }

    [Guid("0A25E254-D393-4744-88A2-A1363EC13EB5")]
    [ComVisible(true)]
    [InterfaceType( ComInterfaceType.InterfaceIsDual ) ]
    public interface IAcisSiteProfile_v8
    {
        /// <summary>
        /// Read-only, so through this interface the list changes only by the three methods below.
        /// </summary>
        ICollection SitePriorityList { get; }

        void AddSitePriority(int nPriority, Guid oSiteGUID);

        void DeleteSitePriority(Guid oSiteGUID);

        void ClearSitePriorityList();

    }
}
