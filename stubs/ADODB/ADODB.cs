// Stand-in for ADO (ADODB), as part 016 uses it to list a data source's tables and views: a
// Connection opened with an ODBC connection string and its OpenSchema recordsets, handed on to
// System.Data.Odbc.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Odbc;

namespace ADODB
{
    public enum SchemaEnum
    {
        adSchemaTables = 20,
        adSchemaViews = 23
    }

    public class Connection
    {
        private OdbcCatalog.OdbcCatalogConnection m_oConnection;

        public string ConnectionString { get; set; }

        public void Open()
        {
            m_oConnection = new OdbcCatalog.OdbcCatalogConnection { ConnectionString = ConnectionString };
            m_oConnection.Open();
        }

        public void Close()
        {
            m_oConnection.Close();
        }

        /// <summary>The schema rows; oRestrictions is a string array or Missing (none).</summary>
        public Recordset OpenSchema(SchemaEnum eSchema, object oRestrictions, object oSchemaID)
        {
            string[] astrRestrictions = oRestrictions as string[];
            DataTable oTable = eSchema == SchemaEnum.adSchemaViews
                ? m_oConnection.GetSchema("Views", astrRestrictions ?? new string[0])
                : m_oConnection.GetSchema("Tables", astrRestrictions ?? new string[0]);
            return new Recordset(oTable);
        }
    }

    public class Recordset
    {
        private readonly DataTable m_oTable;
        private int m_nRow;

        internal Recordset(DataTable oTable)
        {
            m_oTable = oTable;
        }

        public bool EOF { get { return m_nRow >= m_oTable.Rows.Count; } }
        public void MoveFirst() { m_nRow = 0; }
        /// <summary>
        /// MoveNext in this stub only counts on, even at EOF; ADO raises an error when moving
        /// forward while EOF is true.
        /// </summary>
        public void MoveNext() { m_nRow++; }
        public Fields Fields { get { return new Fields(this); } }

        internal DataTable Table { get { return m_oTable; } }
        internal object Value(string strName)
        {
            return m_oTable.Rows[m_nRow][strName];
        }
    }

    public class Fields : IEnumerable
    {
        private readonly Recordset m_oRecordset;

        internal Fields(Recordset oRecordset) { m_oRecordset = oRecordset; }

        public Field this[object vIndex]
        {
            // A name that is not a column gives no error here, only when Value is read; ADO raises
            // an error at the lookup itself.
            get { return new Field(m_oRecordset, vIndex is string ? (string)vIndex : m_oRecordset.Table.Columns[Convert.ToInt32(vIndex)].ColumnName); }
        }

        public IEnumerator GetEnumerator()
        {
            foreach (DataColumn oColumn in m_oRecordset.Table.Columns) yield return new Field(m_oRecordset, oColumn.ColumnName);
        }
    }

    public class Field
    {
        private readonly Recordset m_oRecordset;

        internal Field(Recordset oRecordset, string strName)
        {
            m_oRecordset = oRecordset;
            Name = strName;
        }

        public string Name { get; }
        public object Value { get { return m_oRecordset.Value(Name); } }
    }
}
