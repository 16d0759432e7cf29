// Stand-in for the admin database's object layer (Galtarix.AbsDB): document classes, their
// index fields and validation plug-in associations, read from the site's database (db/028_*.sql)
// through the IKdoLib stand-in; an association's edits are written back in the session's
// transaction.
using System;
using System.Collections;
using System.Collections.Generic;
using Galtarix.IKdoLib;

namespace Galtarix.AbsDB
{
    public enum AbsCollType
    {
        AbsCollTypeDefault = 0,
        AbsCollTypeOrdered = 1
    }

    public interface AbsOpsSession
    {
        AbsDocumentDef GetDocumentDef(string strName);
    }

    public class AbsOpsSessionClass : AbsOpsSession
    {
        private IKdoDatabase m_oDatabase;

        public AbsDocumentDef GetDocumentDef(string strName)
        {
            if (m_oDatabase == null)
            {
                m_oDatabase = new KdoDatabaseClass();
                m_oDatabase.Open();
            }
            KdoCommand oCommand = m_oDatabase.GetNewCommand("qryDocumentDef_FromName", CommandType.kdoCmdStoredProcedure);
            oCommand.AddParameter("Name", strName, 0);
            KdoRecordset oRecordset = oCommand.OpenRecordset();
            if (oRecordset.EOF) throw new ArgumentException("No document class " + strName);
            return new AbsDocumentDefClass(m_oDatabase, oRecordset.get_FieldValueLong("DocDefID"), oRecordset.get_FieldValueString("Name"));
        }
    }

    public interface AbsDocumentDef
    {
        string Name { get; }
        AbsIndexFieldColl GetIndexFieldColl(int nDepth, AbsCollType eType);
        AbsValidationPlugInAssocColl GetValidationPlugInAssocColl(int nDepth, AbsCollType eType);
    }

    public class AbsDocumentDefClass : AbsDocumentDef
    {
        private readonly IKdoDatabase m_oDatabase;
        private readonly int m_nID;

        internal AbsDocumentDefClass(IKdoDatabase oDatabase, int nID, string strName)
        {
            m_oDatabase = oDatabase;
            m_nID = nID;
            Name = strName;
        }

        public string Name { get; }

        private KdoRecordset Query(string strQuery)
        {
            KdoCommand oCommand = m_oDatabase.GetNewCommand(strQuery, CommandType.kdoCmdStoredProcedure);
            oCommand.AddParameter("DocDefID", m_nID, 0);
            return oCommand.OpenRecordset();
        }

        public AbsIndexFieldColl GetIndexFieldColl(int nDepth, AbsCollType eType)
        {
            var oColl = new AbsIndexFieldCollClass();
            for (KdoRecordset oRecordset = Query("qryIndexFields_FromDocDef"); !oRecordset.EOF; oRecordset.MoveNext())
                oColl.Items.Add(new AbsIndexFieldClass(oRecordset.get_FieldValueString("Name")));
            return oColl;
        }

        public AbsValidationPlugInAssocColl GetValidationPlugInAssocColl(int nDepth, AbsCollType eType)
        {
            var oColl = new AbsValidationPlugInAssocCollClass();
            for (KdoRecordset oRecordset = Query("qryValPlugInAssoc_FromDocDef"); !oRecordset.EOF; oRecordset.MoveNext())
                oColl.Items.Add(new AbsValidationPlugInAssocClass(m_oDatabase, oRecordset, this));
            return oColl;
        }
    }

    public interface AbsIndexFieldColl : IEnumerable { }

    public class AbsIndexFieldCollClass : AbsIndexFieldColl
    {
        internal readonly List<AbsIndexField> Items = new List<AbsIndexField>();
        public IEnumerator GetEnumerator() { return Items.GetEnumerator(); }
    }

    public interface AbsIndexField
    {
        string Name { get; }
    }

    public class AbsIndexFieldClass : AbsIndexField
    {
        internal AbsIndexFieldClass(string strName) { Name = strName; }
        public string Name { get; }
    }

    public interface AbsValidationPlugInAssocColl : IEnumerable { }

    public class AbsValidationPlugInAssocCollClass : AbsValidationPlugInAssocColl
    {
        internal readonly List<AbsValidationPlugInAssoc> Items = new List<AbsValidationPlugInAssoc>();
        public IEnumerator GetEnumerator() { return Items.GetEnumerator(); }
    }

    public interface AbsValidationPlugIn
    {
        string SetupProgID { get; }
        string RuntimeProgID { get; }
    }

    public class AbsValidationPlugInClass : AbsValidationPlugIn
    {
        internal AbsValidationPlugInClass(string strSetupProgID, string strRuntimeProgID)
        {
            SetupProgID = strSetupProgID;
            RuntimeProgID = strRuntimeProgID;
        }
        public string SetupProgID { get; }
        public string RuntimeProgID { get; }
    }

    public interface AbsValidationPlugInAssoc
    {
        int ValidationPlugInAssocID { get; }
        string Name { get; set; }
        int RuntimeEventsCaught { get; set; }
        string ProcessOnlyIndexFieldName { get; set; }
        string CustomStorageString { get; set; }
        AbsValidationPlugIn ValidationPlugIn { get; }
        AbsDocumentDef DocumentDef { get; }
    }

    /// <summary>One association row; each edit is written to the row at once.</summary>
    public class AbsValidationPlugInAssocClass : AbsValidationPlugInAssoc
    {
        private readonly IKdoDatabase m_oDatabase;
        private readonly int m_nDocDefID;
        private AbsDocumentDef m_oDocumentDef;
        private string m_strName, m_strProcessOnly, m_strCustom;
        private int m_nEvents;

        internal AbsValidationPlugInAssocClass(IKdoDatabase oDatabase, KdoRecordset oRow, AbsDocumentDef oDocumentDef = null)
        {
            m_oDatabase = oDatabase;
            m_oDocumentDef = oDocumentDef;
            ValidationPlugInAssocID = oRow.get_FieldValueLong("ValidationPlugInAssocID");
            m_nDocDefID = oRow.get_FieldValueLong("DocDefID");
            m_strName = oRow.get_FieldValueString("Name");
            m_nEvents = oRow.get_FieldValueLong("RuntimeEventsCaught");
            m_strProcessOnly = oRow.get_FieldValueString("ProcessOnlyIndexFieldName");
            m_strCustom = oRow.get_FieldValueString("CustomStorageString");
            ValidationPlugIn = new AbsValidationPlugInClass(oRow.get_FieldValueString("SetupProgID"), oRow.get_FieldValueString("RuntimeProgID"));
        }

        public int ValidationPlugInAssocID { get; }
        public AbsValidationPlugIn ValidationPlugIn { get; }
        public string Name { get { return m_strName; } set { m_strName = value; Write(); } }
        public int RuntimeEventsCaught { get { return m_nEvents; } set { m_nEvents = value; Write(); } }
        public string ProcessOnlyIndexFieldName { get { return m_strProcessOnly; } set { m_strProcessOnly = value; Write(); } }
        public string CustomStorageString { get { return m_strCustom; } set { m_strCustom = value; Write(); } }

        public AbsDocumentDef DocumentDef
        {
            get
            {
                if (m_oDocumentDef == null)
                {
                    KdoCommand oCommand = m_oDatabase.GetNewCommand("qryDocumentDef_FromID", CommandType.kdoCmdStoredProcedure);
                    oCommand.AddParameter("DocDefID", m_nDocDefID, 0);
                    KdoRecordset oRow = oCommand.OpenRecordset();
                    m_oDocumentDef = new AbsDocumentDefClass(m_oDatabase, m_nDocDefID, oRow.get_FieldValueString("Name"));
                }
                return m_oDocumentDef;
            }
        }

        private void Write()
        {
            KdoCommand oCommand = m_oDatabase.GetNewCommand("procUpdateValPlugInAssoc", CommandType.kdoCmdStoredProcedure);
            oCommand.AddParameter("Name", m_strName, 0);
            oCommand.AddParameter("RuntimeEventsCaught", m_nEvents, 0);
            oCommand.AddParameter("ProcessOnlyIndexFieldName", m_strProcessOnly ?? "", 0);
            oCommand.AddParameter("CustomStorageString", m_strCustom ?? "", 0);
            oCommand.AddParameter("ValidationPlugInAssocID", ValidationPlugInAssocID, 0);
            oCommand.Execute(false);
        }
    }
}
