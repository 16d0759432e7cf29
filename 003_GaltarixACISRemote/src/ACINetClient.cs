using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.Remote
{
	/// <summary>This remote site's connection to one central site.</summary>
	[Guid("5A4B3C2D-1E0F-4A9B-8C7D-6E5F4A3B2C1D"), ComVisible(true)]
	public interface IACINetClient
	{
		string URL { get; }
		string ACVersion { get; set; }
		Guid SiteGuid { get; }
		string SiteName { get; }
		bool Primary { get; }
		bool PingWebServer();
		bool HasFailed { get; }
		bool HasFailedAllRetries { get; }
		int LastHttpError { get; }
	}

	/// <summary>
	/// Talks to one central site with the remote site's identity and the central site's
	/// credentials. A failed ping marks the connection failed; after cm_nMaxRetries failed pings in
	/// a row it has failed all retries. A ping that answers clears both.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None), ComVisible(true)]
	public class ACINetClient : IACINetClient
	{
		/// <summary>The release of the distributed-capture protocol this client speaks.</summary>
		private const string cm_strACVersion = "10.0";
		private const int cm_nMaxRetries = 3;

		private readonly ACINetworkClient m_oNetworkClient = new ACINetworkClient();
		private readonly IAcisRCentralSite m_oSite;
		private int m_nFailedPings;

		public ACINetClient()
		{
			ACVersion = cm_strACVersion;
		}

		public ACINetClient(int nSiteID, string strSiteName, string strStationID, string strSiteGUID, int nBatchCatSchema, int nBatchSchemaVersion, IAcisRCentralSite oSite, Guid oPrimaryCentralSiteGUID)
			: this()
		{
			SiteID = nSiteID;
			LocalSiteName = strSiteName;
			StationID = strStationID;
			LocalSiteGUID = strSiteGUID;
			BatchCatSchemaVersion = nBatchCatSchema;
			BatchSchemaVersion = nBatchSchemaVersion;
			m_oSite = oSite;
			PrimaryCentralSiteGUID = oPrimaryCentralSiteGUID;
			m_oNetworkClient.UserAccountInfo(oSite.UserID, oSite.Password);
		}

		public string URL { get { return m_oSite != null ? m_oSite.SiteURL : string.Empty; } }
		public string ACVersion { get; set; }
		public Guid SiteGuid { get { return m_oSite != null ? m_oSite.SiteGuid : Guid.Empty; } }
		public string SiteName { get { return m_oSite != null ? m_oSite.SiteName : string.Empty; } }
		public bool Primary { get { return m_oSite != null && m_oSite.Primary; } }

		public int SiteID { get; private set; }
		public string LocalSiteName { get; private set; }
		public string StationID { get; private set; }
		public string LocalSiteGUID { get; private set; }
		public int BatchCatSchemaVersion { get; private set; }
		public int BatchSchemaVersion { get; private set; }
		public Guid PrimaryCentralSiteGUID { get; private set; }

		public bool HasFailed { get { return m_nFailedPings > 0; } }
		public bool HasFailedAllRetries { get { return m_nFailedPings >= cm_nMaxRetries; } }
		public int LastHttpError { get { return m_oNetworkClient.LastHttpError; } }

		/// <summary>Whether the central site's web service answers with these credentials.</summary>
		public bool PingWebServer()
		{
			bool bAnswered;
			try
			{
				bAnswered = m_oNetworkClient.ValidateURL(URL);
			}
			catch (Exception)
			{
				bAnswered = false;
			}
			m_nFailedPings = bAnswered ? 0 : m_nFailedPings + 1;
			return bAnswered;
		}
	}
}
