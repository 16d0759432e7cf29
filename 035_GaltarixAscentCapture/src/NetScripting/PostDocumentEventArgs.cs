using System;
using Galtarix.Capture.CaptureModule.InteropServices;

namespace Galtarix.AscentCapture.NetScripting
{
	/// <summary>
	/// Arguments used when a document post validation event is raised.
	/// </summary>
	public sealed class PostDocumentEventArgs
	{
		/// <summary>
		/// batch document object.
		/// </summary>
		private IDocument m_oDocument;

		/// <summary>
		/// indicates if the data validation is accepted or refused.
		/// </summary>
		private Boolean m_bDataAccepted;

		/// <summary>
		/// Default class constructor
		/// </summary>
		/// <param name="oDocument">Document object.</param>
		/// <param name="bDataAccepted">Data validation is accepted.</param>
		public PostDocumentEventArgs(IDocument oDocument, Boolean bDataAccepted)
		{
			// Both values are fixed at construction; the class offers no setters, so handlers can
			// only read them.
			m_oDocument = oDocument;
			m_bDataAccepted = bDataAccepted;
		}

		/// <summary>
		/// Gets a value indicating if the document data validation has been accepted or refused.
		/// </summary>
		public Boolean DataAccepted
		{
			// Reflects the flag passed by the caller of the raise method; handlers cannot change
			// the outcome through it.
			get { return m_bDataAccepted; }
		}

		/// <summary>
		/// Gets the document.
		/// </summary>
		public IDocument Document
		{
			get { return m_oDocument; }
		}
	}
}
