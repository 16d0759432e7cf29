/*
 * COM dual interface describing one remote site: its identity, the profile assigned to it, version
 * and revision numbers, and upload and download times.
 */
using System;

using System.Collections;
using System.Runtime.InteropServices;

using Galtarix.ACIS.ACISInterface;

namespace Galtarix.ACIS.ACISConfiguration
{
    [Guid("6B9C52D3-0EBC-4775-9E67-BEA4F363C145")]
    [ComVisible(true)]
    [InterfaceType( ComInterfaceType.InterfaceIsDual ) ]
	public interface IAcisRemoteSiteInfo
	{
        int DatabaseVersion { get; }
		string		SiteGUID { get; set; }
		string		SiteName { get; set; }
		int			SiteID { get; set; }

        string      ProfileID { get; }
        IAcisSiteProfile Profile { get; set; }
        string      ProfileName { get; }
		int			Revision { get; }
		
		string			ACVersion { get; set; }
		DateTime		LastUpload { get; set; }
		DateTime		LastDownloadStart { get; set; }
		DateTime		LastDownloadComplete { get; set; }
		int				LastACISAdminRevision { get; set; }
		int				BatchCatalogRevision { get; set; }
		int				LicenseVersion { get; set; }

		
		int				GetAdminVersion();
		IACIProperties GetPollingSettings();
		bool			NeedAcisSiteActivation( int nAdminVersion);
		/// <summary>
		/// These checks have the same names and arguments as the ones on IAcisSiteProfile.
		/// </summary>
		bool			ValidateBatchClass( int nOriginalBatchClassID);
    
        bool ValidateProfileProcess(string strUniqueID);        
        bool IsBatchRoutingOverridden(int nOriginalBatchClassID);

        /// <summary>
        /// Read-only and of the same name and type as IAcisSiteProfile_v8.SitePriorityList.
        /// </summary>
        ICollection SitePriorityList { get; }
        bool HasLicensesAssigned { get; }

	}
}
