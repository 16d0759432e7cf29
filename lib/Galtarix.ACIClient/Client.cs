using System;
using System.Collections.Generic;
using System.Net;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml;

using Galtarix.ACIS.Remote;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.ACLicClnt;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.ACIClient
{
	public delegate void StatusEventHandler(ref string strMessage);
	public delegate void LogUpdatedEventHandler();

	/// <summary>
	/// A remote site's synchronization with its central site: uploads the batches that wait at this
	/// site, downloads the batches and batch classes the central site holds for it, takes the admin
	/// data (revision and the profile's polling schedule) and reports the volume. The central site
	/// is the controller's (part 003) current one; when it cannot be reached the controller picks
	/// the next that answers. Each step is one request of the central site's web service.
	/// Wrong credentials give InvalidOperationException, no configured central site a COMException
	/// 0x800A132F.
	/// </summary>
	public class Client : IDisposable
	{
		public const int ServerNotSetError = unchecked((int)0x800A132F);
		private const string cm_strActivatePassword = "<ACTIVATE_PASSWORD>";

		public event StatusEventHandler Status;
		public event LogUpdatedEventHandler LogUpdated;

		private readonly Logger m_oLog = new Logger();
		private ACINetClientController m_oController;
		private IACINetClient m_oCentralSite;
		private readonly ACINetworkClient m_oNetwork = new ACINetworkClient();
		private KdoDatabase m_oDatabase;
		private int m_nLastHttpError;

		public Client()
		{
			m_oLog.LogFilePath = System.IO.Path.Combine(AscentInfo.LocalPath, "Logs");
		}

		/// <summary>Set by the agent to stop a transfer between two batches.</summary>
		public bool InterruptSynchronization { get; set; }

		public bool IsLastHTTPErrorUnauthorized
		{
			get { return m_nLastHttpError == 401; }
		}

		/// <summary>Starts a session: reads the central sites and picks the one that answers.</summary>
		public void SynchronizeStart()
		{
			InterruptSynchronization = false;
			if (m_oController != null)
			{
				m_oController.Dispose();
			}
			m_oController = new ACINetClientController();
			m_oController.Init();
			if (m_oController.GetAciNetClients().Count == 0)
			{
				m_oCentralSite = null;
				throw new COMException(Resources.NoCentralSite, ServerNotSetError);
			}
			UseCentralSite(m_oController.CurrentAciNetClient);
		}

		/// <summary>Talks to oCentralSite from now on, with the credentials this site keeps for it.</summary>
		private void UseCentralSite(IACINetClient oCentralSite)
		{
			m_oCentralSite = oCentralSite;
			KdoRecordset oRs = Open("procRsaCentralSite", "strSiteGUID", m_oCentralSite.SiteGuid.ToString("B"));
			m_oNetwork.UserAccountInfo(oRs.EOF ? "" : oRs.get_FieldValueString("UserID"), oRs.EOF ? "" : oRs.get_FieldValueString("Password"));
			oRs.Close();
		}

		public bool SendBatch(int lBatchID, bool bDialogsVisible)
		{
			Started();
			KdoRecordset oRs = Open("procRsaBatch", "nBatchID", lBatchID);
			try
			{
				if (oRs.EOF)
				{
					throw new ArgumentException(string.Format(Resources.NoBatch, lBatchID));
				}
				Upload(lBatchID, oRs.get_FieldValueString("Name"), oRs.get_FieldValueLong("BatchClassID"));
			}
			finally
			{
				oRs.Close();
			}
			return CheckStatus(lBatchID) == 0;
		}

		/// <summary>0 when the central site holds the batch (0: every batch sent from here), else 1.</summary>
		public int CheckStatus(int lBatchID)
		{
			Started();
			int nStatus = 0;
			KdoRecordset oRs = Open("procRsaSentBatches", "nBatchID", lBatchID);
			while (!oRs.EOF)
			{
				if (Ask("status", "batch", oRs.get_FieldValueString("Value")) != "0")
				{
					nStatus = 1;
				}
				oRs.MoveNext();
			}
			oRs.Close();
			return nStatus;
		}

		public string ReadStatus(int nLines)
		{
			return m_oLog.ReadLastLines(nLines);
		}

		public void LogMessage(int lNum, string strMsg)
		{
			m_oLog.UserLogWriteString(lNum, strMsg);
			if (LogUpdated != null)
			{
				LogUpdated();
			}
		}

		/// <summary>The profile's schedule as the last admin synchronization stored it.</summary>
		public clsPollingSettings GetPollingSettings()
		{
			clsPollingSettings oSettings = new clsPollingSettings();
			string strValue = GetProperty("RSAPollingStart");
			if (strValue != null)
			{
				oSettings.RSAPollingStart = DateTime.Parse(strValue, System.Globalization.CultureInfo.InvariantCulture);
			}
			oSettings.RSAPollingInterval = GetIntProperty("RSAPollingInterval", oSettings.RSAPollingInterval);
			oSettings.RSARetryInterval = GetIntProperty("RSARetryInterval", oSettings.RSARetryInterval);
			oSettings.RSARetryUpto = GetIntProperty("RSARetryUpto", oSettings.RSARetryUpto);
			oSettings.RSAStatusPollingInterval = GetIntProperty("RSAStatusPollingInterval", oSettings.RSAStatusPollingInterval);
			oSettings.InteractivePollingInterval = GetIntProperty("InteractivePollingInterval", oSettings.InteractivePollingInterval);
			return oSettings;
		}

		/// <summary>Uploads every batch that waits at this site; True when none is left.</summary>
		public bool SendBatches(bool bDialogsVisible)
		{
			Started();
			List<object[]> oBatches = new List<object[]>();
			KdoRecordset oRs = Open("procRsaBatchesToSend");
			while (!oRs.EOF)
			{
				oBatches.Add(new object[] { oRs.get_FieldValueLong("BatchID"), oRs.get_FieldValueString("Name"), oRs.get_FieldValueLong("BatchClassID") });
				oRs.MoveNext();
			}
			oRs.Close();
			foreach (object[] aoBatch in oBatches)
			{
				if (InterruptSynchronization)
				{
					return false;
				}
				Upload((int)aoBatch[0], (string)aoBatch[1], (int)aoBatch[2]);
			}
			return true;
		}

		/// <summary>Takes the central site's batch classes; 0 when all are in (a failure throws).</summary>
		public int GetClasses()
		{
			Started();
			OnStatus(Resources.GettingClasses);
			int nCount = 0;
			foreach (XmlElement oClass in AskXml("classes").SelectNodes("BatchClass"))
			{
				Execute("procRsaSaveBatchClass", "nBatchClassID", int.Parse(oClass.GetAttribute("ID")), "strName", oClass.GetAttribute("Name"));
				nCount++;
			}
			LogMessage(0, string.Format(Resources.ClassesReceived, nCount, m_oCentralSite.SiteName));
			return 0;
		}

		/// <summary>Takes the batches the central site holds for this site; True when all are in.</summary>
		public bool GetBatches()
		{
			Started();
			OnStatus(Resources.DownloadingBatches);
			int nCount = 0;
			foreach (XmlElement oBatch in AskXml("batches").SelectNodes("Batch"))
			{
				if (InterruptSynchronization)
				{
					return false;
				}
				Execute("procRsaSaveDownloadedBatch", "strName", oBatch.GetAttribute("Name"),
					"nBatchClassID", int.Parse(oBatch.GetAttribute("BatchClassID")), "nCentralSiteID", int.Parse(oBatch.GetAttribute("SiteID")),
					"strBatchGUID", oBatch.GetAttribute("BatchGUID"));
				Ask("downloaded", "batch", oBatch.GetAttribute("BatchGUID"));
				nCount++;
			}
			LogMessage(0, string.Format(Resources.BatchesReceived, nCount, m_oCentralSite.SiteName));
			return true;
		}

		/// <summary>Reports the batches this site has sent since the last report.</summary>
		public void SynchronizeVolume()
		{
			Started();
			int nSent = GetIntProperty("VolumeSent", 0);
			int nReported = GetIntProperty("VolumeReported", 0);
			Ask("volume", "count", (nSent - nReported).ToString());
			SetProperty("VolumeReported", nSent.ToString());
			LogMessage(0, string.Format(Resources.VolumeReported, nSent - nReported));
		}

		/// <summary>Takes the admin data when the central site's revision differs from the one held here.</summary>
		public void SynchronizeAdminIfNeeded(bool bForce)
		{
			Started();
			XmlElement oAdmin = AskXml("admin");
			string strRevision = oAdmin.GetAttribute("Revision");
			if (strRevision == GetProperty("ACISAdminRevision"))
			{
				return;
			}
			foreach (string strName in new string[] { "RSAPollingStart", "RSAPollingInterval", "RSARetryInterval", "RSARetryUpto", "RSAStatusPollingInterval", "InteractivePollingInterval" })
			{
				if (oAdmin.HasAttribute(strName))
				{
					SetProperty(strName, oAdmin.GetAttribute(strName));
				}
			}
			SetProperty("ACISAdminRevision", strRevision);
			LogMessage(0, string.Format(Resources.AdminSynchronized, strRevision));
		}

		/// <summary>Makes the central site that is configured as primary the current one again.</summary>
		public void ChangeToNewPrimarySite()
		{
			if (m_oController == null || m_oCentralSite == null)
			{
				return;
			}
			IACINetClient oPrimary = m_oController.PrimaryAciNetClient;
			if (oPrimary != null && oPrimary.SiteGuid != m_oCentralSite.SiteGuid && oPrimary.PingWebServer())
			{
				SynchronizeStart();
			}
		}

		public bool CheckFeatureLicense(int lLicType)
		{
			using (LicClientConnection oLicClient = new LicClientConnection())
			{
				try
				{
					int nCount = 0;
					oLicClient.Init(AscentInfo.StationID);
					oLicClient.CheckFeatureLicense(lLicType, ref nCount);
					return nCount > 0;
				}
				catch (LicClientException)
				{
					return false;
				}
			}
		}

		/// <summary>
		/// Asks for the central site's user and password; OK when the central site takes them (then
		/// they are kept for the site), Failed when it refuses them.
		/// </summary>
		public AuthDialogResult ShowCredentialsDialog(int nHwndParent, string strUrl)
		{
			if (m_oCentralSite == null)
			{
				SynchronizeStart();
			}
			using (CredentialsForm oForm = new CredentialsForm(m_oCentralSite.SiteName))
			{
				if (oForm.ShowDialog() != DialogResult.OK)
				{
					return AuthDialogResult.AuthenticationDialogCancelled;
				}
				int nHttpError = 0;
				if (!ACINetClientController.ValidateUrl(m_oCentralSite.URL, oForm.UserName, oForm.Password, ref nHttpError))
				{
					return AuthDialogResult.AuthenticationDialogFailed;
				}
				m_oController.SetCentralSiteInfo(m_oCentralSite.URL, oForm.UserName, oForm.Password,
					ACINetClientController.GetCentralSiteInfo(m_oCentralSite.URL, oForm.UserName, oForm.Password));
				m_oNetwork.UserAccountInfo(oForm.UserName, oForm.Password);
				return AuthDialogResult.AuthenticationDialogOK;
			}
		}

		public void Dispose()
		{
			if (m_oController != null)
			{
				m_oController.Dispose();
				m_oController = null;
			}
			if (m_oDatabase != null)
			{
				m_oDatabase.Close();
				m_oDatabase = null;
			}
		}

		private void Upload(int nBatchID, string strName, int nBatchClassID)
		{
			OnStatus(string.Format(Resources.SendingBatch, strName));
			string strBatchGUID = Guid.NewGuid().ToString("B").ToUpper();
			XmlElement oAnswer = AskXml("upload", "batch", strBatchGUID, "name", strName, "class", nBatchClassID.ToString());
			Execute("procRsaBatchSent", "nBatchID", nBatchID, "strBatchGUID", strBatchGUID,
				"strSiteGUID", m_oCentralSite.SiteGuid.ToString("B"), "nCentralSiteID", int.Parse(oAnswer.GetAttribute("SiteID")));
			SetProperty("VolumeSent", (GetIntProperty("VolumeSent", 0) + 1).ToString());
			LogMessage(0, string.Format(Resources.BatchSent, strName, m_oCentralSite.SiteName));
		}

		private void Started()
		{
			if (m_oCentralSite == null)
			{
				SynchronizeStart();
			}
		}

		private void OnStatus(string strMessage)
		{
			if (Status != null)
			{
				Status(ref strMessage);
			}
		}

		/// <summary>One request of the central site's service, as this site (its GUID goes along).</summary>
		private string Ask(string strOperation, params string[] astrArgs)
		{
			string strQuery = strOperation + "?site=" + Uri.EscapeDataString(SiteGuid);
			for (int i = 0; i + 1 < astrArgs.Length; i += 2)
			{
				strQuery += "&" + astrArgs[i] + "=" + Uri.EscapeDataString(astrArgs[i + 1]);
			}
			try
			{
				m_nLastHttpError = 0;
				return m_oNetwork.Get(m_oCentralSite.URL, strQuery);
			}
			catch (WebException oException)
			{
				m_nLastHttpError = m_oNetwork.LastHttpError;
				if (m_nLastHttpError == 401)
				{
					throw new InvalidOperationException(oException.Message, oException);
				}
				if (oException.Status != WebExceptionStatus.ConnectFailure)
				{
					throw;
				}
			}
			UseCentralSite(m_oController.NextAciNetClient);
			return m_oNetwork.Get(m_oCentralSite.URL, strQuery);
		}

		private XmlElement AskXml(string strOperation, params string[] astrArgs)
		{
			XmlDocument oDocument = new XmlDocument();
			oDocument.LoadXml(Ask(strOperation, astrArgs));
			return oDocument.DocumentElement;
		}

		private string SiteGuid
		{
			get
			{
				KdoRecordset oRs = Open("procGetSiteInfo");
				string strGuid = oRs.get_FieldValueString("SiteGuid");
				oRs.Close();
				return strGuid;
			}
		}

		private KdoDatabase Database
		{
			get
			{
				if (m_oDatabase == null)
				{
					m_oDatabase = new KdoDatabaseClass();
					m_oDatabase.ActivatePassword = cm_strActivatePassword;
				}
				if (!m_oDatabase.IsOpen)
				{
					m_oDatabase.Open();
				}
				return m_oDatabase;
			}
		}

		private KdoCommand Command(string strProcedure, object[] aoArgs)
		{
			KdoCommand oCmd = Database.GetNewCommand(strProcedure, CommandType.cmdText);
			for (int i = 0; i + 1 < aoArgs.Length; i += 2)
			{
				oCmd.AddParameter((string)aoArgs[i], aoArgs[i + 1], 0);
			}
			return oCmd;
		}

		private KdoRecordset Open(string strProcedure, params object[] aoArgs)
		{
			return Command(strProcedure, aoArgs).OpenRecordset();
		}

		private void Execute(string strProcedure, params object[] aoArgs)
		{
			Command(strProcedure, aoArgs).Execute(false);
		}

		private string GetProperty(string strName)
		{
			KdoRecordset oRs = Open("procGetAcisRProperty", "strName", strName);
			string strValue = oRs.EOF ? null : oRs.get_FieldValueString("Value");
			oRs.Close();
			return strValue;
		}

		private int GetIntProperty(string strName, int nDefault)
		{
			string strValue = GetProperty(strName);
			return strValue == null ? nDefault : int.Parse(strValue);
		}

		private void SetProperty(string strName, string strValue)
		{
			Execute("procRsaSetProperty", "strName", strName, "strValue", strValue);
		}
	}
}
