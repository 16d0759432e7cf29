/*
 * Exposes the shared DorvolinSqlFormatterHelper behaviour unchanged under the MsSql namespace.
 */
using Galtarix.ObroVia;

namespace Galtarix.ObroVia.Dbms.MsSql
{
    class FormatterHelper : DorvolinSqlFormatterHelper
    {
        public FormatterHelper()
            : base()
        {
        }
    }
}
