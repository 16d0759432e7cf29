using System;
using System.Collections.Generic;
using Galtarix.AscentCapture.CaptureDataObjectsCom;
using Galtarix.IKdoLib;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.CaptureDataObjectsCom
{
	/// <summary class="file">
	/// <h3>CaptureDataObjectsCom</h3>
	///
	/// <p>
	/// KdoRecordsetArray implements a Com wrapper around an array of IKdoRecordset references in 
	/// .NET managed C# code.
	/// </p>
	/// \addtogroup DCOMGroup
	/// @{
	/// </summary>
	[ComVisible(true)]

	// Sets the '.NET Class Guid' (This is the GUID for the class provided
	// by Galtarix - Do not attempt to change)
	[GuidAttribute("E42D644B-6103-49D7-B222-95BD87E9D9EF")]

	// Sets '.NET class interface' as 'None'
	[ClassInterface(ClassInterfaceType.None)]


	public class KdoRecordsetArray : IKdoRecordsetArray	
	{
		/// <summary>
		/// Holds runtime callable wrappers; the first Dispose releases one reference for each entry,
		/// so an item added twice is released twice.
		/// </summary>
		private List<IKdoRecordset> _list = new List<IKdoRecordset>();
		private bool m_bIsDisposed = false;
		#region IKdoRecordsetArray 
		/// <summary>
		/// Null and duplicate items are accepted as given.
		/// </summary>
		public void Add(IKdoRecordset item)
		{
			_list.Add(item);
		}
		public int Count
		{
			get
			{
				return _list.Count;
			}
		}
		/// <summary>
		/// An index outside 0 to Count minus 1 throws ArgumentOutOfRangeException, which reaches
		/// COM callers as a failure HRESULT.
		/// </summary>
		public IKdoRecordset GetItem(int index)
		{
			return _list[index];
		}
		#region IDisposable Members

		/// <summary>
		/// Leaves the list filled, so items stay readable by GetItem after release.
		/// </summary>
		public void Dispose()
		{
			if (!m_bIsDisposed)
				foreach (IKdoRecordset item in _list)
					if (item != null && Marshal.IsComObject(item))
						Marshal.ReleaseComObject(item);
			m_bIsDisposed = true;
		}

		/// <summary>
		/// The finalizer releases the COM references when a caller never called Dispose.
		/// </summary>
		~KdoRecordsetArray(){
			if (!m_bIsDisposed)
				Dispose();
		}

		#endregion

		#endregion

	}
/// @} end DCOMGroup
}
