using System;
using System.Runtime.InteropServices;

namespace Galtarix.RENLETEC.Interop
{
	/// <summary>
	/// Ends the scope of a COM object in a using block: Dispose releases the wrapped reference.
	/// A plain .NET object has no COM reference, so nothing is released for it.
	/// </summary>
	public class ComDisposer : IDisposable
	{
		private object m_oObject;

		public ComDisposer(object oObject)
		{
			m_oObject = oObject;
		}

		public void Dispose()
		{
			if (m_oObject != null && Marshal.IsComObject(m_oObject))
			{
				Marshal.ReleaseComObject(m_oObject);
			}
			m_oObject = null;
		}
	}
}
