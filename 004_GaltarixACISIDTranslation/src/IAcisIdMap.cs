using System.Runtime.InteropServices;

namespace Galtarix.ACIS.IDTranslation
{
    /// <summary>
    /// The ACIS Id Map interface.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Guid("FE87EE3B-367F-43b9-B8D0-18B83756AFC3")]
    public interface IAcisIdMap
    {
        #region Database IDs and Operations

        /// <summary>
        /// Saves the ACIS Id Map objects.
        /// </summary>
        /// <param name="strBatchDefGuid"></param>
        /// <param name="oCollection"></param>
        void SaveIdTranslations(string strBatchDefGuid, IAcisMapInfoCollection oCollection);

        /// <summary>
        /// Saves the ACIS Id Map objects.
        /// </summary>
        /// <param name="oAcisBCIdMaps"></param>
        void SaveAcisBatchClassIdTranslations(IAcisBatchClassIdMaps oAcisBCIdMaps);

        /// <summary>
        /// Returns the ACIS Batch Class Id Maps Specified.
        /// </summary>
        /// <param name="strBatchDefGUID">Determines which Batch Class to retrieve</param>
        /// <returns>A Batch Class ID Map class if found, null if not.</returns>
        IAcisBatchClassIdMaps RetrieveIdTranslations(string strBatchDefGUID);

        /// <summary>
        /// Retrieves an original ID given a new id
        /// </summary>
        /// <param name="strBatchDefGUID"></param>
        /// <param name="strTable"></param>
        /// <param name="strColumn"></param>
        /// <param name="nNewId"></param>
        /// <returns></returns>
        int RetrieveOriginalId(string strBatchDefGUID, string strTable, string strColumn, int nNewId);

        /// <summary>
        /// Retrieves a new id given an original id
        /// </summary>
        /// <param name="strBatchDefGUID"></param>
        /// <param name="strTable"></param>
        /// <param name="strColumn"></param>
        /// <param name="nOriginalId"></param>
        /// <returns></returns>
        int RetrieveNewId(string strBatchDefGUID, string strTable, string strColumn, int nOriginalId);

        /// <summary>
        /// Deletes the entries of BatchDefGUID from the ACIS ID Cache
        /// </summary>
        /// <param name="strBatchDefGUID">Target batch class</param>
        void DeleteIdTranslations(string strBatchDefGUID);

        #endregion Database IDs and Operations
    }
}
