// The product's database-layer exception: a message with the layer's error code.
using System;

namespace Galtarix.ObroVia
{
	public class ObroViaException : Exception
	{
		public ObroViaException(int nErrorCode, string strMessage) : base(strMessage)
		{
			ErrorCode = nErrorCode;
		}

		public int ErrorCode { get; private set; }
	}
}
