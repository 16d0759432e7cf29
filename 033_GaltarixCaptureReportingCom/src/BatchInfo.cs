using System.Runtime.InteropServices;
using Guid = System.Runtime.InteropServices.GuidAttribute;
using Galtarix.Capture.ReportingCom.Interfaces;
using Galtarix.Reporting.Integration;

namespace Galtarix.Capture.ReportingCom
{
    /// <summary>
    /// COM wrapper over a batch info object that the reporting library creates as soon as this
    /// wrapper is constructed.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    [ProgId("Galtarix.Capture.ReportingCom.BatchInfo")]
    [GuidAttribute("AB3EBCDF-D762-4802-BED6-B58963CFB3A8")]
    public class BatchInfo : Interfaces.IBatchInfo
    {
        internal Galtarix.Reporting.Integration.IBatchInfo Implementation = Galtarix.Reporting.Integration.Reporting.CreateBatchInfo();

        #region IBatchInfo Members

        /// <summary>
        /// Gets or sets the ID of the batch.
        /// </summary>
        public string Id
        {
            get { return Implementation.Id; }
            // Normalised to the braced upper-case GUID form, so the value read back can differ in
            // text from what was set; for example "a1b2...ff" reads back as "{A1B2...FF}".
            set { Implementation.Id = CaptureObjectId.Format(value); }
        }

        /// <summary>
        /// Gets or sets the name of the batch.
        /// </summary>
        public string Name
        {
            get { return Implementation.Name; }
            set { Implementation.Name = value; }
        }

        /// <summary>
        /// Gets or sets the priority of the batch.
        /// </summary>
        public int Priority
        {
            get { return Implementation.Priority; }
            set { Implementation.Priority = value; }
        }

        /// <summary>
        /// Gets or sets the class name of the batch.
        /// </summary>
        public string ClassName
        {
            // Exposed as ClassName but stored in the library's Class property.
            get { return Implementation.Class; }
            set { Implementation.Class = value; }
        }

        /// <summary>
        /// Gets or sets the class description of the batch.
        /// </summary>
        public string ClassDescription
        {
            get { return Implementation.ClassDescription; }
            set { Implementation.ClassDescription = value; }
        }

        /// <summary>
        /// Gets or sets the description of the batch.
        /// </summary>
        public string Description
        {
            get { return Implementation.Description; }
            set { Implementation.Description = value; }
        }
        #endregion
    }
}
