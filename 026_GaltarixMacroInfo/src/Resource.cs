/*
 * Integer ids for every macro. MainModule turns each id into a resource key, "str" followed by the
 * number, to look up the macro's localized name, and MacroInfo reads str2122 the same way for
 * LocalizationID.
 */
using System.CodeDom.Compiler;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;

namespace Galtarix.MacroInfo
{
	/// <summary>
	/// Holds only constants. Each value must match a string resource name, and a new macro id needs
	/// a matching str-prefixed string in every resource language it should be searchable in.
	/// </summary>
	[StandardModule]
	internal sealed class Resource
	{
		/// <summary>
		///   Constants for all the macro keys.
		/// </summary>
		public const int ID_MACRO_TIME = 2000;

		public const int ID_MACRO_DATE = 2001;

		public const int ID_MACRO_USER_NAME = 2002;

		public const int ID_MACRO_STATION_ID = 2003;

		public const int ID_MACRO_SITE_ID = 2004;

		public const int ID_MACRO_STATION_ID_COMMON_NAME = 2005;

		public const int ID_MACRO_BATCH_ID = 2100;

		public const int ID_MACRO_BATCH_NAME = 2101;

		public const int ID_MACRO_BATCH_DESC = 2102;

		public const int ID_MACRO_BATCH_REFERENCE_ID = 2103;

		public const int ID_MACRO_BATCH_DATE = 2110;

		public const int ID_MACRO_BATCH_TIME = 2111;

		public const int ID_MACRO_BATCH_GUID = 2112;

		public const int ID_MACRO_BATCH_CR_ID = 2120;

		public const int ID_MACRO_BATCH_SCAN_ID = 2121;

		public const int ID_MACRO_BATCH_INDEX_ID = 2122;

		public const int ID_MACRO_BATCH_INDEX_OLD_ID = 2123;

		public const int ID_MACRO_BATCH_SCAN_USER_ID = 2124;

		public const int ID_MACRO_BATCH_CLASS = 2130;

		public const int ID_MACRO_DOC_COUNT = 2140;

		public const int ID_MACRO_SEQUENCE_NUMBER = 2400;

		public const int ID_MACRO_UTC_OFFSET = 2401;

		public const int ID_MACRO_DOC_ID = 2200;

		public const int ID_MACRO_DOC_FORM = 2201;

		public const int ID_MACRO_DOC_CLASS = 2202;

		public const int ID_MACRO_DOC_THIN_CLIENT_VALIDATION_USER = 2203;

		public const int ID_MACRO_DOC_FIRST_PAGE_ORIGINAL_FILE_NAME = 2204;

		public const int ID_MACRO_REPOSITORY_DOCUMENT_ID = 2205;

		public const int ID_MACRO_DOC_GUID = 2302;

		public const int ID_MACRO_DOC_DATE = 2206;

		public const int ID_MACRO_DOC_TIME = 2207;

		public const int ID_MACRO_FIRST_ENDORSER = 2210;

		public const int ID_MACRO_FIRST_IMAGE_ADDRESS = 2211;

		public const int ID_MACRO_FIRST_ROLL_NUMBER = 2212;

		public const int ID_MACRO_OPERATOR_USERID = 2213;

		public const int ID_MACRO_OPERATOR_USERNAME = 2214;

		public const int ID_MACRO_OPERATOR_USERDESCRIPTION = 2215;

		/// <summary>
		/// Every batch field made by MacroEntry.InitBatchField gets this same id, and every
		/// environment field gets the next one. These entries are told apart by name and by
		/// IsBatchField or IsEnvField, not by Id.
		/// </summary>
		public const int ID_MACRO_BATCH_FIELD = 2300;

		public const int ID_MACRO_ENV_FIELD = 2301;

		public const short IDS_UTC_PREFIX = 2402;

		public const short IDS_UTC_POSTFIX = 2403;

		public const int ID_MACRO_QUEUE = 2501;
	}
}
