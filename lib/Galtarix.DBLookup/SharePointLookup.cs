/*
 * Reads the list items whose match column equals the index value through the connector and packs
 * them into the same Lookup XML as the ODBC path. The site URL and list name come from Connection
 * and Table, fields are resolved by ColumnName, and the first table of the result supplies the
 * rows.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml.Linq;
using Galtarix.SharePoint.Connector;
using Galtarix.SharePoint.ConnectorInterface;

namespace Galtarix.DBLookup
{
    /// <summary>
    /// Lookups in a SharePoint list (database type SharePoint): the site is the settings'
    /// Connection, the list its Table; columns are read by their internal names.
    /// </summary>
    internal static class SharePointLookup
    {
        /// <summary>
        /// At most this many items are asked for in one lookup.
        /// </summary>
        private const int RowLimit = 100;

        internal static string Lookup(XElement oSettings, string strValue)
        {
            Uri oSite = new Uri((string)oSettings.Attribute("Connection"));
            string strList = (string)oSettings.Attribute("Table");
            IConnector oConnector = new Connector();
            oConnector.Connect(null, null, oSite, null, true, null, null, false);
            List<IBackendField> oFields = oConnector.GetLibraryColumnCollection(oSite, strList);
            List<XElement> oColumns = oSettings.Elements("Column").ToList();
            // Unlike the ODBC path, First throws when no Column element matches MatchColumn, and
            // each configured column must exist in the list.
            XElement oMatch = oColumns.First(c => (string)c.Attribute("Name") == (string)oSettings.Attribute("MatchColumn"));
            IBackendField oMatchField = oFields.First(f => f.Name == DBLookupMgr.ColumnName(oMatch));
            List<IBackendField> oSelect = oColumns.Select(c => oFields.First(f => f.Name == DBLookupMgr.ColumnName(c))).ToList();
            DataTable oTable = oConnector.GetListItems(oSite, strList, oMatchField, new[] { strValue }, oSelect, RowLimit, "", false).Tables[0];

            XElement oRows = new XElement("Rows");
            foreach (DataRow oRow in oTable.Rows)
            {
                // Every value is written as text with DBDataType System.String, and a DBNull
                // becomes an empty string.
                oRows.Add(new XElement("Row", new XElement("Columns", oTable.Columns.Cast<DataColumn>().Select(c =>
                    new XElement("Column", new XAttribute("Name", c.ColumnName), new XAttribute("DBDataType", "System.String"), Convert.ToString(oRow[c]))))));
            }
            return DBLookupMgr.RowsXml(oRows);
        }
    }
}
