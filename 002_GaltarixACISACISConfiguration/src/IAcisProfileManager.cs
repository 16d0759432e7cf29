/*
 * COM dual interface of the manager for site profiles and remote sites. It looks them up by ID or
 * name; adds, updates and removes them; checks whether licenses suffice before profiles are
 * assigned to sites; and answers routing questions, such as which site should take a batch in a
 * queue. It also declares license queries, the process/location option, users with their modules
 * and batch classes, the central site, alternate sites, and Dispose.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using Galtarix.IKdoLib;

using Galtarix.ACIS.ACISInterface;


namespace Galtarix.ACIS.ACISConfiguration
{
    [Guid("F3492642-80B8-421e-A74B-A2C59C4A4A69")]
    [ComVisible(true)]
    [InterfaceType( ComInterfaceType.InterfaceIsDual ) ]
    [CLSCompliant( false )]
    public interface IAcisProfileManager
    {
		IAcisRemoteSiteInfo		GetACISRemoteSiteInfo( IACIRemoteInfo oInfo);
        
        /// <summary>
        /// Same lookup as the one-argument overload, plus a flag for a new site connection.
        /// </summary>
        IAcisRemoteSiteInfo GetACISRemoteSiteInfo( IACIRemoteInfo oInfo, bool bNewSiteConnect);
		
		/// <summary>
		/// nChallenge is passed by ref, so the implementation can return a value through it
		/// alongside the result string.
		/// </summary>
		string		            UseVolumeActivations( string strOldActivation, string strNewActivation, ref int nChallenge);
		
		void					ChangeNotified();
		bool DisabledResourceLookup { get; set; }
		void					InitAdminExtensions();
		void					Refresh();
		
		IAcisSiteProfile		GetProfileByID( string strProfileID);
		IAcisSiteProfile		GetProfileByName( string strProfileName);
		IAcisSiteProfile		GetSystemProfile( ProfileEnum eProfile);
		string[]				GetProfileNames();
        string[]                GetProfilesWithBatchRoutingsToSite(string strSiteGUID);
		/// <summary>
		/// AddProfile and UpdateProfile take the concrete AcisSiteProfile, not the interface, so
		/// another IAcisSiteProfile implementation has to be turned into one first, for instance
		/// through AcisSiteProfile's IAcisSiteProfile constructor.
		/// </summary>
		void					AddProfile( AcisSiteProfile oProfile);
		
        /// <summary>
        /// Updates the profile
        /// </summary>
        /// <param name="oProfile">Profile to update</param>
        /// <returns>True if the licence information changed</returns>
		bool					UpdateProfile( AcisSiteProfile oProfile, bool bLicenseChanged);
        /// <summary>
        /// Updates all the profiles
        /// </summary>
        /// <returns>True if the licence information changed</returns>
        bool                    UpdateAllProfiles(bool bLicenseChanged);
        
		ICollection				GetSites();
		ICollection				GetProfiles();
		void					RemoveSite( string strSiteGuid);
		void				    RemoveProfile( string strProfileName);
		
		ArrayList				GetAssignedSites( IAcisSiteProfile oProfile);
		int						CheckForSufficientLicensing( ArrayList oSiteArray, IAcisSiteProfile oNewProfile);
		int						CheckProfileForSufficientLicensing( IAcisSiteProfile oOldProfile, Hashtable oLicChangedHash, int nAssignedSiteCount);
		int						CheckForSufficientACISRemoteSiteLicensing( IAcisSiteProfile oCurrentProfile, int nAssignedSiteCount);
		void					AssignProfileToSites( IAcisSiteProfile oNewProfile, ArrayList oSiteArray);
		void					BroadcastChangeNotification();
		void					LoadLicenseFromServer();
		ICollection				GetAvailableFeatureLicenses();
		ICollection				GetAvailableVolumeLicenses();

        /* Process/Location option */
		void					SaveOption( AcisOption eOption);
		AcisOption				GetOption();
		ICollection				GetACModuleList();
		ICollection				GetACBatchClassList();
		ICollection				GetUsers();
		ICollection				GetACModulesByUser( int nProfilePrimaryKey);
		ICollection				GetACBatchClassesByUser( int nProfilePrimaryKey);


		void					DeleteUser( int nProfilePrimaryKey);

		int						GetLicenseRemainingCountByID ( int nLicenseID);
		string					GetSystemLicenseName( int nLicenseID);

		/// <summary>
		/// Each routing call receives the batch database as an argument.
		/// </summary>
		string					GetDefaultSiteForQueue( int nBatchID, int nQueueID, IKdoDatabase oBatchDatabase);
		string					SiteCanProcessBatch( string strSiteGUID, string strSiteName);
		void					RemoveSiteRouting( int nBatchID, IKdoDatabase oBatchDatabase, int nErr, string strLogMessage);
		bool					IsBatchRecalled( int nBatchID);
	
        IAcisRemoteSiteInfo     GetSiteByID(string strSiteGUID);
        IAcisRemoteSiteInfo     GetSiteByName(string strSiteName);

		/* Central site guid */
		string					GetCentralSiteGUID();
		string					GetCentralSiteName();
        ICentralSiteInfo        GetCentralSite();
        
        void                    LogDeletedLicenseLimits();

        bool ContainVolumeLicense(int nLicenseID);

		void					Dispose();

		bool IsEvaluationMode();

        /// <summary>
        /// Like UseVolumeActivations, this returns a string and passes a challenge value back by
        /// ref.
        /// </summary>
        string GetRemoteActivationCode(String strSiteGuid, ref int nChallenge);

        ICollection GetAlternateSites();
        /// <summary>
        /// Alternate sites are identified by Guid, and add and update take the same name and URL
        /// arguments.
        /// </summary>
        void AddAlternateSite(Guid oSiteGuid, String strSiteName, String strSiteURL);
        void UpdateAlternateSite(Guid oSiteGuid, String strSiteName, String strSiteURL);
        void RemoveAlternateSite(Guid oSiteGuid);
        bool HasEnterpriseLicense();
        void AddBatchClassToProfile(string strProfileName, int nBatchClassID);
        void RemoveBatchClassFromProfile(string strProfileName, int nBatchClassID);
    }
}
