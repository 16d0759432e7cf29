// Stand-in for the admin database's object layer (Galtarix.AbsDB): the administration module's
// session, which hands its plug-ins the open site database.
using System;
using Galtarix.IKdoLib;

namespace Galtarix.AbsDB
{
    public interface AbsAdminSession
    {
        IKdoDatabase GetKdoDatabase(string strActivate);
        void BeginTransaction();
        void EndTransaction();
        void CancelTransaction();
    }

    public class AbsAdminSessionClass : AbsAdminSession
    {
        /// <summary>The site's database, opened with the caller's activation password.</summary>
        public IKdoDatabase GetKdoDatabase(string strActivate)
        {
            IKdoDatabase oDatabase = new KdoDatabaseClass();
            oDatabase.ActivatePassword = strActivate;
            oDatabase.Open();
            return oDatabase;
        }

        private IKdoDatabase m_oDatabase;

        /// <summary>The session's own open database, where its edits are written.</summary>
        internal IKdoDatabase Database
        {
            get
            {
                if (m_oDatabase == null)
                {
                    m_oDatabase = new KdoDatabaseClass();
                    m_oDatabase.Open();
                }
                return m_oDatabase;
            }
        }

        public void BeginTransaction() { Database.BeginTransaction(); }
        public void EndTransaction() { Database.CommitTransaction(); }
        public void CancelTransaction() { Database.RollbackTransaction(); }

        /// <summary>The host's pick: the association of that name on that document class.</summary>
        public AbsValidationPlugInAssoc GetValidationPlugInAssoc(string strDocumentDef, string strName)
        {
            KdoCommand oCommand = Database.GetNewCommand("qryValPlugInAssoc_FromName", CommandType.kdoCmdStoredProcedure);
            oCommand.AddParameter("DocDefName", strDocumentDef, 0);
            oCommand.AddParameter("Name", strName, 0);
            KdoRecordset oRecordset = oCommand.OpenRecordset();
            if (oRecordset.EOF) throw new ArgumentException("No validation plug-in " + strName + " on document class " + strDocumentDef);
            return new AbsValidationPlugInAssocClass(Database, oRecordset);
        }
    }
}
