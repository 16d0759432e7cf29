using System.Collections.Generic;

namespace Galtarix.IDorvolinVariables
{
	/// <summary>When a macro's value is known: once a batch, or a document, is at hand.</summary>
	[System.Flags]
	public enum MacroEntryFlags
	{
		AV_VARIABLES_MACRO_BATCH_AVAILABLE = 1,
		AV_VARIABLES_MACRO_BATCH_DOC_AVAILABLE = 2,
	}

	/// <summary>A macro's value type, as an ODBC SQL type number.</summary>
	public enum MacroEntrySqlTypes
	{
		ASB_VARIABLES_SQL_BIGINT = -5,
		ASB_VARIABLES_SQL_DATE = 9,
		ASB_VARIABLES_SQL_TIME = 10,
		ASB_VARIABLES_SQL_VARCHAR = 12,
	}

	/// <summary>One macro: a built-in one, a batch field or an environment field.</summary>
	public interface IMacroEntry
	{
		void Init(int lId, string sName, MacroEntryFlags lFlags, MacroEntrySqlTypes lType);
		void InitBatchField(string sName, int lType, string sValue);
		void InitEnvField(string sName, string sValue);
		int Id { get; }
		string Name { get; }
		string DisplayName { get; }
		MacroEntryFlags Flags { get; }
		MacroEntrySqlTypes SqlType { get; }
		string TextValue { get; }
		bool IsBatchField { get; }
		bool IsEnvField { get; }
	}

	/// <summary>The catalogue of macros and the translation of their names.</summary>
	public interface IMacroInfo
	{
		void ClearExistingMacros();
		void AddLocalizedMacro(int lStringResource, string strLocalizedName, int lFlags, int lType, string strUniversalName);
		void Reset();
		SortedDictionary<string, IMacroEntry> EntryCollection { get; }
		string StartDelimiter { get; }
		string EndDelimiter { get; }
		string BatchFieldDelimiter { get; }
		string LocalizationID { get; }
		bool IsUniversalLanguage { get; }
		bool TranslateToUniversal(ref string strText);
		bool TranslateToLocal(ref string strText);
		string TranslateMacroToUniversal(string strText);
		string TranslateMacroToLocal(string strText);
		bool TranslateMacroWithDelimitersToUniversal(ref string strText);
		bool TranslateMacroWithDelimitersToLocal(ref string strText);
	}
}
