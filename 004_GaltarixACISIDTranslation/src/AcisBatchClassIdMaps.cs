using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.IDTranslation
{
    /// <summary>
    /// The object model for ACIS Batch Class Id Maps being saved or retrieved.
    /// </summary>
    [Serializable]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("D805D01F-D438-4010-93C6-F01E5C932A42")]
    [ComVisible(true)]
    public class AcisBatchClassIdMaps : IAcisBatchClassIdMaps
    {
        /// <summary>
        /// Holds the pairs of only one batch definition, and AcisIdMap uses the whole object as its
        /// single-entry cache.
        /// </summary>
        private IAcisMapInfoCollection m_oMapColl;
        /// <summary>
        /// Kept as a Guid so comparisons ignore case and brace style; the default value is
        /// Guid.Empty until a GUID is set.
        /// </summary>
        private Guid m_BatchDefGuid;
        
        /// <summary>
        /// Initializes a new instance of the AcisBatchClassIdMaps class.
        /// </summary>
        public AcisBatchClassIdMaps()
        {
            m_oMapColl = new AcisMapInfoCollection();
        }

        /// <summary>
        /// Gets or sets the batch definition GUID. String returned/passed will be in this format: {00000000-0000-0000-0000-000000000000}.
        /// </summary>
        /// <returns>The batch def class GUID</returns>
        public string BatchDefGuid
        {
            // The "B" format gives the braced form, so a GUID set without braces still reads back
            // with them.
            get { return m_BatchDefGuid.ToString("B"); }
            // new Guid throws on null or on text that is not a GUID.
            set { m_BatchDefGuid = new Guid(value); }
        }

        /// <summary>
        /// Gets or sets the collection of map info objects.
        /// </summary>
        /// <returns>The collection of map info objects.</returns>
        public IAcisMapInfoCollection AcisMapInfoCollection
        {
            get { return m_oMapColl; }
            set { m_oMapColl = value; }
        }

        /// <summary>
        /// Indicates whether a given batch definition GUID is the same as the GUID of this object.
        /// </summary>
        /// <param name="strBatchDefGuid">The batch def GUID to compare to.</param>
        /// <returns>True if the given GUID is the same as the object. False if different.</returns>
        public bool IsSameBatchDefGuid(string strBatchDefGuid)
        {
            // Compares parsed values, so "{ABC...}" and "abc..." match; an unparsable string
            // throws instead of returning false.
            return m_BatchDefGuid.Equals(new Guid(strBatchDefGuid));
        }

        /// <summary>
        /// Adds a map info object to the map info collection.
        /// </summary>
        /// <param name="strTable"></param>
        /// <param name="strColumn"></param>
        /// <param name="nOriginalValue"></param>
        /// <param name="nNewValue"></param>
        public void AddIdMapInfo(string strTable, string strColumn, int nOriginalValue, int nNewValue)
        {
            // Stamps each entry with this object's GUID, so entries added before BatchDefGuid is
            // set carry the empty GUID.
            this.AcisMapInfoCollection.AddIdMapInfo(this.BatchDefGuid, strTable, strColumn, nOriginalValue, nNewValue);
        }
    }
}
