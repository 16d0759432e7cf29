// Stand-in for the licence client ACLicClnt: a module's connection to the licence server.
// This licence server holds no licence: every licence asked for (a module's own licence by
// name, a feature, a remote site's features or activations) is refused with a
// LicClientException; it lists no licences and has no activations, so queries find nothing.
using System;
using Galtarix.RENLETEC.Error;

namespace Galtarix.RENLETEC.ACLicClnt
{
	/// <summary>A refusal of the licence server.</summary>
	public class LicClientException : DorvolinException
	{
		/// <summary>The licence server's "no licence" error.</summary>
		public const int NoLicense = 8010;
		/// <summary>The licence asked for is not known to the licence server.</summary>
		public const int UnknownLicense = 8011;
		/// <summary>The connection is not initialised.</summary>
		public const int NotConnected = 8012;

		public LicClientException(int nError, string strText)
			: base("ACLicClnt", nError, strText)
		{
		}
	}

	/// <summary>A licence as the licence server describes it.</summary>
	public class LicClientInfo
	{
		public int ID { get; set; }
		public string Name { get; set; } = string.Empty;
		public int FeatureCountMax { get; set; }
		public int FeatureCountCurrent { get; set; }
		public int PeriodicVolumeTime { get; set; }
		public int PeriodicVolumeMax { get; set; }
		public int PeriodicVolumeCurrent { get; set; }
		public int AbsoluteVolumeMax { get; set; }
		public int AbsoluteVolumeCurrent { get; set; }

		public bool IsFeatureLicense()
		{
			return FeatureCountMax > 0;
		}

		public bool IsVolumeLicense()
		{
			return PeriodicVolumeMax > 0 || AbsoluteVolumeMax > 0;
		}
	}

	/// <summary>A module's connection to the licence server.</summary>
	public class LicClientConnection : IDisposable
	{
		// The licence server's boot, the same for every connection of this process.
		private static readonly Guid s_oServerBootGuid = Guid.NewGuid();

		private string m_strName;

		/// <summary>The instance of the module on this station.</summary>
		public int InstanceID { get; set; } = 1;

		/// <summary>Connects as the named module.</summary>
		public void Init(string strName)
		{
			m_strName = strName;
		}

		/// <summary>Connects as the named module and asks for the module's own licence: refused.</summary>
		public void InitWithName(string strName)
		{
			Init(strName);
			throw Refuse(string.Format("The licence server holds no licence for {0} (instance {1}).", strName, InstanceID));
		}

		public void CheckFeatureLicense(int nLicenseID, ref int nCount)
		{
			Connected();
			nCount = 0;
			throw RefuseFeature(nLicenseID);
		}

		public void RequestFeatureLicense(int nLicenseID, int nCount)
		{
			Connected();
			throw RefuseFeature(nLicenseID);
		}

		public bool IsEvaluationMode()
		{
			Connected();
			return false;
		}

		public int GetLicenseCount()
		{
			Connected();
			return 0;
		}

		public LicClientInfo GetLicenseInfoFromIndex(int nIndex)
		{
			Connected();
			throw new LicClientException(LicClientException.UnknownLicense, string.Format("There is no licence at index {0}.", nIndex));
		}

		public LicClientInfo GetLicenseInfoFromID(int nLicenseID)
		{
			Connected();
			throw Unknown(nLicenseID);
		}

		public string GetSystemLicenseName(int nLicenseID)
		{
			Connected();
			throw Unknown(nLicenseID);
		}

		public string ServerBootGuid
		{
			get
			{
				Connected();
				return s_oServerBootGuid.ToString("B");
			}
		}

		/// <summary>The checksum of the activations applied: none.</summary>
		public int GetActivationChecksum()
		{
			Connected();
			return 0;
		}

		/// <summary>A warning of licences that expire soon: none is held.</summary>
		public string GetExpireSoonWarning()
		{
			Connected();
			return string.Empty;
		}

		public string UseVolumeActivations(string strOldActivation, string strNewActivation, ref int nChallenge)
		{
			Connected();
			throw Refuse("The licence server holds no volume licence to activate.");
		}

		public int GetRemoteClientVersion(string strRemoteSiteGuid, string strCentralSiteGuid)
		{
			Connected();
			throw RefuseSite(strRemoteSiteGuid);
		}

		public string GetRemoteActivationCode(string strRemoteSiteGuid, string strCentralSiteGuid, ref int nChallenge)
		{
			Connected();
			throw RefuseSite(strRemoteSiteGuid);
		}

		public void RemoteCheckOutFeature(string strRemoteSiteGuid, string strCentralSiteGuid, int nLicenseID, int nCount, ref int nChallenge)
		{
			Connected();
			throw RefuseFeature(nLicenseID);
		}

		public void RemoteCheckInFeatures(string strRemoteSiteGuid, string strCentralSiteGuid)
		{
			Connected();
			throw RefuseSite(strRemoteSiteGuid);
		}

		public void SetAllRemoteSitesFeatures(string strCentralSiteGuid, string strLicenses, ref string strFirstFailedRemoteSiteGuid, ref int nAssignVolumesToFailedRemoteSite)
		{
			Connected();
			throw Refuse("The licence server holds no licence to assign to remote sites.");
		}

		public void SetVolumeLimits(string strCentralSiteGuid, string strRemoteSiteGuid, string strVolumeLimits)
		{
			Connected();
			throw RefuseSite(strRemoteSiteGuid);
		}

		/// <summary>Disconnects.</summary>
		public void ClientDispose()
		{
			m_strName = null;
		}

		public void Dispose()
		{
			ClientDispose();
		}

		private void Connected()
		{
			if (m_strName == null)
			{
				throw new LicClientException(LicClientException.NotConnected, "The licence client is not connected to the licence server.");
			}
		}

		private static LicClientException Refuse(string strText)
		{
			return new LicClientException(LicClientException.NoLicense, strText);
		}

		private static LicClientException RefuseFeature(int nLicenseID)
		{
			return Refuse(string.Format("The licence server holds no licence for feature {0}.", nLicenseID));
		}

		private static LicClientException RefuseSite(string strRemoteSiteGuid)
		{
			return Refuse(string.Format("The licence server holds no licence for remote site {0}.", strRemoteSiteGuid));
		}

		private static LicClientException Unknown(int nLicenseID)
		{
			return new LicClientException(LicClientException.UnknownLicense, string.Format("The licence server knows no licence {0}.", nLicenseID));
		}
	}
}
