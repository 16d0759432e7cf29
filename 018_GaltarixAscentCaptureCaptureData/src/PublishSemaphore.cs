using Galtarix.CaptureDataObjects;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.CaptureDataObjectsCom
{
    /// <summary>
    /// CaptureDataObjectsCom
    /// 
    /// PublishSemaphore implements a Com wrapper around PublishSemaphore in 
    /// .NET managed C# code.
    /// </summary>
    [ComVisible(true)]
    // Sets '.NET class interface' as 'None'
    [ClassInterface(ClassInterfaceType.None)]
    public class PublishSemaphore : IPublishSemaphore
    {
        /// <summary>
        /// One managed lock per COM instance; the lock name is supplied at Seize time, not at
        /// construction.
        /// </summary>
        Galtarix.CaptureDataObjects.PublishSemaphore publishSemaphore = new Galtarix.CaptureDataObjects.PublishSemaphore();
        #region IPublishSemaphore

        /// <summary>
        /// Unlike the other locks this one is keyed by a name string, passed through unchecked.
        /// </summary>
        public void Seize(string strName)
        {
            publishSemaphore.Seize(strName);
        }

        public void Relinquish()
        {
            publishSemaphore.Relinquish();
        }

        /// <summary>
        /// Forwards only; no implicit Relinquish, so COM callers keep the Seize, Relinquish,
        /// Dispose order themselves.
        /// </summary>
        public void Dispose()
        {
            publishSemaphore.Dispose();
        }

        #endregion
    }
}
