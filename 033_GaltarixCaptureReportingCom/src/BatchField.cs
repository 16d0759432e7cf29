/*
 * Exposes a reporting-library batch field to COM through read-write Name and Value that act
 * directly on the wrapped field, so changes made through this object show up in whatever list
 * holds that field.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.Capture.ReportingCom.Interfaces;
using Galtarix.Reporting.Integration;
using Guid = System.Runtime.InteropServices.GuidAttribute;
namespace Galtarix.Capture.ReportingCom
{
    [ComVisible(true)]
    [ProgId("Galtarix.Capture.ReportingCom.BatchField")]
    [GuidAttribute("D682216B-49E6-41E3-8814-A3E4B92EF3B0")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BatchField : Interfaces.IBatchField
    {
        /// <summary>
        /// BatchFieldCollection.AddBatchField creates this wrapper around the field it has just
        /// added to its list; the item is not checked for null.
        /// </summary>
        internal BatchField(Galtarix.Reporting.Integration.IBatchField item)
        {
            _implementation = item;
        }

        #region IBatchField Members

        public string Name
        {
            get { return _implementation.Name; }
            set { _implementation.Name = value; }
        }

        public string Value
        {
            get { return _implementation.Value; }
            set { _implementation.Value = value; }
        }
        #endregion

        #region Private Variables
        private readonly Galtarix.Reporting.Integration.IBatchField _implementation;
        #endregion
    }
}
