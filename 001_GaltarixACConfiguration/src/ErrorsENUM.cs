using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACConfiguration 
{
	/// <summary>
	/// This enumeration contains a list of DORVOLIN errors and their associated numbers.
	/// </summary>
	[Guid("978AFED1-AC7D-3A47-A55E-453936F53779")]
	[ComVisibleAttribute(true)]
	public enum ErrorsENUM 
	{
		SemaphoreLockFailed = 100,
		MissingLocalXmlFile = 101,
		XmlFileBeingWritten = 102,
	};
}
