/*
 * Holds the process-wide macro tables that MacroInfo reads: a collection of MacroEntry objects
 * keyed by name, plus two maps between localized and universal English macro names. The static
 * constructor first finds the configured language and the available languages, then registers the
 * built-in macros. Each registration looks up the macro's name in the selected language, stores an
 * entry under that name, and also maps the macro's name in every detected language back to the
 * universal name. ClearMacros followed by AddMacros rebuilds the tables, which is how
 * MacroInfo.Reset works.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Xml;
using Galtarix.RENLETEC.Configuration;
using Galtarix.IDorvolinVariables;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Galtarix.MacroInfo
{
	[StandardModule]
	internal sealed class MainModule
	{
		/// <summary>
		/// This will be the collection of the macro info from the client, it use a
		/// few different keys to access as there maybe different data for each
		/// </summary>
		internal static SortedDictionary<string, IMacroEntry> macroEntryCollection = new SortedDictionary<string, IMacroEntry>(StringComparer.InvariantCultureIgnoreCase);

		/// <summary>
		/// this is the list of all the names for translation
		/// </summary>
		internal static SortedDictionary<string, string> searchToUniversalName = new SortedDictionary<string, string>(StringComparer.InvariantCultureIgnoreCase);
		/// <summary>
		/// Reverse map used by TranslateMacroToLocal. Unlike searchToUniversalName, it holds only
		/// one localized name per universal name, the one from the selected language. Both maps
		/// compare keys case-insensitively using invariant rules.
		/// </summary>
		internal static SortedDictionary<string, string> universalToSearchName = new SortedDictionary<string, string>(StringComparer.InvariantCultureIgnoreCase);

		/// <summary>
		/// Cultures found by DetectLanguages, keyed by CultureInfo.Name, so ids that differ only in
		/// case, such as en-us and en-US, become one entry.
		/// </summary>
		internal static SortedDictionary<string, CultureInfo> oLanguages = new SortedDictionary<string, CultureInfo>();
		/// <summary>
		/// Language used for the primary localized names. It stays InvariantCulture, whose Name is
		/// empty, when no language is configured, and GetResourceString then falls back to the
		/// lookup without a culture.
		/// </summary>
		internal static CultureInfo oSelectedLanguage = System.Globalization.CultureInfo.InvariantCulture;

		/// <summary>
		/// Runs once before the module is first used. DetectLanguages must come first because
		/// AddMacros reads oSelectedLanguage and walks oLanguages to build the extra search names.
		/// </summary>
		static MainModule()
		{
			DetectLanguages();
			AddMacros();
		}

		/// <summary>
		/// Registers the fixed set of built-in macros in order; each call passes a resource id,
		/// flags, SQL type and the universal English name, which stays the same in every language.
		/// MacroInfo.Reset calls it only after ClearMacros, because running it on filled tables
		/// repeats keys and makes SortedDictionary.Add throw.
		/// </summary>
		public static void AddMacros()
		{
			int lId;

			lId = Resource.ID_MACRO_TIME;
			AddMacro(ref lId, 0, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_TIME, "Current Time");

			lId = Resource.ID_MACRO_DATE;
			AddMacro(ref lId, 0, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_DATE, "Current Date");

			lId = Resource.ID_MACRO_USER_NAME;
			AddMacro(ref lId, 0, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "User Name");

			lId = Resource.ID_MACRO_STATION_ID;
			AddMacro(ref lId, 0, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Station ID");

			lId = Resource.ID_MACRO_STATION_ID_COMMON_NAME;
			AddMacro(ref lId, 0, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "StationIDCommonName");

			lId = Resource.ID_MACRO_SITE_ID;
			AddMacro(ref lId, 0, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_BIGINT, "Site ID");

			lId = Resource.ID_MACRO_SEQUENCE_NUMBER;
			AddMacro(ref lId, 0, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_BIGINT, "Sequence Number");

			lId = Resource.ID_MACRO_UTC_OFFSET;
			AddMacro(ref lId, 0, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "UTC Offset");

			lId = Resource.ID_MACRO_BATCH_ID;
			AddMacro(ref lId, 0, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Batch ID");

			lId = Resource.ID_MACRO_BATCH_NAME;
			AddMacro(ref lId, (short)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Batch Name");

			lId = Resource.ID_MACRO_BATCH_DESC;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Batch Description");

			lId = Resource.ID_MACRO_BATCH_REFERENCE_ID;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Batch Reference ID");

			lId = Resource.ID_MACRO_BATCH_DATE;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_DATE, "Batch Creation Date");

			lId = Resource.ID_MACRO_BATCH_TIME;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_TIME, "Batch Creation Time");

			lId = Resource.ID_MACRO_BATCH_GUID;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Batch GUID");

			lId = Resource.ID_MACRO_BATCH_CR_ID;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Batch Creator's Station ID");

			lId = Resource.ID_MACRO_BATCH_SCAN_ID;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Scan Operator's Station ID");

			lId = Resource.ID_MACRO_BATCH_SCAN_USER_ID;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Scan Operator's User ID");

			lId = Resource.ID_MACRO_BATCH_INDEX_ID;
			// MacroInfo.LocalizationID reads this macro's resource string, and IsUniversalLanguage
			// compares it with this universal name, so this pair decides whether the client counts
			// as universal English.
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Validation Operator's Station ID");

			lId = Resource.ID_MACRO_BATCH_INDEX_OLD_ID;
			AddMacro(ref lId, 5, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Index Operator's Station ID");

			lId = Resource.ID_MACRO_DOC_COUNT;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_BIGINT, "Document Count");

			lId = Resource.ID_MACRO_BATCH_CLASS;
			AddMacro(ref lId, 8, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Batch Class Name");

			lId = Resource.ID_MACRO_DOC_ID;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_DOC_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_BIGINT, "Document ID");

			lId = Resource.ID_MACRO_DOC_FORM;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_DOC_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Document Form Name");

			lId = Resource.ID_MACRO_DOC_CLASS;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_DOC_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Document Class Name");

			lId = Resource.ID_MACRO_DOC_THIN_CLIENT_VALIDATION_USER;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_DOC_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Remote Validation User ID");

			lId = Resource.ID_MACRO_DOC_FIRST_PAGE_ORIGINAL_FILE_NAME;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_DOC_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "First Page Original File Name");

			lId = Resource.ID_MACRO_DOC_GUID;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_DOC_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Document GUID");

			lId = Resource.ID_MACRO_FIRST_ENDORSER;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_DOC_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "First Page Endorsing String");

			lId = Resource.ID_MACRO_FIRST_IMAGE_ADDRESS;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_DOC_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_BIGINT, "First Page Image Address");

			lId = Resource.ID_MACRO_FIRST_ROLL_NUMBER;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_DOC_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_BIGINT, "First Page Roll Number");

			lId = Resource.ID_MACRO_REPOSITORY_DOCUMENT_ID;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_DOC_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Repository Document ID");

			lId = Resource.ID_MACRO_DOC_DATE;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_DOC_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_DATE, "Document Creation Date");

			lId = Resource.ID_MACRO_DOC_TIME;
			AddMacro(ref lId, (int)MacroEntryFlags.AV_VARIABLES_MACRO_BATCH_DOC_AVAILABLE, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_TIME, "Document Creation Time");

			lId = Resource.ID_MACRO_OPERATOR_USERID;
			AddMacro(ref lId, 0, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Operator User ID");

			lId = Resource.ID_MACRO_OPERATOR_USERNAME;
			AddMacro(ref lId, 0, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Operator Name");

			lId = Resource.ID_MACRO_OPERATOR_USERDESCRIPTION;
			AddMacro(ref lId, 0, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Operator Description");

			lId = Resource.ID_MACRO_QUEUE;
			AddMacro(ref lId, 5, (int)MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR, "Queue");
		}

		/// <summary>
		/// Empties all three macro tables but keeps oLanguages and oSelectedLanguage, so a
		/// following AddMacros reuses the languages found at start-up.
		/// </summary>
		internal static void ClearMacros()
		{
			// set up the collection
			macroEntryCollection.Clear();
			searchToUniversalName.Clear();
			universalToSearchName.Clear();
		}

		/// <summary>
		/// Registers one macro under its localized name and links that name both ways to the
		/// universal name. A duplicate localized or universal name makes one of the Add calls throw
		/// ArgumentException, and names that differ only in case count as duplicates.
		/// MacroInfo.AddLocalizedMacro also calls this overload for macros the client supplies.
		/// </summary>
		internal static void AddMacro(int nStringResource, string strLocalizedName, int nFlags, int nType, string strUniversalName)
		{
			MacroEntry oNew = new MacroEntry();
			oNew.Init(nStringResource, strLocalizedName, (MacroEntryFlags)nFlags, (MacroEntrySqlTypes)nType);
			// Keyed by the localized name rather than the id, so lookups through EntryCollection
			// go by name with case ignored.
			macroEntryCollection.Add(oNew.Name, oNew);

			// add to the universal and localized collection
			universalToSearchName.Add(strUniversalName, strLocalizedName);
			searchToUniversalName.Add(strLocalizedName, strUniversalName);

			// Looks up the same resource key again for each detected language, so a search in any
			// installed language still resolves to the universal name. Names that are missing,
			// empty or already present, including the selected language's own name, are skipped
			// rather than added twice.
			foreach (CultureInfo culture in oLanguages.Values)
			{
				var strItem = Conversions.ToString(GetResourceString(string.Format("str{0}", nStringResource), culture));
				if (!string.IsNullOrEmpty(strItem) && searchToUniversalName.ContainsKey(strItem) == false)
				{
					searchToUniversalName.Add(strItem, strUniversalName);
				}
			}
		}

		/// <summary>
		/// Builds the resource key from the id, looks up the name in the selected language and
		/// passes everything to the public overload; for example, ID_MACRO_TIME gives the key
		/// str2000. The id is passed by reference but is not changed here.
		/// </summary>
		static private void AddMacro(ref int lStringResource, int lFlags, int lType, string strUniversalName)
		{
			// find the string and add it in
			// we used to ask DEVSTUDIO for the offset, but in localization no
			// two dll will have the same offset
			string strItem;
			string strResKey = string.Format("str{0}", lStringResource);
			strItem = Conversions.ToString(GetResourceString(strResKey, oSelectedLanguage));
			AddMacro(lStringResource, strItem, lFlags, lType, strUniversalName);
		}

		static private object GetResourceString(string strResKey, CultureInfo culture)
		{
			string strReturn = string.Empty;

			// A culture with an empty Name, such as InvariantCulture, goes to the parameterless
			// GetString, which resolves against the thread's current UI culture instead.
			if (!string.IsNullOrEmpty(culture.Name))
			{
				strReturn = My.Resources.Resources.ResourceManager.GetString(strResKey, culture);
			}
			else
			{
				strReturn = My.Resources.Resources.ResourceManager.GetString(strResKey);
			}

			// ResourceManager.GetString returns null for an unknown key; the per-language loop in
			// AddMacro skips null or empty results.
			return strReturn;
		}

		/// <summary>
		/// This is used to detect what language dlls are present to map the
		/// macros to the names in other languages when being searched for
		/// This is mainly used by IMagefilter
		/// </summary>
		static private void DetectLanguages()
		{
			// get the available languages
			IAscentInfo oAscent;
			// AscentInfo supplies both the configured culture name and the list of available
			// languages.
			oAscent = new AscentInfo();

			string[] astrLanguages;
			XmlElement xmlElement;
			XmlDocument xmlDoc;
			string language;
			string strCurrentLanguage;

			// Add culture info for the currently configured default language
			strCurrentLanguage = oAscent.CultureInfoName;
			// An empty configured name leaves oSelectedLanguage at InvariantCulture. A non-empty
			// name is trimmed and passed to the CultureInfo constructor here without the try block
			// that AddCultureInfo uses.
			if (!string.IsNullOrEmpty(strCurrentLanguage))
			{
				oSelectedLanguage = new CultureInfo(strCurrentLanguage.Trim());
			}

			astrLanguages = oAscent.AvailableLanguages();
			if (astrLanguages == null || astrLanguages.Length == 0)
			{
				return;
			}
			// now add a culture info for each language
			xmlDoc = new XmlDocument();
			// With no resolver, LoadXml does not fetch external DTDs or entities referenced by a
			// language entry.
			xmlDoc.XmlResolver = null;

			// Each array element is a separate XML document whose root element carries the culture
			// name in its id attribute. The one XmlDocument is reused because LoadXml replaces its
			// whole content. An element with no root, no id or an empty id is skipped.
			foreach (string xml in astrLanguages)
			{
				// A string that is not well-formed XML makes LoadXml throw XmlException, which is
				// not caught in this method.
				xmlDoc.LoadXml(xml);
				xmlElement = xmlDoc.DocumentElement;
				if (xmlElement != null && xmlElement.Attributes != null && xmlElement.Attributes.GetNamedItem("id") != null)
				{
					language = xmlElement.Attributes.GetNamedItem("id").Value;
					if (!string.IsNullOrEmpty(language))
					{
						AddCultureInfo(language);
					}
				}
			}
		}

		/// <summary>
		/// Adds one culture to oLanguages and ignores duplicates. A name the runtime cannot turn
		/// into a CultureInfo is only written to trace output, so one bad language entry does not
		/// stop the rest from being detected.
		/// </summary>
		private static void AddCultureInfo(string strCultureId)
		{
			try
			{
				CultureInfo oCult = new CultureInfo(strCultureId.Trim());
				if (!oLanguages.ContainsKey(oCult.Name))
				{
					oLanguages.Add(oCult.Name, oCult);
				}
			}
			catch (Exception ex)
			{
				Trace.WriteLine("Could not create CultureInfo for " + strCultureId);
				Trace.WriteLine(ex.Message);
			}
		}
	}
}
