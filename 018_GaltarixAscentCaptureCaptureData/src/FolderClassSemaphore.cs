using Galtarix.CaptureDataObjects;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.CaptureDataObjectsCom
{
    /// <summary>
    /// CaptureDataObjectsCom
    /// 
    /// FolderClassSemaphore implements a Com wrapper around FolderClassSemaphore in 
    /// .NET managed C# code.
    /// </summary>
    [ComVisible(true)]
    // Sets '.NET class interface' as 'None'
    [ClassInterface(ClassInterfaceType.None)]
    public class FolderClassSemaphore : IFolderClassSemaphore
    {
        /// <summary>
        /// One managed lock per COM instance; the folder class ID is supplied at Seize time, not at
        /// construction.
        /// </summary>
        Galtarix.CaptureDataObjects.FolderClassSemaphore folderClassSemaphore =new Galtarix.CaptureDataObjects.FolderClassSemaphore();

        #region IFolderClassSemaphore Members

        /// <summary>
        /// The ID is passed through unchecked; validation of nFolderClassID belongs to the wrapped
        /// lock.
        /// </summary>
        public void Seize(int nFolderClassID)
        {
            folderClassSemaphore.Seize(nFolderClassID);
        }

        public void Relinquish()
        {
            folderClassSemaphore.Relinquish();
        }

        /// <summary>
        /// Forwards only; no implicit Relinquish, so COM callers keep the Seize, Relinquish,
        /// Dispose order themselves.
        /// </summary>
        public void Dispose()
        {
            folderClassSemaphore.Dispose();
        }

        #endregion
    }
}
