using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.IDTranslation
{
    /// <summary>
    /// Interface for an ACIS Id Map Collection
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Guid("3FFDFFDC-80D4-440e-9610-CA4569F914B0")]
    public interface IAcisMapInfoCollection
    {
        /// <summary>
        /// Gets a count of the number of items in the collection.
        /// </summary>
        int Count { get; }

        /// <summary>
        /// Adds an ACIS Id Map info object to the collection.
        /// </summary>
        /// <param name="strBatchDefGuid"></param>
        /// <param name="strTable"></param>
        /// <param name="strColumn"></param>
        /// <param name="nOriginalValue"></param>
        /// <param name="nNewValue"></param>
        void AddIdMapInfo(string strBatchDefGuid, string strTable, string strColumn, int nOriginalValue, int nNewValue);

        /// <summary>
        /// Clears the contents of the collection.
        /// </summary>
        void Clear();

        /// <summary>
        /// For collection interop support
        /// </summary>
        /// <returns>An enumerator to iterate through the ienumerable object.</returns>
        IEnumerator GetEnumerator();
    }
}
