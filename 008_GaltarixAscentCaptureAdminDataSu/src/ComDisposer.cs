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
            // Null and plain .NET objects are skipped so disposing is harmless; ReleaseComObject
            // only decrements the runtime wrapper's reference count.
            if (comObject != null && Marshal.IsComObject(comObject)) Marshal.ReleaseComObject(comObject);
        }
    }
}
