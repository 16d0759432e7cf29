using System.Runtime.InteropServices;
using Galtarix.Capture.ReportingCom.Interfaces;
using Galtarix.Reporting.Integration;
using System.Collections.Generic;
using Guid = System.Runtime.InteropServices.GuidAttribute;

namespace Galtarix.Capture.ReportingCom
{
    /// <summary>
    /// A collection of Document objects.
    /// </summary>
    [GuidAttribute("9DCAF69C-85AD-465B-A88B-D7088B8D5813")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    [ProgId("Galtarix.Capture.ReportingCom.DocumentCollection")]
    public class DocumentCollection : IDocumentCollection
    {
        #region Properties
        /// <summary>
        /// Passed directly to BatchSession.Close, so the list order is the reported order.
        /// </summary>
        internal List<Galtarix.Reporting.Integration.IDocument> Implementation = new List<Galtarix.Reporting.Integration.IDocument>();
        #endregion

        /// <summary>
        /// Adds a document to this collection.
        /// </summary>
        /// <param name="id">The id of the document</param>
        /// <returns>The Document that was added.</returns>
        public Interfaces.IDocument AddDocument(string id)
        {
            var document = Galtarix.Reporting.Integration.Reporting.CreateDocument(CaptureObjectId.Format(id));
            Implementation.Add(document);
            return new Document(document);
        }
    }
}
