using System;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.AdminDataSubstitution
{
    public class ComDisposer : IDisposable
    {
        public ComDisposer(object comObject)
        {
            this.comObject = comObject;
        }

        object comObject;

        public void Dispose()
        {
            // Null is skipped so disposing is harmless; ReleaseComObject only decrements the
            // runtime wrapper's reference count.
            if (comObject != null) Marshal.ReleaseComObject(comObject);
        }
    }
}
