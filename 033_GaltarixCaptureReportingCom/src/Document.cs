/*
 * Wraps a reporting-library document for COM, with properties that read and write the wrapped
 * object directly. The Id setter normalizes its value to an upper-case GUID in braces. AddField
 * and AddPage create new reporting items and attach them to the document, creating the field or
 * page list on first use. Each returns a COM wrapper around the new item.
 */
using System.Runtime.InteropServices;
using Galtarix.Capture.ReportingCom.Interfaces;
using Galtarix.Reporting.Integration;
using System.Collections.Generic;
using System;
using Guid = System.Runtime.InteropServices.GuidAttribute;

namespace Galtarix.Capture.ReportingCom
{
    [GuidAttribute("A62BC181-1A2A-43BC-B33D-6E64CA7BE5F7")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    [ProgId("Galtarix.Capture.ReportingCom.Document")]
    public class Document : Interfaces.IDocument
    {
        #region Constructors
        internal Document(Galtarix.Reporting.Integration.IDocument item)
        {
            Implementation = item;
        }

        #endregion

        #region IDocument Members

        /// <summary>
        /// Setting a null or malformed id throws from CaptureObjectId.Format before the document is
        /// changed.
        /// </summary>
        public string Id
        {
            get
            {
                return Implementation.Id;
            }
            set
            {
                Implementation.Id = CaptureObjectId.Format(value);
            }
        }

        public string DocumentClassName
        {
            get
            {
                return Implementation.Class;
            }
            set
            {
                Implementation.Class = value;
            }
        }

        public string FormTypeName
        {
            get
            {
                return Implementation.FormType;
            }
            set
            {
                Implementation.FormType = value;
            }
        }

        public int FormIdConfidence
        {
            get
            {
                return Implementation.Confidence;
            }
            set
            {
                Implementation.Confidence = value;
            }
        }

        public bool IsFormIdConfident
        {
            get
            {
                return Implementation.IsConfident;
            }
            set
            {
                Implementation.IsConfident = value;
            }
        }

        public bool IsCompleted
        {
            get
            {
                return Implementation.IsCompleted;
            }
            set
            {
                Implementation.IsCompleted = value;
            }
        }

        /// <summary>
        /// Adds a Field with the specified name and value to this collection.
        /// </summary>
        /// <param name="name">The name of the field</param>
        /// <param name="value">The value of the field</param>
        /// <returns>The Field that was added.</returns>
        public IIndexField AddField(string name, string value)
        {
            // The returned IndexField wraps the same field object that is stored in the document,
            // so values set through it later still land in this document.
            var field = Galtarix.Reporting.Integration.Reporting.CreateField(name, value);
            // Fields may start out null; the list is created on the first add.
            if (Implementation.Fields == null)
                Implementation.Fields = new List<IField>();
            Implementation.Fields.Add(field);
            return new IndexField(field);
        }

        /// <summary>
        /// Adds a Page with the specified ID to this document.
        /// </summary>
        /// <param name="id">The id of the page</param>
        /// <returns>The newly-created Page object containing the page ID.</returns>
        public Interfaces.IPage AddPage(string id)
        {
            // The id is normalized before the page is created, and the document keeps only the
            // page's id string, not the page object.
            var page = Galtarix.Reporting.Integration.Reporting.CreatePage(CaptureObjectId.Format(id));
            if (Implementation.Pages == null)
                Implementation.Pages = new List<String>();
            Implementation.Pages.Add(page.Id);
            // Pages holds the id string itself, so assigning a new Id to the page afterwards does
            // not change what the document lists.
            return new Page(page);
        }

        #endregion

        #region Private Variables
        internal Galtarix.Reporting.Integration.IDocument Implementation;
        #endregion
    }
}
