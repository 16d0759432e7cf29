using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.IDTranslation
{
    /// <summary>
    /// Interface for IAcisBCIdMaps. Provides information for mapping new ids to existing primary keys for IDTranslation
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Guid("01080A37-AB5A-49e2-A106-6BDDE8766DB5")]
    public interface IAcisBatchClassIdMaps
    {
        /// <summary>
        /// Gets or sets the batch definition GUID.
        /// </summary>
        string BatchDefGuid { get; set; }

        /// <summary>
        /// Gets or sets the Id Map Info Collection
        /// </summary>
        IAcisMapInfoCollection AcisMapInfoCollection { get; set; }

        /// <summary>
        /// Adds a map info object to the map info collection.
        /// </summary>
        /// <param name="strTable"></param>
        /// <param name="strColumn"></param>
        /// <param name="nOriginalValue"></param>
        /// <param name="nNewValue"></param>
        void AddIdMapInfo(string strTable, string strColumn, int nOriginalValue, int nNewValue);

        /// <summary>
        /// Indicates whether a given batch definition GUID is the same as the GUID of this object.
        /// </summary>
        /// <param name="strBatchDefGuid">The batch def GUID to compare to.</param>
        /// <returns>True if the given GUID is the same as the object. False if different.</returns>
        bool IsSameBatchDefGuid(string strBatchDefGuid);
    }
}
