// The product's database configuration: the settings of the ObroVia element of the site's
// ACConfig.xml, one child element per setting. Only the settings the conversion reads are
// served; the others throw NotSupportedException.
using System;
using Galtarix.ACConfiguration;
using Galtarix.IObroVia;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Xml;

namespace Galtarix.ObroVia
{
	/// <summary>
	/// Each readable setting goes back to the configuration file on every access and no value is
	/// cached, so a change to the file shows on the next read.
	/// </summary>
	public class DorvolinConfig : IDorvolinConfig
	{
		/// <summary>
		/// Name of the element under the document root that holds one child element per setting.
		/// </summary>
		private const string ACCONFIG_OBROVIA = "ObroVia";
		/// <summary>
		/// Compared without regard to case, so SQLServer and sqlserver both count.
		/// </summary>
		private const string DBMS_SQLSERVER = "SQLServer";
		private string m_strPassword;

		/// <summary>Decrypts the stored database passwords (none is read here).</summary>
		public string Password
		{
			// Write-only; the value is kept in m_strPassword.
			set { m_strPassword = value; }
		}

		/// <summary>The database system: SQLServer, Oracle, IbmDb2 or empty (the built-in one).</summary>
		public string DBMS
		{
			// Returns the trimmed text of the DBMS element, or an empty string when either it or
			// the ObroVia element is missing.
			get { return Setting("DBMS"); }
			// Setters throw, because this class reads the configuration and never writes it.
			set { throw Unsupported(); }
		}

		/// <summary>On: batches are stored in the database system; off (0 or missing): in Access files.</summary>
		public bool BatchStorageOption
		{
			// Empty or "0" means off, and any other text, such as "1", means on.
			get { string strValue = Setting("BatchStorageOption"); return strValue.Length > 0 && strValue != "0"; }
			set { throw Unsupported(); }
		}

		public bool IsDBMSSqlServer
		{
			// An empty or missing DBMS gives false.
			get { return string.Equals(DBMS, DBMS_SQLSERVER, StringComparison.OrdinalIgnoreCase); }
		}

		/// <summary>The text of the setting's element, or an empty string.</summary>
		private static string Setting(string strName)
		{
			// A new ACConfig is initialized from the server and local paths and read on each call.
			ACConfig oConfig = new ACConfig();
			oConfig.Initialize(AscentInfo.ServerPath, AscentInfo.LocalPath);
			DataElement oRoot = new DataElement();
			oRoot.SetXmlString(oConfig.Read());
			// A missing ObroVia element yields an empty string rather than an exception, and so
			// does a missing setting below it.
			DataElement oObroVia = oRoot.FindSingleChildElementByName(ACCONFIG_OBROVIA);
			if (oObroVia.IsNull()) return "";
			DataElement oSetting = oObroVia.FindSingleChildElementByName(strName);
			// Trim removes surrounding whitespace and line breaks, so a value written over several
			// lines inside the element still compares equal.
			return oSetting.IsNull() ? "" : oSetting.ElementText.Trim();
		}

		/// <summary>
		/// Returns the exception instead of throwing it, so each member throws it itself and the
		/// stack trace starts in the member that was called.
		/// </summary>
		private static NotSupportedException Unsupported()
		{
			// Every member uses the same message, so the trace, not the text, tells which one was
			// called.
			return new NotSupportedException("This database configuration setting is not served.");
		}

		/// <summary>
		/// Every interface member from here on is explicit, so it can be reached only through an
		/// IDorvolinConfig reference, and each getter, setter and method throws
		/// NotSupportedException.
		/// </summary>
		string IDorvolinConfig.DataArchitecture { get { throw Unsupported(); } set { throw Unsupported(); } }
		int IDorvolinConfig.CheckBatchDB { get { throw Unsupported(); } }
		int IDorvolinConfig.CleanOnAutorecover { get { throw Unsupported(); } }
		int IDorvolinConfig.CachePublishedBatchClass { get { throw Unsupported(); } }
		string IDorvolinConfig.SqlDatabase { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.SqlStandardInstance { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.SqlServerInstance { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.SqlEnterpriseInstance { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.SqlUserID { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.SqlPassword { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.SqlLocalDataDirectory { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.SqlPasswordError { get { throw Unsupported(); } }
		bool IDorvolinConfig.SqlAuthentication { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.SqlAuthenticationMode { get { throw Unsupported(); } }
		bool IDorvolinConfig.UseBatchCatMth { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.SqlServerBackupFile { get { throw Unsupported(); } set { throw Unsupported(); } }
		bool IDorvolinConfig.ThrowImmediatelyWhenCantRetry { get { throw Unsupported(); } set { throw Unsupported(); } }
		bool IDorvolinConfig.CacheMultipleStatements { get { throw Unsupported(); } set { throw Unsupported(); } }
		int IDorvolinConfig.CommandTimeout { get { throw Unsupported(); } set { throw Unsupported(); } }
		bool IDorvolinConfig.DeleteDBs { get { throw Unsupported(); } }
		bool IDorvolinConfig.CompactDatabase { get { throw Unsupported(); } }
		bool IDorvolinConfig.AllowMultiAdmin { get { throw Unsupported(); } }
		bool IDorvolinConfig.IsCreatedDatabase { get { throw Unsupported(); } set { throw Unsupported(); } }
		bool IDorvolinConfig.IsAscentCaptureInstance { get { throw Unsupported(); } }
		/// <summary>
		/// IsDBMSOracle and IsDBMSIbmDb2 throw, while IsDBMSSqlServer above answers from the DBMS
		/// setting.
		/// </summary>
		bool IDorvolinConfig.IsDBMSOracle { get { throw Unsupported(); } }
		bool IDorvolinConfig.IsDBMSIbmDb2 { get { throw Unsupported(); } }
		string IDorvolinConfig.DatabaseServer { get { throw Unsupported(); } }
		bool IDorvolinConfig.IsDatabaseInstalled { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.DatabaseName { get { throw Unsupported(); } }
		string IDorvolinConfig.UserID { get { throw Unsupported(); } }
		string IDorvolinConfig.UserPassword { get { throw Unsupported(); } }
		bool IDorvolinConfig.IsModuleTest { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.Db2Server { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.Db2Database { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.Db2UserID { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.Db2Password { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.Db2Alias { get { throw Unsupported(); } }
		bool IDorvolinConfig.HasDb2Assembly { get { throw Unsupported(); } }
		string IDorvolinConfig.OracleServiceName { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.OracleUserID { get { throw Unsupported(); } set { throw Unsupported(); } }
		string IDorvolinConfig.OraclePassword { get { throw Unsupported(); } set { throw Unsupported(); } }
		bool IDorvolinConfig.HasOracleAssembly { get { throw Unsupported(); } }
		bool IDorvolinConfig.DebugBackgroundThread { get { throw Unsupported(); } }
		/// <summary>
		/// The methods that would switch the database system or edit the file throw as well, so the
		/// configuration cannot be changed through this class.
		/// </summary>
		void IDorvolinConfig.SetAcSystemInstance() { throw Unsupported(); }
		void IDorvolinConfig.SetDbmsSqlServer(string strServer, string strDatabase, bool bSqlAuthentication, string strUserID, string strPassword) { throw Unsupported(); }
		IDorvolinConfig IDorvolinConfig.CreateTempFile(string strPath) { throw Unsupported(); }
		void IDorvolinConfig.SetDbmsIbmDb2(string strServer, string strDatabase, string strUserID, string strPassword) { throw Unsupported(); }
		void IDorvolinConfig.SetDbmsOracle(string strServiceName, string strUserID, string strPassword) { throw Unsupported(); }
		void IDorvolinConfig.ModifyRoot(string elementName, string elementValue) { throw Unsupported(); }
	}
}
