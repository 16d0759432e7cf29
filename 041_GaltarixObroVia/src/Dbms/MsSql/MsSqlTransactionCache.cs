/*
 * Extends the multi-transaction cache so that statements with embedded output parameters are
 * cached as formatted procedure calls and hold the cache until a commit. PreProcessStatement sets
 * IsWaitingForCommit, and FlushTransactionCache refuses to flush while it is set and no commit has
 * occurred. InitTransactionCache clears it.
 */
using System;
using System.Data;
using System.Linq;
using Galtarix.IObroVia;
using Galtarix.ObroVia;
using Galtarix.RENLETEC.Log;

namespace Galtarix.ObroVia.Dbms.MsSql
{
    internal class MsSqlTransactionCache : ObroViaMultiTransactionCache
    {
        private bool m_bIsWaitingForCommit = false;

        public MsSqlTransactionCache(IDorvolinConnectionMethods oConnectionMethods, string strBatchDelimiter) : base(oConnectionMethods, strBatchDelimiter)
        {
            m_bIsWaitingForCommit = false;
        }

        /// <summary>
        /// Moniters if the CommandCache is in a mode that can NOT be flushed until after the Commit has occurred.
        /// </summary>
        public override bool IsWaitingForCommit
        {
            get { return m_bIsWaitingForCommit; }
            set { m_bIsWaitingForCommit = value; }
        }

        public override void InitTransactionCache()
        {
            base.InitTransactionCache();

            m_bIsWaitingForCommit = false;
        }

        public override void FlushTransactionCache(string strNextStatement)
        {
            // While waiting and before CommitOccurred, the cached items plus strNextStatement are
            // logged and an error is raised, so base.FlushTransactionCache is not reached.
            if (m_bIsWaitingForCommit && !this.CommitOccurred)
            {
                CaptureLog oLog = new CaptureLog();

                string strLogMessage = Environment.NewLine + string.Join(string.Empty, this.TransactionCacheItems.Select(oItem => oItem.ToString()).ToArray()) + Environment.NewLine + strNextStatement;

                oLog.LogError("Partial flush is not permitted.", 0, 0, (short)ObroViaErrorEnum.OBROVIA_E_ASBUDB_INVALID_FLUSH_ATTEMPT, 0, 0, Environment.NewLine, Environment.StackTrace.ToString(), strLogMessage);

                ObroViaException.Raise(ObroViaErrorEnum.OBROVIA_E_ASBUDB_INVALID_FLUSH_ATTEMPT, strLogMessage);
            }

            base.FlushTransactionCache(strNextStatement);
        }

        protected override bool PreProcessStatement(string strStatement, IDorvolinParameterList oParameterList)
        {
            // Returning false leaves the statement to the base handling; only lists with an
            // embedded output parameter take this path.
            if (!oParameterList.HasEmbededOutputParameter)
                return (false);

            AddProcedureToCache(strStatement, oParameterList);
            m_bIsWaitingForCommit = true;
            return true;
        }

        protected virtual void AddProcedureToCache(string strProcedure, IDorvolinParameterList oParameterList)
        {
            // The cast requires this.Connection to be the MsSql Connection type; any other
            // connection type throws InvalidCastException here.
            string strFormattedProcedure = ((Connection)this.Connection).FormatEmbeddedStoredProcedure(strProcedure, oParameterList);

            AddStatementToCache(strFormattedProcedure, oParameterList);
        }

        private void AddStatementToCache(string strStatement, IDorvolinParameterList oParameterList)
        {
            if (strStatement.Length > 0)
            {
                // TrimEnd with an empty array strips trailing whitespace, so "EXEC p  " with
                // delimiter ";" becomes "EXEC p  ;" while "EXEC p; " is kept as is. Empty
                // statements are skipped entirely.
                if (!strStatement.TrimEnd(new char[] { }).EndsWith(this.Delimiter))
                    strStatement += this.Delimiter;

                TransactionCacheItem oItem = new TransactionCacheItem(strStatement, CommandType.Text, oParameterList);
                AddCachedItem(oItem, false);
                VerifyTransactionCacheSize();
            }
        }
    }
}
