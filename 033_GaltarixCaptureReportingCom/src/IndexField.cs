/*
 * Exposes a reporting-library index field to COM, with every property reading and writing the
 * wrapped field directly. Edits made through this object therefore change the field already stored
 * in its document. ConfidentCharacters maps onto the field's ConfidentChars.
 */
using System.Runtime.InteropServices;
using Galtarix.Capture.ReportingCom.Interfaces;
using Galtarix.Reporting.Integration;
using Guid = System.Runtime.InteropServices.GuidAttribute;
namespace Galtarix.Capture.ReportingCom
{
    [ProgId("Galtarix.Capture.ReportingCom.IndexField")]
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [GuidAttribute("5F3E70FB-C035-4588-8630-4C12D2A65B00")]
    public class IndexField : IIndexField
    {
        #region Constructors
        /// <summary>
        /// Public, unlike the other wrappers' constructors; Document.AddField uses it to wrap the
        /// field it has just stored.
        /// </summary>
        public IndexField(IField field)
        {
            Implementation = field;
        }

        #endregion

        #region IIndexField Members

        public string Name
        {
            get { return Implementation.Name; }
            set { Implementation.Name = value; }
        }

        public string Value
        {
            get { return Implementation.Value; }
            set { Implementation.Value = value; }
        }

        public int RowId
        {
            get { return Implementation.RowId; }
            set { Implementation.RowId = value; }
        }

        public int KeyStrokes
        {
            get { return Implementation.KeyStrokes; }
            set { Implementation.KeyStrokes = value; }
        }

        public bool IsValid
        {
            get { return Implementation.IsValid; }
            set { Implementation.IsValid = value; }
        }

        public int Confidence
        {
            get { return Implementation.Confidence; }
            set { Implementation.Confidence = value; }
        }

        public int ConfidentCharacters
        {
            get { return Implementation.ConfidentChars; }
            set { Implementation.ConfidentChars = value; }
        }
        #endregion

        #region Private Variables
        /// <summary>
        /// Internal and not readonly, so code in this assembly can swap the wrapped field. The
        /// constructor does not check it for null.
        /// </summary>
        internal IField Implementation;
        #endregion
    }
}
