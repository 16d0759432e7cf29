/*
 * Turns a lookup request into one parameterized SELECT over a cached ODBC connection, or hands
 * list-type settings to SharePointLookup. Lookup parses the settings XML and branches on
 * DatabaseType. The private helpers build the column list, the table name and the match value, and
 * every row is packed into XML for RowsXml, which returns either that XML or an empty string. The
 * static connection dictionary is shared by all instances and guarded by a lock.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.Odbc;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace Galtarix.DBLookup
{
    /// <summary>
    /// The lookup engine of database validation (part 016). Lookup takes the validation's stored
    /// settings (the DbValidation XML: connection, table, match column, columns) and the index
    /// value, and returns the matching rows as
    /// &lt;Lookup&gt;&lt;Rows&gt;&lt;Row&gt;&lt;Columns&gt;&lt;Column Name=".." DBDataType=".."&gt;value&lt;/Column&gt;...
    /// or "" when no row matches. Connections stay open between lookups until "ClearConnectionCache".
    /// </summary>
    public class DBLookupMgr
    {
        /// <summary>
        /// These DatabaseType values are handled apart from ODBC; any other value takes the ODBC
        /// path.
        /// </summary>
        private const int ObroViaTypeAccess = 1;
        private const int ObroViaTypeSharePoint = 3;
        /// <summary>
        /// Keyed by the full connection string, so the same DSN with a different user ID or
        /// password gets its own open connection.
        /// </summary>
        private static readonly Dictionary<string, DbConnection> s_oConnections = new Dictionary<string, DbConnection>();
        private bool m_bRemote;

        /// <summary>bRemote: look up through the ACI server (not part of this installation).</summary>
        public void Init(bool bRemote)
        {
            m_bRemote = bRemote;
        }

        public string Lookup(string strSettings, string strValue)
        {
            // This request is checked before the settings are parsed and before the remote check,
            // because the string is not XML and must work in either mode.
            if (strSettings == "ClearConnectionCache")
            {
                lock (s_oConnections)
                {
                    // Disposing closes each open connection; the next Lookup opens a fresh one in
                    // GetConnection.
                    foreach (DbConnection oConnection in s_oConnections.Values) oConnection.Dispose();
                    s_oConnections.Clear();
                }
                return "";
            }
            if (m_bRemote) throw new NotSupportedException("Lookups through the ACI server are not available.");

            XElement oSettings = XElement.Parse(strSettings);
            // The int cast throws when DatabaseType is missing or not a number, so every settings
            // element must carry it.
            int nType = (int)oSettings.Attribute("DatabaseType");
            if (nType == ObroViaTypeAccess)
                throw new NotSupportedException("Access databases need the Microsoft Access database engine (OLE DB), which is not available here; use an ODBC data source.");
            if (nType == ObroViaTypeSharePoint)
                return SharePointLookup.Lookup(oSettings, strValue);

            List<XElement> oColumns = oSettings.Elements("Column").ToList();
            // Without a Column element named like MatchColumn, oMatch stays null and the index
            // value is bound as plain text.
            XElement oMatch = oColumns.FirstOrDefault(c => (string)c.Attribute("Name") == (string)oSettings.Attribute("MatchColumn"));
            DbConnection oDb = GetConnection(oSettings);
            using (DbCommand oCommand = oDb.CreateCommand())
            {
                // With no Column elements the query selects *; otherwise each ColumnName is
                // quoted, e.g. Name="Cust" InternalName="CUST_NO" gives "CUST_NO".
                string strColumns = oColumns.Count == 0 ? "*" : string.Join(", ", oColumns.Select(c => Quote(ColumnName(c))));
                string strTable = Quote((string)oSettings.Attribute("Table"));
                string strOwner = (string)oSettings.Attribute("Owner");
                // An Owner prefixes the quoted table, e.g. Owner dbo and Table Orders give
                // "dbo"."Orders".
                if (!string.IsNullOrEmpty(strOwner)) strTable = Quote(strOwner) + "." + strTable;
                // ODBC binds parameters by position, so the single ? takes the one unnamed
                // parameter added below, and the index value never enters the SQL text.
                oCommand.CommandText = "SELECT " + strColumns + " FROM " + strTable + " WHERE " + Quote((string)oSettings.Attribute("MatchColumn")) + " = ?";
                DbParameter oParameter = oCommand.CreateParameter();
                oParameter.Value = MatchValue(oMatch, strValue);
                oCommand.Parameters.Add(oParameter);
                using (DbDataReader oReader = oCommand.ExecuteReader())
                {
                    XElement oRows = new XElement("Rows");
                    while (oReader.Read())
                    {
                        XElement oRow = new XElement("Columns");
                        // Columns follow the reader's order and the names the driver reports, and
                        // DBDataType is the CLR type's full name, such as System.Int32.
                        for (int i = 0; i < oReader.FieldCount; i++)
                        {
                            object oValue = oReader.GetValue(i);
                            oRow.Add(new XElement("Column", new XAttribute("Name", oReader.GetName(i)),
                                new XAttribute("DBDataType", oReader.GetFieldType(i).FullName), Text(oValue)));
                        }
                        oRows.Add(new XElement("Row", oRow));
                    }
                    return RowsXml(oRows);
                }
            }
        }

        internal static string RowsXml(XElement oRows)
        {
            // A Rows element without children means no match and yields ""; otherwise it is
            // wrapped in Lookup and written without indentation.
            return oRows.HasElements ? new XElement("Lookup", oRows).ToString(SaveOptions.DisableFormatting) : "";
        }

        internal static string ColumnName(XElement oColumn)
        {
            // Prefers InternalName and falls back to Name when it is missing or empty; both lookup
            // paths resolve columns by this name.
            string strInternal = (string)oColumn.Attribute("InternalName");
            return string.IsNullOrEmpty(strInternal) ? (string)oColumn.Attribute("Name") : strInternal;
        }

        /// <summary>The index value as the match column's type: a number or a date, else text.</summary>
        private static object MatchValue(XElement oMatch, string strValue)
        {
            // The bool cast throws when the match column lacks IsNumeric, and IsDate is read only
            // when IsNumeric is false. Parsing uses the current culture, so "1,5" is 1.5 where
            // comma is the decimal separator, and a value that does not parse throws.
            if (oMatch != null && (bool)oMatch.Attribute("IsNumeric")) return Convert.ToDouble(strValue, CultureInfo.CurrentCulture);
            if (oMatch != null && (bool)oMatch.Attribute("IsDate")) return Convert.ToDateTime(strValue, CultureInfo.CurrentCulture);
            return strValue;
        }

        private static string Text(object oValue)
        {
            // DBNull becomes empty text. Dates use the pattern yyyy-MM-ddTHH:mm:ss, and other
            // values use the invariant culture, so 1.5 is written with a dot.
            if (oValue == null || oValue is DBNull) return "";
            if (oValue is DateTime) return ((DateTime)oValue).ToString("s", CultureInfo.InvariantCulture);
            return Convert.ToString(oValue, CultureInfo.InvariantCulture);
        }

        private static string Quote(string strName)
        {
            // Doubles embedded quotes, so My"Col becomes "My""Col".
            return "\"" + strName.Replace("\"", "\"\"") + "\"";
        }

        private static DbConnection GetConnection(XElement oSettings)
        {
            string strConnection = "DSN=" + (string)oSettings.Attribute("Connection");
            if (!string.IsNullOrEmpty((string)oSettings.Attribute("UserName"))) strConnection += ";uid=" + (string)oSettings.Attribute("UserName");
            if (!string.IsNullOrEmpty((string)oSettings.Attribute("Password"))) strConnection += ";pwd=" + (string)oSettings.Attribute("Password");
            // The lock covers the check, the open and the add, so two callers with the same string
            // cannot both add, which would make Add throw. A failing Open throws before anything
            // is cached.
            lock (s_oConnections)
            {
                DbConnection oConnection;
                if (!s_oConnections.TryGetValue(strConnection, out oConnection))
                {
                    oConnection = new OdbcConnection(strConnection);
                    oConnection.Open();
                    s_oConnections.Add(strConnection, oConnection);
                }
                return oConnection;
            }
        }
    }
}
