/*
 * An exception type that carries only a message and hands it unchanged to the base Exception.
 */
using System;

namespace Galtarix.AscentCapture.Scripting
{
    public class RejectAndSkipDocumentException : System.Exception
    {
        public RejectAndSkipDocumentException(string strErrorMessage) : base(strErrorMessage)
        {
        }
    }

}
