using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACConfiguration
{
	// <summary>
	// This class contains utility methods for configurations procedures  on/from/concerning the XML configuration
	// </summary>
	[Guid("E877FEE4-02EF-4529-883A-EB426B9CAECF"), InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisibleAttribute(true)]
	[CLSCompliantAttribute(true)]
	public interface IACConfigUtil
	{
		string ACUtil(Int32 Len, string Init, string Source);

		string ACUtilExtended(Int32 Len, string Init, string Source);
	}
}
