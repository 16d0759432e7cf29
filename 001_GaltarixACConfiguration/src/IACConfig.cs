using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACConfiguration
{
	// <summary>
	// This interface contains the methods used for reading and writing
	// the XML file in the server configuration folder.
	// </summary>
	[Guid("90849248-D965-42ec-8534-5ECD664A44C9"), InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisibleAttribute(true)]
	[CLSCompliantAttribute(true)]
	public interface IACConfig
	{
		void Initialize(string ServerPath, string LocalPath);

		string Read();

		void Write(string Data);

		string PreWrite();

		bool IsChanged(); 

		bool IsChangedCompareTo(DateTime dtmLastContentsTime); 

		DateTime FileDateTime(); 

		DateTime ContentsDateTime(); 
	}
	// Interface: IACConfig
}
