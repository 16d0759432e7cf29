using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.IDTranslation
{
    /// <summary>
    /// Holds and object model of the ACIS Id Map Information
    /// </summary>
    [Serializable]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("D879CD43-3B81-4daa-8AA8-EAFEA9CC3141")]
    [ComVisible(true)]
    public class AcisIdMapInfo : IAcisIdMapInfo
    {
        /// <summary>
        /// Plain data holder for one pair; the key used by AcisMapInfoCollection is built from
        /// these values when the pair is added, so setting them afterwards does not update that
        /// key.
        /// </summary>
        private string m_strBatchDefGUID;
        private string m_strTableName;
        private string m_strColumnName;
        /// <summary>
        /// Together with batch GUID, table and column, this forms the collection key, so it must be
        /// unique within those three.
        /// </summary>
        private int m_nOriginalID;
        /// <summary>
        /// Not unique: several original IDs may map to the same new ID.
        /// </summary>
        private int m_nNewID;

        /// <summary>
        /// Creates an ACIS Mapping Info Object.
        /// This stores a mapping between a new id and an original ID.
        /// </summary>
        /// <param name="strBatchDefGuid"></param>
        /// <param name="strTable"></param>
        /// <param name="strColumn"></param>
        /// <param name="nOriginalId"></param>
        /// <param name="nNewId"></param>
        public AcisIdMapInfo(string strBatchDefGuid, string strTable, string strColumn, int nOriginalId, int nNewId)
        {
            m_strBatchDefGUID = strBatchDefGuid;
            m_strTableName = strTable;
            m_strColumnName = strColumn;
            m_nOriginalID = nOriginalId;
            m_nNewID = nNewId;
        }
        /// <summary>
        /// Gets or sets the batch definition GUID
        /// </summary>
        public string BatchDefGUID
        {
            // Stored as given, unlike AcisBatchClassIdMaps, which normalizes to the braced form;
            // the collection matches it ignoring case only.
            get { return m_strBatchDefGUID; }
            set { m_strBatchDefGUID = value; }
        }
        /// <summary>
        /// Gets or sets the table name.
        /// </summary>
        public string TableName
        {
            get { return m_strTableName; }
            set { m_strTableName = value; }
        }
        /// <summary>
        /// Gets or sets the column name.
        /// </summary>
        public string ColumnName
        {
            get { return m_strColumnName; }
            set { m_strColumnName = value; }
        }
        /// <summary>
        /// Gets or sets the original id.
        /// </summary>
        public int OriginalID
        {
            get { return m_nOriginalID; }
            set { m_nOriginalID = value; }
        }
        /// <summary>
        /// Gets or sets the new id.
        /// </summary>
        public int NewID
        {
            get { return m_nNewID; }
            set { m_nNewID = value; }
        }
    }
}
