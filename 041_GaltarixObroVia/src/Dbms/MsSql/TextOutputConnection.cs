/*
 * Turns database writes into a SQLCMD script instead of running them. The static constructor
 * appends a header to TextOutputUtility.TextOutputFile, and ExecuteNonQuery appends each accepted
 * statement followed by GO. Reads go to the real connection unless TextOutputUtility supplies a
 * reader.
 */
using System;
using System.IO;
using Galtarix.RENLETEC.Log;
using Galtarix.IObroVia;
using Galtarix.ObroVia;

namespace Galtarix.ObroVia.Dbms.MsSql
{
    internal class TextOutputConnection : Connection 
    {
        /// <summary>
        /// Runs once per application domain, before the first use of the type, and appends to any
        /// existing file rather than replacing it.
        /// </summary>
        static TextOutputConnection()
        {
            using (StreamWriter writer = new StreamWriter(TextOutputUtility.TextOutputFile, true))
            {
                writer.WriteLine(":ON ERROR EXIT");
                writer.WriteLine("------------------------------------------------------------------------");
                writer.WriteLine("--");
                writer.WriteLine("-- This file is generated to be run in the Microsoft SQL Server Management Studio with the SQLCMD mode enabled.");
                writer.WriteLine("-- If the SQLCMD mode is disabled, the generated commands will not be executed within a transaction as expected.");
                writer.WriteLine("--");
                writer.WriteLine("------------------------------------------------------------------------\n");
                writer.Flush();
            }
        }

        private TextOutputUtility m_oUtility = new TextOutputUtility(TextOutputUtility.DBMS.MSSQL);

        public TextOutputConnection(int nCommandTimeout) : base(nCommandTimeout)
        {
        }

        public TextOutputConnection(string strConnectionString, int nCommandTimeout) : base(strConnectionString, nCommandTimeout)
        {
        }

        protected override int ExecuteNonQuery(string strSQL)
        {
            int rowsAffected = 0;

            strSQL = strSQL.Trim();

            // AnalyzeExecuteNonQuery decides whether the statement is written at all; statements
            // containing the EXECUTE AS USER clause checked below are dropped as well.
            if (m_oUtility.AnalyzeExecuteNonQuery(strSQL))
            {
                if (!strSQL.Contains("EXECUTE AS USER='KCSystemDbUser'"))
                {
                    using (System.IO.StreamWriter writer = new System.IO.StreamWriter(TextOutputUtility.TextOutputFile, true))
                    {
                        writer.WriteLine(strSQL);
                        writer.WriteLine("GO");
                        writer.Flush();
                    }
                }
            }
            
            // No statement is executed here, so the reported row count is 0 in every case.
            return rowsAffected;
        }
    
        public override IDorvolinDataReader ConnectionGetDataReader(string strSQL)  
        {
            strSQL = strSQL.Trim();

            // Special case for SP payload that actually returns something
            IDorvolinDataReader reader = m_oUtility.AnalyzeConnectionGetDataReader(strSQL);

            // A non-null reader from the utility answers the query without touching the database.
            if (reader != null)
                return reader;

            return base.ConnectionGetDataReader(strSQL);
        }
    }
}
