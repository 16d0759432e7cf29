/*
 * Appends error entries as comma-separated lines to a monthly text file in a Logs folder under the
 * server path. SetAppInfo replaces the application name and version written into later entries.
 * Before it is called, the name is the app domain's friendly name and the version is empty.
 */
using System;
using System.IO;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.RENLETEC.Log
{
	public interface ICaptureLog
	{
		void SetAppInfo(string strAppName, string strAppVersion);
		void LogError(string strSource, int nLine, int nPackage, int nError1, int nError2, int nError3,
			string strMessage1, string strMessage2, string strMessage3);
	}

	/// <summary>
	/// Appends error entries to the site's log, &lt;ServerPath&gt;\Logs\ERR_yyMM.TXT (one file a
	/// month). A log that cannot be written is skipped.
	/// </summary>
	public class CaptureLog : ICaptureLog
	{
		private string m_strAppName = AppDomain.CurrentDomain.FriendlyName;
		private string m_strAppVersion = string.Empty;

		public void SetAppInfo(string strAppName, string strAppVersion)
		{
			m_strAppName = strAppName;
			m_strAppVersion = strAppVersion;
		}

		public void LogError(string strSource, int nLine, int nPackage, int nError1, int nError2, int nError3,
			string strMessage1, string strMessage2, string strMessage3)
		{
			try
			{
				string strLogDir = Path.Combine(AscentInfo.ServerPath, "Logs");
				// CreateDirectory does nothing when the folder already exists, so each call can
				// make sure it is there before appending.
				Directory.CreateDirectory(strLogDir);
				string strLogFile = Path.Combine(strLogDir, "ERR_" + DateTime.Now.ToString("yyMM") + ".TXT");
				// Fields are joined as they are, so the line holds thirteen fields in this fixed
				// order.
				string strEntry = string.Join(", ", new string[] {
					DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), AscentInfo.StationID,
					m_strAppName, m_strAppVersion, strSource, nLine.ToString(), nPackage.ToString(),
					nError1.ToString(), nError2.ToString(), nError3.ToString(),
					strMessage1, strMessage2, strMessage3 });
				File.AppendAllText(strLogFile, strEntry + Environment.NewLine);
			}
			catch (Exception)
			{
			}
		}
	}
}
