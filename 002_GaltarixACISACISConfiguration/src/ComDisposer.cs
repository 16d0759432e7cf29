using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISConfiguration
{
    /// <summary>
    /// Provides RAII behavior for any COM object.
    /// </summary>
    internal class ComDisposer : System.IDisposable
    {
        private object comObject;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="comObject">A COM object reference.</param>
        public ComDisposer(object comObject)
        {
            this.comObject = comObject;
        }

        /// <summary>
        /// Destructor - releases the COM object.
        /// </summary>
        public void Dispose()
        {
            // Null is allowed, so a wrapper built around no object disposes without error. The
            // field is not cleared here, so a second Dispose releases the object again.
            if (comObject != null && Marshal.IsComObject(comObject))
            {
                // Decrements the runtime callable wrapper's reference count once, not necessarily
                // to zero.
                Marshal.ReleaseComObject(comObject);
            }
        }
    }
}
