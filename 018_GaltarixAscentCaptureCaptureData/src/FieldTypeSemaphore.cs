using Galtarix.CaptureDataObjects;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.CaptureDataObjectsCom
{
    /// <summary>
    /// CaptureDataObjectsCom
    /// 
    /// FieldTypeSemaphore implements a Com wrapper around FieldTypeSemaphore in 
    /// .NET managed C# code.
    /// </summary>

    // Sets '.NET class interface' as 'None'
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    public class FieldTypeSemaphore : IFieldTypeSemaphore
    {
        /// <summary>
        /// One managed lock per COM instance; the field type ID is supplied at Seize time, not at
        /// construction.
        /// </summary>
        Galtarix.CaptureDataObjects.FieldTypeSemaphore fieldTypeSemaphore = new Galtarix.CaptureDataObjects.FieldTypeSemaphore();
        #region IFieldTypeSemaphore Members

        /// <summary>
        /// The ID is passed through unchecked; validation of nFieldTypeID belongs to the wrapped
        /// lock.
        /// </summary>
        public void Seize(int nFieldTypeID)
        {
            fieldTypeSemaphore.Seize(nFieldTypeID);
        }

        public void Relinquish()
        {
            fieldTypeSemaphore.Relinquish();
        }

        /// <summary>
        /// Forwards only; no implicit Relinquish, so COM callers keep the Seize, Relinquish,
        /// Dispose order themselves.
        /// </summary>
        public void Dispose()
        {
            fieldTypeSemaphore.Dispose();
        }

        #endregion
    }
}
