/*
 * Turns provider exceptions into thrown MsSqlException errors. Raise maps a SqlException number to
 * an ObroViaErrorEnum and builds a message from the exception, the failing command and, for
 * inaccessible databases, the other sessions on that database. It then logs deadlocks when
 * configured and throws. An ObroViaException passes through unchanged. RaiseIfNotNetworkIOError
 * uses the same mapping to return quietly on network-class failures so the caller can carry on.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using Galtarix.RENLETEC.Error;
using Galtarix.IObroVia;
using Galtarix.ObroVia;

namespace Galtarix.ObroVia.Dbms.MsSql
{
    /// <summary>
    /// Wraps provider exceptions as product errors, mapping SQL Server error numbers to
    /// ObroViaErrorEnum values.
    /// </summary>
    internal class MsSqlException : ObroViaException
    {
        public MsSqlException(ObroViaErrorEnum eError, string strMessage, string strSource, string strStackTrace)
            : base(eError, strMessage, strSource, strStackTrace)
        {
        }

        /// <summary>
        /// Passes no connection and no command, so the message carries only the exception text and
        /// its number.
        /// </summary>
        internal static void Raise(ObroViaErrorEnum eObroViaErrorEnum, Exception oException)
        {
            MsSqlException.Raise(eObroViaErrorEnum, oException, null, null);
        }

        /// <summary>
        /// Without a connection the session listing for inaccessible databases is never built; only
        /// the SQL line number and command text are added.
        /// </summary>
        internal static void Raise(ObroViaErrorEnum eObroViaErrorEnum, Exception oException, IDbCommand oCommand)
        {
            MsSqlException.Raise(eObroViaErrorEnum, oException, null, oCommand);
        }

        /// <summary>
        /// Always throws. An ObroViaException is rethrown as is, so it is not wrapped a second
        /// time. Any other exception is mapped, described, logged if it is deadlock 1205, and
        /// thrown as MsSqlException carrying the original Source and StackTrace text.
        /// </summary>
        internal static void Raise(ObroViaErrorEnum eObroViaErrorEnum, Exception oException, IDorvolinConnection oConnection, IDbCommand oCommand)
        {
            if (oException is ObroViaException)
                throw oException;

            ObroViaErrorEnum eFinalError = MsSqlException.GetObroViaErrorEnum(oException, eObroViaErrorEnum);
            string strMessage = BuildErrorMessage(eFinalError, oException, oConnection, oCommand);

            LogDeadlockError(oException, strMessage);

            throw new MsSqlException(eFinalError, strMessage, oException.Source, oException.StackTrace);
        }

        internal static void RaiseIfNotNetworkIOError(ObroViaErrorEnum eObroViaErrorEnum, Exception oException)
        {
            // Returns without throwing only when the mapped error is DORVOLIN_E_NETWORK_IO. A
            // non-SQL exception keeps the default, so passing DORVOLIN_E_NETWORK_IO as the default
            // also suppresses it.
            ObroViaErrorEnum eFinalError = GetObroViaErrorEnum(oException, eObroViaErrorEnum);

            if (eFinalError != ObroViaErrorEnum.DORVOLIN_E_NETWORK_IO)
                Raise(eObroViaErrorEnum, oException);
        }

        /// <summary>
        /// Only SqlException.Number is consulted; numbers not listed and every other exception type
        /// return eDefaultError unchanged.
        /// </summary>
        private static ObroViaErrorEnum GetObroViaErrorEnum(Exception oException, ObroViaErrorEnum eDefaultError)
        {
            ObroViaErrorEnum eFinalError = eDefaultError;

            if (oException is SqlException)
            {
                SqlException exSQL = (SqlException)oException;

                switch (exSQL.Number)
                {
                    case 2627:
                    case 2601:
                        eFinalError = ObroViaErrorEnum.OBROVIA_E_UNIQUE_ERROR;
                        break;

                    case 547:
                    case 11011:
                    case 11040:
                        eFinalError = ObroViaErrorEnum.OBROVIA_E_FOREIGN_ERROR;
                        break;

                    case 18456:         // Security error - mixed mode / login
                        eFinalError = ObroViaErrorEnum.CUSTOM_OBROVIA_E_SECURITY_ERROR;
                        break;

                    case 3021:
                    case 226:
                        eFinalError = ObroViaErrorEnum.OBROVIA_E_MSGSQL_OSQL_ACCESS_ERROR;
                        break;

                    case 1222:
                        eFinalError = ObroViaErrorEnum.OBROVIA_E_DEADLOCK_LOCKREQ_ERROR;
                        break;

                    case 3902:
                    case 3903:
                        eFinalError = ObroViaErrorEnum.OBROVIA_E_DATABASE_TRANS_CON_ERROR;
                        break;

                    case 3702:
                    case 5070:
                        eFinalError = ObroViaErrorEnum.OBROVIA_E_DB_NOT_ACCESSIBLE;
                        break;

                    case -2:
                    case -1:
                    case 0:
                    case 2:
                    case 11:
                    case 17:
                    case 53:
                    case 64:
                    case 233:
                    case 601:
                    case 605:
                    case 976:
                    case 983:
                    // 1205 is grouped with the network failures, so RaiseIfNotNetworkIOError lets
                    // it pass silently, while Raise still sends it to LogDeadlockError.
                    case 1205:          // deadlock
                    case 1326:
                    case 3971:
                    case 3981:
                    case 3989:
                    case 4060:
                    case 6002:
                    case 6005:
                    case 8645:
                    case 10054:         // An existing connection was forcibly closed by the remote host.
                    case 10055:         // No buffer space is available.
                    case 10065:         // No route to the host.
                        eFinalError = ObroViaErrorEnum.DORVOLIN_E_NETWORK_IO;
                        break;
                }
            }

            return eFinalError;
        }

        private static string BuildErrorMessage(ObroViaErrorEnum eObroViaErrorEnum, Exception oException, IDorvolinConnection oConnection, IDbCommand oCommand)
        {
            // Example for SqlException 547 with a command: the exception text, then " (547) ", a
            // newline with "(Line: n) ", and a newline with the command text in parentheses.
            string strErrorMessage = oException.Message;
            if (oException is SqlException)
                strErrorMessage += " (" + ((SqlException)oException).Number + ") ";
            else if (oException is DorvolinException)
                strErrorMessage += " (" + ((DorvolinException)oException).Error + ") ";

            if (oCommand != null)
            {
                if (oException is SqlException)
                    strErrorMessage += "\n(Line: " + ((SqlException)oException).LineNumber + ") ";
                strErrorMessage += "\n(" + oCommand.CommandText + ")";
            }

            // Runs only for OBROVIA_E_DB_NOT_ACCESSIBLE with a live connection. The server version
            // selects which catalog to query, and the message is replaced by the list of other
            // sessions; if no session qualifies, the result is an empty string.
            if ((oConnection != null) && (eObroViaErrorEnum == ObroViaErrorEnum.OBROVIA_E_DB_NOT_ACCESSIBLE))
            {
                IDorvolinDataReader oReader = oConnection.GetDataReader("SELECT @@version");
                string strDBVersion = string.Empty;
                // Stays false when the version reader is empty or parsing fails, which selects the
                // sysprocesses query.
                bool bIsSQL2012 = false;
                if (!oReader.IsEOF())
                    strDBVersion = (string)oReader.GetFieldValue(0);

                oReader.CloseReader();

                try
                {
                    if (!string.IsNullOrEmpty(strDBVersion))
                    {
                        // Takes the text after the first hyphen and its leading number: "Edition -
                        // 11.0.5058.0 (X64)" gives 11, so the newer catalog views are queried. A
                        // missing hyphen or a non-number throws into the catch and leaves the
                        // older query.
                        string strNumber = strDBVersion.Split('-')[1].Trim();
                        int version = int.Parse(strNumber.Split('.')[0]);
                        bIsSQL2012 = (version >= 11);
                    }
                }
                catch (Exception)
                {
                    // We did not manage to parse the version answer. Go on as if we are using an old DBMS version.
                }

                StringBuilder oBuilder = new StringBuilder();
                string strDbName = oConnection.Name;
                string strSQL = "";
                // Doubling single quotes lets a name such as O'Neil sit inside the quoted literal
                // as O''Neil; a null name becomes an empty string.
                string strQuotedDbName = (strDbName ?? string.Empty).Replace("'", "''");

                // Extract information about each process or session connected to the database.
                if (bIsSQL2012)
                {
                    strSQL = string.Format(@"SELECT DISTINCT es.host_name, es.program_name " +
                                @" FROM sys.dm_exec_sessions es " +
                                @"   INNER JOIN sys.databases d on d.database_id = es.database_id " +
                                @" WHERE d.name='{0}' AND es.session_id<>@@SPID " +
                                @" ORDER BY es.host_name;", strQuotedDbName);
                }
                else
                {
                    strSQL = string.Format(@"SELECT DISTINCT p.hostname, p.program_name FROM master.dbo.sysprocesses p " +
                                           "\tJOIN master.dbo.sysdatabases d ON p.dbid=d.dbid WHERE d.name='{0}' AND p.spid<>@@SPID " +
                                           @"ORDER BY p.hostname", strQuotedDbName);
                }
                oReader = oConnection.GetDataReader(strSQL);
                // Two blank lines lead the list only when at least one row came back, even if
                // every row is later skipped.
                if (!oReader.IsEOF())
                {
                    oBuilder.Append(Environment.NewLine);
                    oBuilder.Append(Environment.NewLine);
                }

                while (!oReader.IsEOF())
                {
                    string strClientMachineName = oReader.GetFieldValue(0).ToString().Trim();
                    string strApplicationName = oReader.GetFieldValue(1).ToString().Trim();

                    // Skip process information if there is no name or other identification information.
                    if (!string.IsNullOrEmpty(strClientMachineName) && !string.IsNullOrEmpty(strApplicationName))
                    {
                        oBuilder.AppendFormat("{0} ({1})", strApplicationName, strClientMachineName);
                        oBuilder.Append(Environment.NewLine);
                    }

                    oReader.MoveNextRow();
                }
                oReader.CloseReader();
                // Overwrites the exception text and command details built above.
                strErrorMessage = oBuilder.ToString();
            }

            return strErrorMessage;
        }

        /// <summary>
        /// Method to log deadlock errors.
        /// </summary>
        /// <param name="oException">The exception occurred.</param>
        /// <param name="strMessage">The message that will be logged as part of the error message.</param>
        private static void LogDeadlockError(Exception oException, string strMessage)
        {
            if (oException is SqlException)
            {
                SqlException exSQL = (SqlException)oException;

                //Deadlock Error number for SQL          
                if (exSQL.Number == 1205)
                {
                    // A new DorvolinConfig is built on each 1205 to read LogDeadLockErrors; when
                    // that is off, nothing is logged and Raise still throws.
                    DorvolinConfig oConfig = new DorvolinConfig(DorvolinConfig.ActivationPassword);
                    if (oConfig.LogDeadLockErrors)
                    {
                        DorvolinWorkspace oWorkspace = new DorvolinWorkspace();
                        // Logs through DorvolinWorkspace with 1205 as the error number and the
                        // full built message as its text.
                        oWorkspace.LogError(oException.Source, 0, 0, 1205, 0, 0, strMessage, "", "");
                    }
                }
            }
        }
    }
}
