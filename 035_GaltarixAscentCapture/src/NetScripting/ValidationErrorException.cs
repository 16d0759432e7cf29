/*
 * An exception that carries a message and, optionally, the index field that was active when it was
 * raised, so code that catches it can tell which field it concerns.
 */
using System;

using KFS = Galtarix.Capture.CaptureModule.InteropServices;

namespace Galtarix.AscentCapture.NetScripting
{
    public class ValidationErrorException : System.Exception
    {
        /// <summary>
        /// Stays null when the message-only constructor is used, so ActiveField must be checked for
        /// null before use.
        /// </summary>
        private KFS.IIndexField m_oActiveIndexField;

        /// <summary>
        /// constructor
        /// </summary>
        public ValidationErrorException(string strErrorMessage) : base(strErrorMessage)
        {
        }

        /// <summary>
        /// constructor
        /// </summary>
        public ValidationErrorException(string strErrorMessage, KFS.IIndexField oActiveIndexField) : base(strErrorMessage)
        {
            m_oActiveIndexField = oActiveIndexField;
        }

        /// <summary>
        /// read-only property to get the active field
        /// </summary>
        public KFS.IIndexField ActiveField
        {
            get
            {
                return m_oActiveIndexField;
            }
        }
    }
}
