using System.Runtime.InteropServices;

namespace Galtarix.SAL.Server
{
	/// <summary>
	/// An IDisposable that can be used to release a COM object using a using block.
	/// </summary>
	class SAComDisposer : System.IDisposable
	{
		public SAComDisposer(object comObject)
		{
			this.comObject = comObject;
		}

		public void Dispose() 
		{
			if (null != this.comObject)
			{
				Marshal.ReleaseComObject(this.comObject);
			}
		}

		private object comObject;
	}
}
