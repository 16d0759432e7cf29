using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Galtarix.Capture.ReportingCom.Interfaces;
using Galtarix.Reporting.Integration;
using Guid = System.Runtime.InteropServices.GuidAttribute;

namespace Galtarix.Capture.ReportingCom
{
    /// <summary>
    /// A collection of BatchField objects.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    [ProgId("Galtarix.Capture.ReportingCom.BatchFieldCollection")]
    [GuidAttribute("21C61CB8-ADC4-4845-AA4F-7783B18A0CC1")]
    public class BatchFieldCollection : IBatchFieldCollection
    {
        #region Properties
        /// <summary>
        /// Handed directly to BatchSession.Close, so the order of additions is the order the
        /// library receives.
        /// </summary>
        internal List<Galtarix.Reporting.Integration.IBatchField> Implementation = new List<Galtarix.Reporting.Integration.IBatchField>();
        #endregion

        /// <summary>
        /// Adds a BatchField with the specified name and value to this collection.
        /// </summary>
        /// <param name="name">The name of the field</param>
        /// <param name="value">The value of the field</param>
        /// <returns>The reporting BatchField that was added.</returns>
        public Interfaces.IBatchField AddBatchField(string name, string value)
        {
            // The library object is stored in the list, and the returned wrapper shares it, so
            // later edits through the wrapper are still reported.
            var field = Galtarix.Reporting.Integration.Reporting.CreateBatchField(name, value);
            Implementation.Add(field);
            return new BatchField(field);
        }
    }
}
