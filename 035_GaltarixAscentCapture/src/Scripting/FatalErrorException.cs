/*
 * An exception type that carries only a message and passes it straight to the base Exception.
 */
using System;

namespace Galtarix.AscentCapture.Scripting
{
    public class FatalErrorException : System.Exception
    {
        public FatalErrorException(string strErrorMessage) : base(strErrorMessage)
        {
        }

    }
}
