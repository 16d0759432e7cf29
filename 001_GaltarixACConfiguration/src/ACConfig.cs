/*
 * Caches the text of one XML configuration file, found in a Config folder under a server path, in
 * static fields that every instance in the process shares, and writes replacement text back to
 * that file. Initialize must run first on each instance. Read reloads through InternalRead and
 * ReadXmlFile only when nothing is cached or the file's last write time differs from the one
 * recorded for the current process ID. It then returns the cached string. Reads and writes retry
 * every 100 ms for up to 120 seconds while TryFileAgain judges the file busy or its drive absent,
 * and failures surface as DorvolinException.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;
using System.Runtime.InteropServices;
using System.Xml;
using System.Collections.Concurrent;
using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.ACConfiguration
{
	// <summary>
	// This class contains the methods used for reading and writing
	// the XML file in the server configuration folder.
	// </summary>
	[Guid("E69CD134-97A7-4dfe-8FCA-99BF6F7611D7")]
	[ClassInterface(ClassInterfaceType.None)]
	[ComVisibleAttribute(true)]
	[CLSCompliantAttribute(true)]
	public class ACConfig : IACConfig
	{
		// lock cache synchronization
		private static ReaderWriterLock sm_oContentsLock = new ReaderWriterLock();

		/// <summary>
		/// Marks "never read": RetrieveProcessLastReadConfigDateTime returns it for a process with
		/// no entry, so IsChangedCompareTo reports a change for any real file time.
		/// </summary>
		private static DateTime NULL_DATE_TIME = new DateTime(1980, 1, 1);
		private static DateTime sm_dtmContentsTime = NULL_DATE_TIME;
		/// <summary>
		/// Zero means nothing has been loaded, which makes Read load unconditionally; ReadXmlFile
		/// compares it with the file's ticks to skip reparsing.
		/// </summary>
		private static long sm_lContentsTicks = 0;

		/// <summary>
		/// Returned by ContentsDateTime; refreshed both on a full load and on the path where
		/// ReadXmlFile skips reparsing.
		/// </summary>
		private static DateTime sm_dtmFileTime = NULL_DATE_TIME;

		/// <summary>
		/// Maps a process ID to the file write time seen at that process's last full load.
		/// </summary>
		private static ConcurrentDictionary<int, DateTime> sm_oLastAccessTimeCache =
			new ConcurrentDictionary<int, DateTime>();

		private const string cm_strXmlFile = "ACConfig.xml";
		private const string cm_strConfigFolder = "Config";
		private const string cm_strCodingError = "Coding Error: Initialize must be called first.";

		private const int cm_nMaxReadRetrySeconds = 120;
		private const int cm_nMaxWriteRetrySeconds = 120;
		/// <summary>
		/// Milliseconds slept between attempts in Write and InternalRead.
		/// </summary>
		private const int cm_nRetryInterval = 100;
		/// <summary>
		/// Milliseconds to wait for the ReaderWriterLock; an expired wait throws, which the callers
		/// wrap or turn into false.
		/// </summary>
		private const int cm_nReaderWriterLockTimeout = 1000;
		private const int cm_nMaxCachedItems = 20;

		/// <summary>
		/// Null until the first successful load; HasContents tests exactly this.
		/// </summary>
		private static string sm_strContents;

		// Private member variables
		private string m_strServerConfigPath;
		private string m_strServerXmlFile;
		/// <summary>
		/// Per instance, so every new ACConfig needs Initialize even though the cache is static.
		/// </summary>
		private bool m_bInitialized;

		public ACConfig()
		{
			m_bInitialized = false;
			m_strServerConfigPath = "";
			m_strServerXmlFile = "";
		} // New

		// Public methods
		public void Initialize(string strServerPath, string strLocalPath)
		{
			// An empty or null server path falls back to AscentInfo.ServerPath.
			if (string.IsNullOrEmpty(strServerPath))
			{
				strServerPath = AscentInfo.ServerPath;
			}
			// For example, a server path C:\Srv gives C:\Srv\Config\ACConfig.xml.
			m_strServerConfigPath = System.IO.Path.Combine(strServerPath, cm_strConfigFolder);
			m_strServerXmlFile = System.IO.Path.Combine(m_strServerConfigPath, cm_strXmlFile);
			m_bInitialized = true;
		} // Initialize

		public string Read()
		{
			string result = "";

			ThrowIfNotInitialized();

			try
			{
				// The ACConfig.xml file may not be loaded or the file time may have changed
				if (IsChanged() || sm_lContentsTicks == 0)
				{
					// The process ID keys the last-read cache, so the load records its file time
					// for this process.
					var nProcessKey = GetCurrentProcessUniqueAsKey();
					InternalRead(nProcessKey);
				} // if file contents contents has changed

				// Return cloned instance
				sm_oContentsLock.AcquireReaderLock(cm_nReaderWriterLockTimeout);
				// Taken under the reader lock so it cannot interleave with the writer-locked
				// update in ReadXmlFile.
				result = (string)(sm_strContents.Clone());
				sm_oContentsLock.ReleaseReaderLock();
			} // try
			catch (Exception ex)
			{
				// DorvolinExceptions pass through unchanged; anything else is wrapped with the
				// module ID, so callers see one exception type.
				if (ex is DorvolinException)
				{
					throw;
				}

				throw new DorvolinException(ACConfigRes.cm_strModuleID, ex);
			} // catch (general)

			return result;
		} // Read

		public void Write(string strData)
		{
			ThrowIfNotInitialized();

			var beginTime = DateTime.Now;
			var retryCount = 0;
			var shouldRetry = true;

			try
			{
				while (shouldRetry)
				{
					try
					{
						WriteXmlFile(strData);
						shouldRetry = false;
					} // try
					catch (Exception)
					{
						// The first failure is always retried without checks; from the second on,
						// the original exception is rethrown once 120 seconds have passed or
						// TryFileAgain finds the file openable. Malformed data, for instance,
						// fails LoadXml every time, TryFileAgain opens the file fine, and the
						// error surfaces after the second attempt, about 100 ms in.
						if (retryCount > 0)
						{
							if ((DateTime.Now - beginTime).TotalSeconds > cm_nMaxWriteRetrySeconds
								|| !TryFileAgain(m_strServerXmlFile, false))
							{
								throw;
							}
						} // if

						System.Threading.Thread.Sleep(cm_nRetryInterval);
						retryCount++;
					} // catch
				} // while    
			} // try
			catch (Exception ex)
			{
				if (ex is DorvolinException)
				{
					throw;
				}

				throw new DorvolinException(ACConfigRes.cm_strModuleID, ex);
			} // catch (general)
		} // Write

		/// <summary>
		/// Only delegates to Read, returning the current contents before a caller writes.
		/// </summary>
		public string PreWrite()
		{
			ThrowIfNotInitialized();

			string result = "";

			try
			{
				result = Read();
			}
			catch (Exception ex)
			{
				if (ex is DorvolinException)
				{
					throw;
				}

				throw new DorvolinException(ACConfigRes.cm_strModuleID, ex);
			}

			return result;
		} // PreWrite

		public DateTime FileDateTime()
		{
			ThrowIfNotInitialized();

			try
			{
				if (System.IO.File.Exists(m_strServerXmlFile))
				{
					// Local last write time, the same clock ReadXmlFile records, so the two
					// compare directly.
					var result = System.IO.File.GetLastWriteTime(m_strServerXmlFile);
					return result;
				}

				throw new System.IO.FileNotFoundException("", m_strServerXmlFile);
			}
			catch (Exception ex)
			{
				throw new DorvolinException(ACConfigRes.cm_strModuleID, ex);
			}
		} // FileDateTime

		/// <summary>
		/// Compares the file's time with the one recorded for this process ID at its last full
		/// load.
		/// </summary>
		public bool IsChanged()
		{
			var nKey = GetCurrentProcessUniqueAsKey();
			var dtmLastRead = this.RetrieveProcessLastReadConfigDateTime(nKey);

			return this.IsChangedCompareTo(dtmLastRead);
		} // IsChanged

		public bool IsChangedCompareTo(DateTime dtmLastContentsTime)
		{
			// With nothing cached a change is reported without touching the file.
			if (!HasContents)
			{
				return true;
			}

			try
			{
				var t = FileDateTime();
				var result = t != dtmLastContentsTime;
				return result;
			}
			catch
			{
				// Any failure, including a missing file, reports no change; Read still loads when
				// sm_lContentsTicks is zero.
				return false;
			}
		} // IsChangedCompareTo

		public DateTime ContentsDateTime()
		{
			return sm_dtmFileTime;
		} // ContentsDateTime

		private void ReadXmlFile(string strFilename, int nProcessKey)
		{
			var oReader = new XmlTextReader(strFilename);
			// A null resolver keeps the reader from fetching external resources named in the
			// document.
			oReader.XmlResolver = null;
			
			var settings = new XmlReaderSettings();
			settings.ValidationEventHandler += XmlValidationHandler;			
			settings.ValidationType = ValidationType.None;
			var xmlReader = XmlReader.Create(oReader, settings);

			try
			{
				// Taken before parsing and compared with a second reading afterwards to detect a
				// write during the read.
				var fileTime = System.IO.File.GetLastWriteTime(strFilename);

				// if cached contants is still valid
				if(sm_lContentsTicks == fileTime.Ticks)
				{
					// ensure the contents time is always set
					sm_oContentsLock.AcquireWriterLock(cm_nReaderWriterLockTimeout);
					// Another instance or process key already loaded this version, so only
					// sm_dtmFileTime is refreshed; this process's entry in the last-read cache is
					// not updated here.
					sm_dtmFileTime =new DateTime(sm_lContentsTicks);
					sm_oContentsLock.ReleaseWriterLock();
					return;
				}

				var document = new XmlDocument();
				// Keeps the file's whitespace so OuterXml reproduces its formatting.
				document.PreserveWhitespace = true;
				document.Load(xmlReader);
				var result = document.OuterXml;
				xmlReader.Close();

				var checkFileTime = System.IO.File.GetLastWriteTime(strFilename);

				// The file was changed while it was being read
				if (fileTime != checkFileTime)
				{
					// Error 102 matches ErrorsENUM.XmlFileBeingWritten; InternalRead catches it
					// and retries the read.
					const int nErrorNo = 102;
					throw new DorvolinException(ACConfigRes.cm_strModuleID, nErrorNo, new ACConfigRes().GetString(nErrorNo), (DorvolinResourceManager.GetObjArray(strFilename)));
				}

				// Clear old cached file change information
				if (sm_oLastAccessTimeCache.Count > cm_nMaxCachedItems)
				{
					// When more than 20 process keys build up, all entries are dropped; each
					// process then sees NULL_DATE_TIME and reloads on its next Read.
					sm_oLastAccessTimeCache.Clear();
				}

				// Add/Update the file change information to the cache
				sm_oLastAccessTimeCache[nProcessKey] = fileTime;

				// All four fields change under one writer lock so readers never see contents
				// paired with another version's time.
				sm_oContentsLock.AcquireWriterLock(cm_nReaderWriterLockTimeout);
				sm_strContents = result;
				sm_dtmContentsTime = checkFileTime;
				sm_lContentsTicks = sm_dtmContentsTime.Ticks;
				sm_dtmFileTime = sm_dtmContentsTime;
				sm_oContentsLock.ReleaseWriterLock();
			} // try

			catch (Exception ex)
			{
				// Closes the reader on failure paths as well.
				xmlReader.Close();

				if (ex is DorvolinException)
				{
					throw;
				}

				throw new DorvolinException(ACConfigRes.cm_strModuleID, ex);
			}
		} // ReadXmlFile

		/// <summary>
		/// Repeats ReadXmlFile with the same retry rules as Write, but TryFileAgain probes with
		/// read access only.
		/// </summary>
		private void InternalRead(int nProcessKey)
		{
			try
			{
				// Reader locks multiple process, busy signal can occur here.
				var beginTime = DateTime.Now;
				var retryCount = 0;
				var shouldReadFileAgain = true;
				
				while (shouldReadFileAgain)
				{
					try
					{
						ReadXmlFile(m_strServerXmlFile, nProcessKey);
						shouldReadFileAgain = false;
					} // try
					catch (Exception)
					{
						if (retryCount > 0)
						{
							if ((DateTime.Now - beginTime).TotalSeconds > cm_nMaxReadRetrySeconds
								|| !TryFileAgain(m_strServerXmlFile, true))
							{
								throw;
							}
						} // if						

						System.Threading.Thread.Sleep(cm_nRetryInterval);
						retryCount++;
					} // catch
				} // while
			} // try

			catch (Exception ex)
			{
				if (ex is DorvolinException)
				{
					throw;
				}

				throw new DorvolinException(ACConfigRes.cm_strModuleID, ex);
			}
		} // InternalRead

		private void WriteXmlFile(string strData)
		{// Format and write it raw data to the server Xml file
			// Parsing comes first, so malformed data throws before the file is truncated.
			var document = new XmlDocument();
			document.XmlResolver = null;
			document.LoadXml(strData);
			// FileMode.Truncate needs an existing file, so a missing file fails here;
			// FileShare.Read lets readers open the file mid-write, which ReadXmlFile's second
			// timestamp check catches.
			using (var writer = new XmlTextWriter(new FileStream(m_strServerXmlFile, FileMode.Truncate, FileAccess.ReadWrite, FileShare.Read), Encoding.UTF8))
			{
				// The saved file is re-indented, so its layout can differ from strData.
				writer.Formatting = Formatting.Indented;
				document.Save(writer);
				writer.Flush();
			}
		} // WriteXmlFile

		/// <summary>
		/// Returns true when another attempt is worthwhile.
		/// </summary>
		private bool TryFileAgain(string strFile, bool bReadOnly)
		{
			// A missing file is retried only while its path root, such as a drive or share, is
			// also missing; an existing root with no file stops the retries.
			if (!System.IO.File.Exists(strFile))
			{
				//     If the parent folder does not exists then this could be a
				//     network or remotely configured resource hanging till 
				//     the folder becomes available
				return !System.IO.Directory.Exists(System.IO.Directory.GetDirectoryRoot(strFile));
			}

			var returnValue = false; 

			try
			{
				// Opened and closed at once as a probe: success means the file is not locked, so
				// the failure had another cause and retrying stops.
				using (System.IO.File.Open(strFile, FileMode.Open, bReadOnly ? FileAccess.Read : FileAccess.ReadWrite, FileShare.ReadWrite))
				{
				}
			}
			catch(Exception)
			{
				returnValue = true;
			}

			return returnValue;
		} // TryFileAgain

		private static void XmlValidationHandler(object sender, System.Xml.Schema.ValidationEventArgs args)
		{
			// Turns any schema validation event into a DorvolinException.
			throw new DorvolinException(ACConfigRes.cm_strModuleID, args.Exception);
		} // XmlValidationHandler

		private void ThrowIfNotInitialized()
		{
			if (!m_bInitialized)
			{
				throw new Exception(cm_strCodingError);
			}
		} // ThrowIfNotInitialized

		/// <summary>
		/// Tells whether the file contents are cached in memory.
		/// </summary>
		/// <value>Returns true or false</value>
		/// <returns>Returns true or false</returns>
		private bool HasContents
		{

			get
			{
				try
				{
					sm_oContentsLock.AcquireReaderLock(cm_nReaderWriterLockTimeout);
					// A lock timeout lands in the catch and yields false, which IsChangedCompareTo
					// treats as changed.
					bool result = !(sm_strContents == null);
					sm_oContentsLock.ReleaseReaderLock();
					return result;
				}
				catch
				{
					return false;
				}
			}
		} // HasContents

		private int GetCurrentProcessUniqueAsKey()
		{
			using (var currentProcess = Process.GetCurrentProcess())
			{
				// Falls back to 0 as the key when no process object is returned.
				var processId = currentProcess == null ? 0 : currentProcess.Id;
				return processId;
			}
		} // GetCurrentProcessUniqueAsKey

		private DateTime RetrieveProcessLastReadConfigDateTime(int nProcessKey)
		{
			var dtReturn = NULL_DATE_TIME;

			try
			{
				// If a concurrent Clear removes the key between the check and the indexer, the
				// catch still returns NULL_DATE_TIME.
				if(sm_oLastAccessTimeCache.ContainsKey(nProcessKey))
				{
					dtReturn = sm_oLastAccessTimeCache[nProcessKey];
				}
				return dtReturn;
			}
			catch
			{
				return dtReturn;
			}

		} // RetrieveProcessLastReadConfigDateTime
	}

}
// class ACConfig
