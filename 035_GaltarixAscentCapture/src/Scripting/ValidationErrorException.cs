/*
 * An exception that carries a message and, optionally, the index field that was active when it was
 * raised, so code that catches it can tell which field it concerns.
 */
using System;

using ASCAPIS = Galtarix.AscentCaptureModule;

namespace Galtarix.AscentCapture.Scripting
{
    public class ValidationErrorException : System.Exception
    {
        /// <summary>
        /// Stays null when the message-only constructor is used, so ActiveField must be checked for
        /// null before use.
        /// </summary>
        private ASCAPIS.IndexField m_oActiveIndexField;

        /// <summary>
        /// constructor
        /// </summary>
        public ValidationErrorException(string strErrorMessage) : base(strErrorMessage)
        {
        }

        /// <summary>
        /// constructor
        /// </summary>
        public ValidationErrorException(string strErrorMessage, ASCAPIS.IndexField oActiveIndexField) : base(strErrorMessage)
        {
            m_oActiveIndexField = oActiveIndexField;
        }

        /// <summary>
        /// read-only property to get the active field
        /// </summary>
        public ASCAPIS.IndexField ActiveField
        {
            get
            {
                return m_oActiveIndexField;
            }
        }
    }
}
