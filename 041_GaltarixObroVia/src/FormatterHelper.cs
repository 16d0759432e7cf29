/*
 * Formats SQL literals for DB2. A date string shorter than 26 characters is padded with '.000000'
 * inside the quotes, and each single quote becomes a concatenated quote literal.
 */
using Galtarix.ObroVia;
using System;

namespace Galtarix.ObroVia
{
	namespace Dbms.IbmDb2
	{
		internal class FormatterHelper : DorvolinSqlFormatterHelper
		{
			override public string
				DateFormat(string strDate) {
					return String.Format(strDate.Length < 26? "'{0}.000000'": "'{0}'", strDate);
			}

			override public string
				ReplaceSingleQuotes(string strValue) {
					return strValue.Replace("'", @"' || '''' || N'");
			}

		}
	}
}
