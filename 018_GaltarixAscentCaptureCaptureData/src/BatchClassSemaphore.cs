using Galtarix.CaptureDataObjects;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.CaptureDataObjectsCom
{
    /// <summary>
    /// CaptureDataObjectsCom
    /// 
    /// BatchClassSemaphore implements a Com wrapper around BatchClassSemaphore in 
    /// .NET managed C# code.
    /// </summary>
    [ComVisible(true)]
    // Sets '.NET class interface' as 'None'
    [ClassInterface(ClassInterfaceType.None)]
    public class BatchClassSemaphore : IBatchClassSemaphore
    {
        /// <summary>
        /// One managed lock per COM instance; the batch class ID is supplied at Seize time, not at
        /// construction.
        /// </summary>
        Galtarix.CaptureDataObjects.BatchClassSemaphore batchClassSemaphore = new Galtarix.CaptureDataObjects.BatchClassSemaphore();

        #region IBatchClassSemaphore Members

        /// <summary>
        /// The ID is passed through unchecked; any validation of nBatchClassID happens in the
        /// wrapped lock.
        /// </summary>
        public void Seize(int nBatchClassID)
        {
            batchClassSemaphore.Seize(nBatchClassID);
        }

        public void Relinquish()
        {
            batchClassSemaphore.Relinquish();
        }

        /// <summary>
        /// Forwards only; no implicit Relinquish, so COM callers keep the Seize, Relinquish,
        /// Dispose order themselves.
        /// </summary>
        public void Dispose()
        {
            batchClassSemaphore.Dispose();
        }

        #endregion
    }
}
