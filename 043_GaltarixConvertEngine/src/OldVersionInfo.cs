/*
 * Opens the capture database left by an earlier installation and records which product version it
 * came from. OpenDatabase runs the steps in order: create the database object, read the previous
 * version from the configuration XML, open either the old batch catalog (7 and 7.5) or the admin
 * connection (8 onward), read the schema version, then derive the backup folder. Version,
 * SchemaVersion and Folder are filled by that sequence. If any step throws, the database object is
 * released and the exception propagates.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Galtarix.IObroVia;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.Configuration;
using Galtarix.ACConfiguration;
using Galtarix.RENLETEC.Xml;
using System.IO;
using Galtarix.ObroVia;

namespace Galtarix.ConvertEngine
{
	public class OldVersionInfo
	{
		private string m_strCaptureFolder;
		protected string m_strPassword;
		private string m_strFolder;
		private ACVersionsEnum m_eVersion;
		private Galtarix.IKdoLib.KdoDatabase m_oDatabase;
		protected DorvolinSchemaVersion m_oSchemaVersion;
		/// <summary>
		/// Only 8, 9 and 10 have entries, so LookupBackupFolder rejects every other version,
		/// including 7, 7.5 and 10.1.
		/// </summary>
		private Dictionary<ACVersionsEnum, String> m_oVersionFolders = new Dictionary<ACVersionsEnum, String>();

		public OldVersionInfo(string strCaptureFolder, string strPassword)
		{
			m_strCaptureFolder = strCaptureFolder;
			m_strPassword = strPassword;

			m_oVersionFolders.Add(ACVersionsEnum.acAscent8, @"Capture8");
			m_oVersionFolders.Add(ACVersionsEnum.acAscent9, @"Capture9");
			m_oVersionFolders.Add(ACVersionsEnum.acAscent10, @"Capture10");
		}

		public KdoDatabase OpenDatabase(bool bDisableBackgroundWorker = false)
		{
			// The field must be set first because OpenOld, OpenExisting and LookupSchemaVersion
			// all work on m_oDatabase.
			m_oDatabase = CreateDatabase(m_strPassword, bDisableBackgroundWorker);

			try
			{
				// Version must be set before LookupBackupFolder runs, because that method reads
				// m_eVersion.
				Version = LookupPreviousVersion();

				switch (Version)
				{
					case ACVersionsEnum.acAscent7: // 7
					case ACVersionsEnum.acAscent7_5: // 7.5
						{
							OpenOld();
							break;
						}

					// Also reached for acNone, when the config holds no recognised
					// PreviousVersion; LookupBackupFolder then throws inside the try.
					default: // versions 8 and onwards
						{
							OpenExisting();
							break;
						}
				}
				SchemaVersion = LookupSchemaVersion();
				Folder = LookupBackupFolder();
			}
			catch (Exception) // Any lookup failed
			{
				// A failed open releases the COM object, so the caller never receives a
				// half-opened database.
				CleanupDatabase();

				throw; // Rethrow exception
			}

			return m_oDatabase;
		}

		protected virtual ACVersionsEnum LookupPreviousVersion()
		{
			string previousVersionString = string.Empty;

			string acConfig = ReadACConfig();

			DataElement root = new DataElement();
			root.SetXmlString(acConfig);
			DataElement previousVersion = root.FindChildElementByName("PreviousVersion");
			if (previousVersion != null) { previousVersionString= previousVersion.ElementText; }

			// Only exact text matches; "9" or "9.00" falls through to acNone.
			switch (previousVersionString)
			{
				case ("7.0"):
					return ACVersionsEnum.acAscent7;

				case ("7.5"):
					return ACVersionsEnum.acAscent7_5;

				case ("8.0"):
					return ACVersionsEnum.acAscent8;

				case ("9.0"):
					return ACVersionsEnum.acAscent9;

				case ("10.0"):
					return ACVersionsEnum.acAscent10;

                case ("10.1"):
                    return ACVersionsEnum.acAscent10_1;

				default:
					return ACVersionsEnum.acNone;
			}
		}

		protected virtual string ReadACConfig()
		{
			ACConfig config = new ACConfig();
			config.Initialize(AscentInfo.ServerPath, AscentInfo.LocalPath);
			string str = config.Read();

			return str;
		}

		public string Folder
		{
			get { return m_strFolder; }
			set { m_strFolder = value; }
		}

		public ACVersionsEnum Version
		{
			get { return m_eVersion; }
			set { m_eVersion = value; }
		}

		public DorvolinDatabaseVersion DatabaseVersion
		{
			// Usable only after SchemaVersion has been set, normally by OpenDatabase.
			get { return m_oSchemaVersion.DatabaseVersion; }
		}

		public DorvolinSchemaVersion SchemaVersion
		{
			get { return m_oSchemaVersion; }
			set { m_oSchemaVersion = value; }
		}

		protected virtual Galtarix.IKdoLib.KdoDatabase CreateDatabase(String strPassword, bool bDisableBackgroundWorker)
		{
			Galtarix.IKdoLib.KdoDatabase oDatabase = new KdoDatabaseClass();
			oDatabase.SetUtilityMode(true);
			oDatabase.ActivatePassword = strPassword;
			oDatabase.DisableBackgroundWorker = bDisableBackgroundWorker;
			return oDatabase;
		}

		protected virtual void OpenExisting()
		{
			m_oDatabase.OpenAdmin();
			DorvolinConfig dbConfig = new DorvolinConfig();
			dbConfig.Password = "<database-password>";
			if (dbConfig.IsDBMSSqlServer)
			{
				// On SQL Server, REVERT switches the session's execution context back to the
				// previous one.
				m_oDatabase.Execute("REVERT", true);
			}
		}

		protected virtual void OpenOld()
		{
			m_oDatabase.OpenOldBatchCat(m_strCaptureFolder);
		}

		protected virtual DorvolinSchemaVersion LookupSchemaVersion()
		{
			return m_oDatabase.ReadSchemaVersion();
		}

		protected virtual bool FolderExists(string strFolder)
		{
			return Directory.Exists(strFolder);
		}

		protected virtual void CleanupDatabase()
		{
			// The check lets a non-COM object returned by an overriding CreateDatabase skip the
			// release.
			if (Marshal.IsComObject(m_oDatabase)) Marshal.ReleaseComObject(m_oDatabase);
		}

		protected String LookupBackupFolder()
		{
			if (m_oVersionFolders.ContainsKey(m_eVersion))
			{
				// For example, capture folder C:\Cap with acAscent9 gives C:\Cap\Capture9\, with
				// the trailing backslash appended here.
				return Path.Combine(m_strCaptureFolder, m_oVersionFolders[m_eVersion]) + @"\";
			}
			else
			{
				throw new InvalidOperationException(Resources.strUnsupportedVersion);
			}
		}
	}
}
