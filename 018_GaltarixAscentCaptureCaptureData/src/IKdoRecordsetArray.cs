using System;
using Galtarix.IKdoLib;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.CaptureDataObjectsCom
{
	/// <summary class="file">
	/// <h3>CaptureDataObjectsCom</h3>
	///
	/// <p>
	/// IKdoRecordsetArray_CS is a custom object that holds an array of IKdoRecordset references.
	/// </p>
	/// \addtogroup DCOMGroup
	/// @{
	/// </summary>
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]

	// Sets the '.NET Interface Guid' (This is the GUID for the interface provided
	// by Galtarix - Do not attempt to change)
	[GuidAttribute("57D6648E-0FCA-4259-B754-4AFBD7E6C5DF")]

	public interface IKdoRecordsetArray
	{
		/// <summary>
		/// Adds an item to the array
		/// </summary>
		void Add(IKdoRecordset item);

		/// <summary>
		/// Gets the number of items stored in the array
		/// </summary>
		int Count
		{
			// Read-only to COM clients; items are added only through Add.
			get;
		}
		/// <summary>
		/// Gets an item within the array
		/// </summary>
		/// <param name="index">The index of the item within the array</param>
		IKdoRecordset GetItem(int index);

		/// <summary>
		/// Dual interface, so both late-bound script clients and vtable clients can call this;
		/// inserting or reordering members breaks the fixed GUID's layout.
		/// </summary>
		void Dispose();
	}
	/// @} end DCOMGroup
}
