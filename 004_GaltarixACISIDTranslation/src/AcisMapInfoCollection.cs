using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.IDTranslation
{
    /// <summary>
    /// An ACIS Map Info Collection
    /// </summary>
    [Serializable]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("D0D2977B-918E-4d4f-A494-9D2905818E4F")]
    [ComVisible(true)]
    public class AcisMapInfoCollection : DictionaryBase, IAcisMapInfoCollection
    {
        #region IAcisMapInfoCollection Members

        /// <summary>
        /// Adds an ACIS Id Map info object to the collection.
        /// </summary>
        /// <param name="strBatchDefGuid"></param>
        /// <param name="strTable"></param>
        /// <param name="strColumn"></param>
        /// <param name="nOriginalValue"></param>
        /// <param name="nNewValue"></param>
        public void AddIdMapInfo(string strBatchDefGuid, string strTable, string strColumn, int nOriginalValue, int nNewValue)
        {
            // Table, column and batch GUID must not be null, because building the key lowercases
            // them.
            IAcisIdMapInfo oAcisMapInfo = new AcisIdMapInfo(strBatchDefGuid, strTable, strColumn, nOriginalValue, nNewValue);
            string strKey = this.GenerateKeyForAcisMapInfo(oAcisMapInfo);
            // The indexer replaces an existing entry with the same key instead of throwing, so a
            // duplicate original ID keeps the last pair.
            this.Dictionary[strKey] = oAcisMapInfo;
        }

        /// <summary>
        /// Get enumerator for the collection.
        /// </summary>
        /// <returns></returns>
        public new IEnumerator GetEnumerator()
        {
            // The values returned will be cast to the IAcisIdMapInfo interface
            return this.Dictionary.Values.GetEnumerator();
        }

        /// <summary>
        /// Gets the map info object by looking up the new id.
        /// </summary>
        /// <param name="strBatchDefGuid"></param>
        /// <param name="strTable"></param>
        /// <param name="strColumn"></param>
        /// <param name="nNewId"></param>
        /// <returns></returns>
        internal IAcisIdMapInfo GetMapInfoByNewID(string strBatchDefGuid, string strTable, string strColumn, int nNewId)
        {
            // Linear scan: cost grows with the number of pairs for each lookup.
            foreach (IAcisIdMapInfo oAcisMapInfo in this)
            {
                // Matching ignores case to agree with the lowercased keys; GUID text must still
                // use the same brace style to match.
                if (string.Compare(oAcisMapInfo.BatchDefGUID, strBatchDefGuid, StringComparison.OrdinalIgnoreCase) == 0 
                    && string.Compare(oAcisMapInfo.TableName, strTable, StringComparison.OrdinalIgnoreCase) == 0
                    && string.Compare(oAcisMapInfo.ColumnName, strColumn, StringComparison.OrdinalIgnoreCase) == 0
                    && oAcisMapInfo.NewID == nNewId)
                {
                    return oAcisMapInfo;
                }
            }
            return null;
        }

        /// <summary>
        /// Gets the map info object by looking up the original id.
        /// </summary>
        /// <param name="strBatchDefGuid"></param>
        /// <param name="strTable"></param>
        /// <param name="strColumn"></param>
        /// <param name="nOriginalId"></param>
        /// <returns></returns>
        internal IAcisIdMapInfo GetMapInfoByOriginalID(string strBatchDefGuid, string strTable, string strColumn, int nOriginalId)
        {
            string strKey = GenerateKeyForAcisMapInfo(strBatchDefGuid, strTable, strColumn, nOriginalId);
            // Returns null for a missing key, since the Hashtable indexer does not throw.
            return (IAcisIdMapInfo)this.Dictionary[strKey];
        }
        #endregion IAcisMapInfoCollection Members

        #region DictionaryBase overrides

        /// <summary>
        /// Overrided for dictionary validation.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="oValue"></param>
        protected override void OnInsert(object key, object oValue)
        {
            // Rejects any value that is not an IAcisIdMapInfo, so enumeration can always cast each
            // value to it.
            this.ValidateValue(oValue);
        }

        /// <summary>
        /// Overrided for dictionary validation.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="oValue"></param>
        protected override void OnRemove(object key, object oValue)
        {
            this.ValidateValue(oValue);
        }

        /// <summary>
        /// Overrided for dictionary validation.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="oOldValue"></param>
        /// <param name="oNewValue"></param>
        protected override void OnSet(object key, object oOldValue, object oNewValue)
        {
            this.ValidateValue(oNewValue);
        }

        /// <summary>
        /// Overrided for dictionary validation.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="oValue"></param>
        protected override void OnValidate(object key, object oValue)
        {
            this.ValidateValue(oValue);
        }

        #endregion DictionaryBase Overrides

        #region Private Methods

        private void ValidateValue(object oValue)
        {
            IAcisIdMapInfo oAcisMapInfo = oValue as IAcisIdMapInfo;
            if (oAcisMapInfo == null)
            {
                throw new ArgumentException("IAcisIdMapInfo expected", "oValue");
            }
        }

        private string GenerateKeyForAcisMapInfo(IAcisIdMapInfo oAcisMapInfo)
        {
            return GenerateKeyForAcisMapInfo(oAcisMapInfo.BatchDefGUID, oAcisMapInfo.TableName, oAcisMapInfo.ColumnName, oAcisMapInfo.OriginalID);
        }

        /// <summary>
        /// Example: "{ABC}", "Doc", "Id", 7 gives "{abc}:doc:id:OriginalID=7". A table or column
        /// name containing ':' could make two different entries share a key.
        /// </summary>
        private static string GenerateKeyForAcisMapInfo(string strBatchDefGuid, string strTableName, string strColumnName, int nOriginalID)
        {
            // The new id is ignored because it is not unique.
            // Two different original IDs could map to the same new ID.
            return string.Format("{0}:{1}:{2}:OriginalID={3}", strBatchDefGuid.ToLowerInvariant(), strTableName.ToLowerInvariant(), strColumnName.ToLowerInvariant(), nOriginalID);
        }
        #endregion Private Methods
    }
}
