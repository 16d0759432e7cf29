/*
 * Declares three things: the contract for choosing among a remote site's central sites, the record
 * the remote site keeps for each central site, and the carrier a worker thread uses to hand back
 * its result. Besides the local site's identity, the controller exposes the primary, current, next
 * and authenticating clients, plus lookups by batch GUID, site GUID or URL. A central-site record
 * cannot change after it is constructed, because all of its setters are private.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

using Galtarix.ACIS.ACISInterface;

namespace Galtarix.ACIS.Remote
{
	/// <summary>
	/// A remote site's list of central sites and the choice of the one to talk to.
	/// </summary>
	[Guid("7C1E2B0A-3F4D-4E5A-9B6C-8D7E6F5A4B3C"), ComVisible(true)]
	public interface IACINetClientController
	{
		string SiteName { get; }
		string SiteGuid { get; }
		string StationID { get; }
		int SiteID { get; }
		int BatchCatSchemaVersion { get; }
		int BatchSchemaVersion { get; }

		string PrimaryURL { get; }
		bool CanUseAlternateSites { get; }
		IACINetClient PrimaryAciNetClient { get; }
		IACINetClient CurrentAciNetClient { get; }
		IACINetClient NextAciNetClient { get; }
		IACINetClient AuthAciNetClient { get; }

		void SetCentralSiteURL(string strUrl, string strUsername, string strPassword, string strSiteGuid);
		void SetCentralSiteInfo(string strUrl, string strUsername, string strPassword, IACIRemoteInfo oNewCentralSiteInfo);
		IACINetClient GetAciNetClientByBatchGUID(string strBatchGUID);
		IACINetClient GetAciNetClientBySiteGUID(string strSiteGUID);
		IACINetClient GetAciNetClientByURL(string strURL);
		ArrayList GetAciNetClients();
		/// <summary>
		/// nLastHttpError is passed by ref so that an implementation can return an HTTP status
		/// along with the yes-or-no answer.
		/// </summary>
		bool ValidateUrl(string strUrl, string strUserName, string strPassword, ref int nLastHttpError);
		IACIRemoteInfo GetCentralSiteInfo(string strUrl, string strUsername, string strPassword);
		void Init();
	}

	/// <summary>A central site as the remote site keeps it (a row of AcisRCentralSite).</summary>
	public interface IAcisRCentralSite
	{
		string SiteURL { get; }
		Guid SiteGuid { get; }
		string SiteName { get; }
		int Priority { get; }
		string UserID { get; }
		string Password { get; }
		bool Primary { get; }
	}

	public class AcisRCentralSite : IAcisRCentralSite
	{
		/// <summary>
		/// new Guid throws FormatException for text that is not a GUID and ArgumentNullException
		/// for null, so a bad site GUID fails here, at construction.
		/// </summary>
		public AcisRCentralSite(string strSiteURL, string strSiteGuid, string strSiteName, int nPriority, string strUserID, string strPassword, bool bPrimary)
		{
			SiteURL = strSiteURL;
			SiteGuid = new Guid(strSiteGuid);
			SiteName = strSiteName;
			Priority = nPriority;
			UserID = strUserID;
			Password = strPassword;
			Primary = bPrimary;
		}

		public string SiteURL { get; private set; }
		public Guid SiteGuid { get; private set; }
		public string SiteName { get; private set; }
		public int Priority { get; private set; }
		public string UserID { get; private set; }
		public string Password { get; private set; }
		public bool Primary { get; private set; }
	}

	/// <summary>What the worker thread that picks the next central site hands back.</summary>
	internal class ACINetClientParam
	{
		/// <summary>
		/// The worker fills these public fields. Clear resets both so the object can be reused for
		/// the next pick without a stale result or error.
		/// </summary>
		public IACINetClient Data;
		public Exception Exception;

		public void Clear()
		{
			Data = null;
			Exception = null;
		}
	}
}
