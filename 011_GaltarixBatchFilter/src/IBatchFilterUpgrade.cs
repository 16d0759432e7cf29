using System;
using System.Runtime.InteropServices;

using Galtarix.BatchFilter.Properties;

namespace Galtarix.BatchFilter
{
    /// <summary>
    /// This interface exposes a single method that converts any existing Batch Filtering settings in the old format into the new XML format.
    /// The contents of this DLL reside within the same project and DLL. This is a temporary COM wrapper that exposes the methods of the Batch Filtering feature
    /// strictly for use by the upgrade wizards.
    /// </summary>

    [ComVisible(true)]
    [Guid("EF06F1CB-2F08-4C78-BB25-D70720B6AD42")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IBatchFilterUpgrade
    {
        /// <summary>
        /// Given a list of Batch Classes, will obtain the XML string that Batch Filtering uses to save it's filter criteria and put it in the new format.
        /// </summary>
        /// <param name="strBatchClasses">an array of strings, each item indicating the name of a Batch Class to obtain the XML for</param>
        /// <param name="bBatchFilterEnable">true if the Batch Filter Profiles should be used, false if they are not being used</param>
        /// <returns>An XML string with all of the criteria</returns>
        string GetBatchFilterXmlString(string[] strBatchClasses, Boolean bBatchFilterEnable);
    }
}
