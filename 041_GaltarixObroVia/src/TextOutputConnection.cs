/*
 * Writes DB2 statements to a script file instead of executing them. The static constructor appends
 * a header once per application domain, before any instance is used. ExecuteNonQuery appends each
 * statement the helper accepts, followed by a '/' line. Reader queries are first offered to the
 * helper and otherwise run on the base connection.
 */
using Galtarix.IObroVia;
using System;

namespace Galtarix.ObroVia
{
	namespace Dbms.IbmDb2
	{
		internal class TextOutputConnection : Connection
		{
			static TextOutputConnection()
			{
				// Open the output file
				using (System.IO.StreamWriter oWriter = new System.IO.StreamWriter(TextOutputUtility.TextOutputFile, true))
				{
					// This sets '/' as the statement terminator, matching the '/' line written
					// after every statement.
					oWriter.WriteLine("--#SET TERMINATOR /");
					oWriter.WriteLine("------------------------------------------------------------------------");
					oWriter.WriteLine("--");
					oWriter.WriteLine("-- This file is generated to be run in the IBM DATA STUDIO utility.");
					oWriter.WriteLine("-- You will have to select the '/' for statement terminator and configure the script");
					oWriter.WriteLine("-- for running in mode 'Commit at completion of script' on success and 'Stop and Roll Back' on error.");
					oWriter.WriteLine("-- If not, the generated commands will not be executed within a transaction as expected.");
					oWriter.WriteLine("--");
					oWriter.WriteLine("------------------------------------------------------------------------\n");
					oWriter.WriteLine("/");
					oWriter.Flush();
				}
			}
			// static constructor

			TextOutputUtility m_oUtility = new TextOutputUtility(TextOutputUtility.DBMS.IBMDB2);

			/// <summary>Constructor</summary>
			/// <param name="strConnectionString">Database connection string</param>
			/// <param name="nCommandTimeout">Command timeout</param>
			public TextOutputConnection(
				string strConnectionString,
				int nCommandTimeout)
				: base(strConnectionString, nCommandTimeout) {
			}
			// Constructor

			protected override int ExecuteNonQuery(string strSQL)
			{
				strSQL = strSQL.Trim();
				// A statement the helper does not accept is not written, yet the method still
				// returns 0.
				if (m_oUtility.AnalyzeExecuteNonQuery(strSQL))
				{
					// Open the output file
					using (System.IO.StreamWriter oWriter = new System.IO.StreamWriter(TextOutputUtility.TextOutputFile, true))
					{
						// A trailing semicolon is removed because '/' ends the statement instead.
						// The earlier Trim lets the semicolon be found even when the text had
						// trailing whitespace.
						if (strSQL.EndsWith(";")) { strSQL = strSQL.Substring(0, strSQL.Length - 1); }
						oWriter.WriteLine(strSQL);
						oWriter.WriteLine("/");
						oWriter.Flush();
					}
				}

				// Nothing is executed, so zero affected rows is reported.
				return 0;
			}

			public override IDorvolinDataReader ConnectionGetDataReader(string strSQL)
			{
				strSQL = strSQL.Trim();
				IDorvolinDataReader oReader = m_oUtility.AnalyzeConnectionGetDataReader(strSQL);
				// A reader from the helper is returned as is. Only a null result sends the query
				// to the base connection.
				if (oReader != null) {
					return oReader;
				}
				return base.ConnectionGetDataReader(strSQL);
			}
		}
	}
}
