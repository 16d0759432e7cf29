using System;
using Galtarix.Capture.CaptureModule.InteropServices;

namespace Galtarix.AscentCapture.NetScripting
{
	/// <summary>
	/// Arguments used when a document pre validation event is raised.
	/// </summary>
	public sealed class PreDocumentEventArgs
	{
		/// <summary>
		/// batch document object.
		/// </summary>
		private IDocument m_oDocument;

		/// <summary>
		/// indicates if the batch document has already been processed.
		/// </summary>
		private Boolean m_bAlreadyProcessed;

		/// <summary>
		/// indicates if the batch document has to be saved and skipped.
		/// </summary>
		private Boolean m_bSaveAndSkip;

		/// <summary>
		/// Default class constructor
		/// </summary>
		/// <param name="oDocument">Document object.</param>
		/// <param name="bAlreadyProcessed">Document has already been processed.</param>
		public PreDocumentEventArgs(IDocument oDocument, Boolean bAlreadyProcessed)
		{
			// The document reference is stored as given; a null document is not rejected here.
			m_oDocument = oDocument;
			m_bAlreadyProcessed = bAlreadyProcessed;
		}

		/// <summary>
		/// Gets a value indicating if the document has previously been processed.
		/// </summary>
		public Boolean AlreadyProcessed
		{
			get { return m_bAlreadyProcessed; }
		}

		/// <summary>
		/// Gets the document.
		/// </summary>
		public IDocument Document
		{
			get { return m_oDocument; }
		}

		/// <summary>
		/// Gets or sets a value indicating if the document must be saved and skipped.
		/// </summary>
		public Boolean SaveAndSkip
		{
			// Defaults to false, so a document is only saved and skipped when a handler sets this.
			get { return m_bSaveAndSkip; }
			set { m_bSaveAndSkip = value; }
		}
	}
}
