using System;
using System.IO;
using System.Net;
using System.Text;
using System.Xml;

using Galtarix.ACIS.ACISInterface;

namespace Galtarix.ACIS.Remote
{
	/// <summary>
	/// HTTP client of a central site's web service: "ping" answers when the service runs and takes
	/// the credentials, "siteinfo" tells the central site's identity. Credentials go as basic
	/// authentication; the service answers 401 to wrong ones.
	/// </summary>
	public class ACINetworkClient
	{
		private const int cm_nTimeoutMilliseconds = 10000;

		private string m_strUserName = string.Empty;
		private string m_strPassword = string.Empty;

		/// <summary>Set when the remote site keeps no central-site credentials (its clients then send none).</summary>
		public static bool ACINCDontStoreCredentials { get; set; }

		/// <summary>The HTTP status of the last request that failed, 0 when it answered or no server did.</summary>
		public int LastHttpError { get; private set; }

		public void UserAccountInfo(string strUserName, string strPassword)
		{
			m_strUserName = strUserName ?? string.Empty;
			m_strPassword = strPassword ?? string.Empty;
		}

		public bool ValidateURL(string strUrl)
		{
			try
			{
				Get(strUrl, "ping");
				return true;
			}
			catch (WebException)
			{
				return false;
			}
		}

		public IACIRemoteInfo GetCentralSiteInfo(string strUrl)
		{
			XmlDocument oDocument = new XmlDocument();
			oDocument.LoadXml(Get(strUrl, "siteinfo"));
			XmlElement oSite = oDocument.DocumentElement;
			return new ACIRemoteInfo(new Guid(oSite.GetAttribute("SiteGuid")), oSite.GetAttribute("SiteName"),
				int.Parse(oSite.GetAttribute("SiteID")), oSite.GetAttribute("ACVersion"));
		}

		/// <summary>GETs an operation of the service at strUrl and returns the answer's text.</summary>
		public string Get(string strUrl, string strOperation)
		{
			LastHttpError = 0;
			HttpWebRequest oRequest = (HttpWebRequest)WebRequest.Create(new Uri(new Uri(strUrl.EndsWith("/") ? strUrl : strUrl + "/"), strOperation));
			oRequest.Timeout = cm_nTimeoutMilliseconds;
			if (m_strUserName.Length > 0)
			{
				oRequest.Headers[HttpRequestHeader.Authorization] = "Basic "
					+ Convert.ToBase64String(Encoding.UTF8.GetBytes(m_strUserName + ":" + m_strPassword));
			}
			try
			{
				using (HttpWebResponse oResponse = (HttpWebResponse)oRequest.GetResponse())
				using (StreamReader oReader = new StreamReader(oResponse.GetResponseStream(), Encoding.UTF8))
				{
					return oReader.ReadToEnd();
				}
			}
			catch (WebException oException)
			{
				HttpWebResponse oResponse = oException.Response as HttpWebResponse;
				if (oResponse != null)
				{
					LastHttpError = (int)oResponse.StatusCode;
					oResponse.Close();
				}
				throw;
			}
		}
	}
}
