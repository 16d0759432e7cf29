using System;
using System.IO;
using Galtarix.ACIS.ACISConfiguration;

namespace Galtarix.ACIClient
{
	/// <summary>What the credentials dialog ended with; RETRY asks the caller to show it again.</summary>
	public enum AuthDialogResult
	{
		AuthenticationDialogOK = 0,
		AuthenticationDialogCancelled = 1,
		AuthenticationDialogFailed = 2,
		RETRY = 3
	}

	public enum dorvolinLastConnectStatus
	{
		dorvolinLastConnectNever = 0,
		dorvolinLastConnectSuccess = 1,
		dorvolinLastConnectFail = 2,
		dorvolinLastConnectWarning = 3
	}

	/// <summary>The remote site's profile polling schedule (seconds), as the central site gave it.</summary>
	public class clsPollingSettings : AcisPolling
	{
	}

	/// <summary>The agent's log: one line per entry (time, code, text) in RSALog.txt of LogFilePath.</summary>
	public class Logger
	{
		public const string LogFileName = "RSALog.txt";
		private static readonly object s_oLock = new object();

		public string LogFilePath { get; set; }

		public string LogFile
		{
			get { return Path.Combine(LogFilePath, LogFileName); }
		}

		public void UserLogWriteString(int nCode, string strMessage)
		{
			lock (s_oLock)
			{
				Directory.CreateDirectory(LogFilePath);
				File.AppendAllText(LogFile, string.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2}{3}", DateTime.Now, nCode, strMessage, Environment.NewLine));
			}
		}

		/// <summary>The last nLines lines of the log, oldest first.</summary>
		public string ReadLastLines(int nLines)
		{
			lock (s_oLock)
			{
				if (!File.Exists(LogFile))
				{
					return string.Empty;
				}
				string[] astrLines = File.ReadAllLines(LogFile);
				int nFirst = Math.Max(0, astrLines.Length - nLines);
				return string.Join(Environment.NewLine, astrLines, nFirst, astrLines.Length - nFirst);
			}
		}
	}
}
