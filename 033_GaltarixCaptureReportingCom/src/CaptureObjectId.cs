using System;

namespace Galtarix.Capture.ReportingCom
{
    /// <summary>
    /// Object id that's set directly in Capture is all lower-case GUID without surrounding braces,
    /// but we need to normalize them to all upper-case GUID with surrounding braces to match
    /// id's generated in reporting service (which are actually GUID's generated in WS).
    /// </summary>
    internal class CaptureObjectId
    {
        /// <summary>
        /// Throws FormatException for text that is not a GUID, and ArgumentNullException for null.
        /// For example, "0f8fad5b-d9cb-469f-a165-70867728950e" becomes
        /// "{0F8FAD5B-D9CB-469F-A165-70867728950E}".
        /// </summary>
        public static string Format(string id)
        {
            return new Guid(id).ToString("B").ToUpperInvariant();
        }

        /// <summary>
        /// An empty string maps to null rather than throwing, for ids that are optional.
        /// </summary>
        public static string FormatPossiblyNull(string id)
        {
            return (String.IsNullOrEmpty(id) ? null : Format(id));
        }
    }
}
