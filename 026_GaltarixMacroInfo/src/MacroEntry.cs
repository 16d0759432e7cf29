using Galtarix.IDorvolinVariables;

namespace Galtarix.MacroInfo
{
	/// <summary>
	/// One macro entry. Init, InitBatchField and InitEnvField each reset every field, so an
	/// instance can be reinitialised as a different kind without stale flags or values surviving.
	/// </summary>
	public class MacroEntry : IMacroEntry
	{
		// Provide all resource encoded values for support macros
		private int m_lId;
		private string m_sName;
		private MacroEntryFlags m_lFlags;
		private MacroEntrySqlTypes m_lType;

		// This is the actual text value at the time of initialization.
		// This supports the batch fields (values can be blank) and the environment fields.
		private string m_sTextValue;

		// Is this a batch field?
		private bool m_bIsBatchField;

		// Is this a environment field?
		private bool m_bIsEnvField;

		public MacroEntry()
		{
			m_sName = string.Empty;
			m_sTextValue = string.Empty;
		}

		public void Init(int lId, string sName, MacroEntryFlags lFlags, MacroEntrySqlTypes lType)
		{
			m_lId = lId;
			m_sName = sName;
			m_lFlags = lFlags;
			m_lType = lType;
			m_bIsBatchField = false;
			m_bIsEnvField = false;
			m_sTextValue = string.Empty;
		}

		public void InitBatchField(string sName, int lType, string sValue)
		{
			// Every batch field shares the ID ID_MACRO_BATCH_FIELD, so entries of this kind are
			// told apart by Name, not by Id.
			m_lId = Resource.ID_MACRO_BATCH_FIELD;
			m_sName = sName;
			m_lFlags = 0;
			// The caller's integer is cast straight to the enum; a value outside
			// MacroEntrySqlTypes is kept as is.
			m_lType = (MacroEntrySqlTypes)lType;
			m_sTextValue = sValue;
			m_bIsBatchField = true;
			m_bIsEnvField = false;
		}

		public void InitEnvField(string sName, string sValue)
		{
			m_lId = Resource.ID_MACRO_ENV_FIELD;
			m_sName = sName;
			m_lFlags = 0;
			m_lType = MacroEntrySqlTypes.ASB_VARIABLES_SQL_VARCHAR;
			m_sTextValue = sValue;
			m_bIsBatchField = false;
			m_bIsEnvField = true;
		}

		public int Id => m_lId;

		public string Name => m_sName;

		/// <summary>
		/// That will add the braces to the name and for the batch field just a $.
		/// </summary>
		public string DisplayName
		{
			get
			{
				if (m_bIsBatchField)
				{
					// For a batch field named "Total" this yields "{$Total}"; any other entry
					// named "Total" yields "{Total}".
					return "{$" + m_sName + "}";
				}
				else
				{
					return "{" + m_sName + "}";
				}
			}
		}

		public MacroEntryFlags Flags => m_lFlags;

		public MacroEntrySqlTypes SqlType => m_lType;

		public string TextValue => m_sTextValue;

		public bool IsBatchField => m_bIsBatchField;

		public bool IsEnvField => m_bIsEnvField;
	}
}
