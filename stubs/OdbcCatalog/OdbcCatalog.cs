// Stand-in for the schema collections (GetSchema "Tables", "Views", "Columns") of the .NET
// Framework's ODBC provider, which Mono's System.Data.Odbc lacks: an ODBC connection whose
// GetSchema asks the driver's catalog functions (SQLTables, SQLColumns) through unixODBC.
// Everything else is the System.Data.Odbc connection it wraps.
using System;
using System.Data;
using System.Data.Common;
using System.Data.Odbc;
using System.Runtime.InteropServices;
using System.Text;

namespace OdbcCatalog
{
    /// <summary>
    /// GetSchema takes restrictions by position: a null or short array leaves the rest null, and
    /// values past four are dropped. On each call it opens its own driver connection from
    /// ConnectionString and runs the catalog function. It reads every cell as text of at most 4095
    /// bytes and parses DATA_TYPE as short; SQL NULL cells stay DBNull.
    /// </summary>
    public sealed class OdbcCatalogFactory : DbProviderFactory
    {
        public static readonly OdbcCatalogFactory Instance = new OdbcCatalogFactory();
        public override DbConnection CreateConnection() { return new OdbcCatalogConnection(); }
    }

    public class OdbcCatalogConnection : DbConnection
    {
        private readonly OdbcConnection m_oConnection = new OdbcConnection();

        public override string ConnectionString { get { return m_oConnection.ConnectionString; } set { m_oConnection.ConnectionString = value; } }
        public override string Database { get { return m_oConnection.Database; } }
        public override string DataSource { get { return m_oConnection.DataSource; } }
        public override string ServerVersion { get { return m_oConnection.ServerVersion; } }
        public override ConnectionState State { get { return m_oConnection.State; } }
        public override void ChangeDatabase(string databaseName) { m_oConnection.ChangeDatabase(databaseName); }
        public override void Open() { m_oConnection.Open(); }
        public override void Close() { m_oConnection.Close(); }
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) { return m_oConnection.BeginTransaction(isolationLevel); }
        protected override DbCommand CreateDbCommand() { return m_oConnection.CreateCommand(); }
        protected override void Dispose(bool disposing) { if (disposing) m_oConnection.Dispose(); base.Dispose(disposing); }

        public override DataTable GetSchema(string collectionName) { return GetSchema(collectionName, new string[0]); }

        /// <summary>Restrictions as the .NET ODBC provider takes them: catalog, schema, table (, column).</summary>
        public override DataTable GetSchema(string collectionName, string[] restrictionValues)
        {
            string[] r = new string[4];
            Array.Copy(restrictionValues ?? new string[0], r, Math.Min(4, (restrictionValues ?? new string[0]).Length));
            // The .NET Framework's OdbcConnection also serves MetaDataCollections, DataTypes,
            // Restrictions, Indexes, Procedures and other collections. Here only these three
            // exist, and any other name throws ArgumentException.
            switch (collectionName.ToUpperInvariant())
            {
                case "TABLES": return Catalog(h => SQLTables(h, r[0], Len(r[0]), r[1], Len(r[1]), r[2], Len(r[2]), "TABLE", Len("TABLE")), TableColumns);
                case "VIEWS": return Catalog(h => SQLTables(h, r[0], Len(r[0]), r[1], Len(r[1]), r[2], Len(r[2]), "VIEW", Len("VIEW")), TableColumns);
                case "COLUMNS": return Catalog(h => SQLColumns(h, r[0], Len(r[0]), r[1], Len(r[1]), r[2], Len(r[2]), r[3], Len(r[3])), ColumnColumns);
                default: throw new ArgumentException("Schema collection " + collectionName + " is not supported.");
            }
        }

        private static readonly string[] TableColumns = { "TABLE_CAT", "TABLE_SCHEM", "TABLE_NAME", "TABLE_TYPE", "REMARKS" };
        /// <summary>
        /// Columns gives only these six columns; the .NET Framework's Columns collection also has
        /// size, precision, nullability, default and ordinal columns.
        /// </summary>
        private static readonly string[] ColumnColumns = { "TABLE_CAT", "TABLE_SCHEM", "TABLE_NAME", "COLUMN_NAME", "DATA_TYPE", "TYPE_NAME" };

        private DataTable Catalog(Func<IntPtr, short> query, string[] astrColumns)
        {
            DataTable oTable = new DataTable();
            foreach (string strColumn in astrColumns)
                oTable.Columns.Add(strColumn, strColumn == "DATA_TYPE" ? typeof(short) : typeof(string));
            IntPtr hEnv, hDbc, hStmt;
            Check(SQLAllocHandle(1, IntPtr.Zero, out hEnv), "SQLAllocHandle");
            try
            {
                SQLSetEnvAttr(hEnv, 200, (IntPtr)3, 0);
                Check(SQLAllocHandle(2, hEnv, out hDbc), "SQLAllocHandle");
                try
                {
                    short nOut;
                    Check(SQLDriverConnect(hDbc, IntPtr.Zero, ConnectionString, -3, null, 0, out nOut, 0), "SQLDriverConnect");
                    Check(SQLAllocHandle(3, hDbc, out hStmt), "SQLAllocHandle");
                    Check(query(hStmt), "catalog function");
                    byte[] abBuffer = new byte[4096];
                    while (SQLFetch(hStmt) == 0)
                    {
                        DataRow oRow = oTable.NewRow();
                        for (int i = 0; i < astrColumns.Length; i++)
                        {
                            IntPtr nLength;
                            if (SQLGetData(hStmt, (ushort)(i + 1), 1, abBuffer, (IntPtr)abBuffer.Length, out nLength) != 0 || (long)nLength < 0) continue;
                            string strValue = Encoding.UTF8.GetString(abBuffer, 0, (int)Math.Min((long)nLength, abBuffer.Length - 1));
                            oRow[i] = astrColumns[i] == "DATA_TYPE" ? (object)short.Parse(strValue) : strValue;
                        }
                        oTable.Rows.Add(oRow);
                    }
                    SQLFreeHandle(3, hStmt);
                    SQLDisconnect(hDbc);
                }
                finally { SQLFreeHandle(2, hDbc); }
            }
            finally { SQLFreeHandle(1, hEnv); }
            return oTable;
        }

        private static short Len(string s) { return (short)(s == null ? 0 : -3); }

        private static void Check(short nResult, string strFunction)
        {
            if (nResult != 0 && nResult != 1) throw new InvalidOperationException("ODBC " + strFunction + " failed (" + nResult + ").");
        }

        private const string Odbc = "odbc32.dll";
        [DllImport(Odbc)] private static extern short SQLAllocHandle(short nType, IntPtr hInput, out IntPtr hOutput);
        [DllImport(Odbc)] private static extern short SQLSetEnvAttr(IntPtr hEnv, int nAttribute, IntPtr nValue, int nLength);
        [DllImport(Odbc, CharSet = CharSet.Ansi)] private static extern short SQLDriverConnect(IntPtr hDbc, IntPtr hWnd, string strIn, short nIn, StringBuilder oOut, short nOutMax, out short nOut, ushort nCompletion);
        [DllImport(Odbc, CharSet = CharSet.Ansi)] private static extern short SQLTables(IntPtr hStmt, string strCatalog, short n1, string strSchema, short n2, string strTable, short n3, string strType, short n4);
        [DllImport(Odbc, CharSet = CharSet.Ansi)] private static extern short SQLColumns(IntPtr hStmt, string strCatalog, short n1, string strSchema, short n2, string strTable, short n3, string strColumn, short n4);
        [DllImport(Odbc)] private static extern short SQLFetch(IntPtr hStmt);
        [DllImport(Odbc)] private static extern short SQLGetData(IntPtr hStmt, ushort nColumn, short nTargetType, byte[] abBuffer, IntPtr nBufferLength, out IntPtr nLength);
        [DllImport(Odbc)] private static extern short SQLDisconnect(IntPtr hDbc);
        [DllImport(Odbc)] private static extern short SQLFreeHandle(short nType, IntPtr hHandle);
    }
}
