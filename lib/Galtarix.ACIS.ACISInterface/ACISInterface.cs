using System;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// Where a capture module runs for a site: at the remote site (on) or not there (off).
	/// </summary>
	public enum ACIProcessLocationEnum
	{
		ACI_PROC_LOCATION_OFF = 0,
		ACI_PROC_LOCATION_ON = 1
	}

	/// <summary>
	/// A site's identity as one site tells it to another.
	/// </summary>
	public interface IACIRemoteInfo
	{
		Guid SiteGuid { get; }
		string SiteGuidString { get; }
		string SiteName { get; }
		int SiteID { get; }
		string ACVersion { get; }
	}

	/// <summary>
	/// Named settings handed from the central site to a remote site (the ACIProp_* names).
	/// </summary>
	public interface IACIProperties
	{
		object this[string strName] { get; set; }
		string[] Names { get; }
	}

	public class ACIRemoteInfo : IACIRemoteInfo
	{
		public ACIRemoteInfo(Guid oSiteGuid, string strSiteName, int nSiteID, string strACVersion)
		{
			SiteGuid = oSiteGuid;
			SiteName = strSiteName;
			SiteID = nSiteID;
			ACVersion = strACVersion;
		}

		public Guid SiteGuid { get; private set; }
		public string SiteGuidString { get { return SiteGuid.ToString("B").ToUpper(); } }
		public string SiteName { get; private set; }
		public int SiteID { get; private set; }
		public string ACVersion { get; private set; }
	}

	public class ACIProperties : IACIProperties
	{
		private readonly System.Collections.Specialized.OrderedDictionary m_oValues = new System.Collections.Specialized.OrderedDictionary();

		public object this[string strName]
		{
			get { return m_oValues[strName]; }
			set { m_oValues[strName] = value; }
		}

		public string[] Names
		{
			get
			{
				string[] astrNames = new string[m_oValues.Count];
				m_oValues.Keys.CopyTo(astrNames, 0);
				return astrNames;
			}
		}
	}
}
