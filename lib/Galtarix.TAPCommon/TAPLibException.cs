// The suite's transfer libraries (TAPLib): the base of their exceptions, naming the item that failed.
using System;
using System.Runtime.Serialization;

namespace Galtarix.TAPCommon.TAPLib
{
    [Serializable]
    public class TAPLibException : Exception
    {
        public TAPLibException(string message) : base(message) { }

        /// <summary>
        /// Only this constructor and the four-argument one set the item name and ID. The others
        /// leave both null, so Details leaves those lines out.
        /// </summary>
        public TAPLibException(string message, string offendingItemName, string offendingItemID) : base(message)
        {
            OffendingItemName = offendingItemName;
            OffendingItemID = offendingItemID;
        }

        public TAPLibException(string message, Exception innerException) : base(message, innerException) { }

        public TAPLibException(string message, Exception innerException, string offendingItemName, string offendingItemID)
            : base(message, innerException)
        {
            OffendingItemName = offendingItemName;
            OffendingItemID = offendingItemID;
        }

        protected TAPLibException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            // These are read under the same keys GetObjectData writes; a missing key makes
            // GetString throw while reading back.
            OffendingItemName = info.GetString("OffendingItemName");
            OffendingItemID = info.GetString("OffendingItemID");
        }

        public string OffendingItemName { get; }

        public string OffendingItemID { get; }

        /// <summary>The message with the offending item and the inner exception's message.</summary>
        public virtual string Details
        {
            get
            {
                // Message "Copy failed", item name "Batch A", no ID and an inner message "Access
                // denied" give "Copy failed\r\nItem: Batch A\r\nAccess denied". Only the first
                // inner exception's message is added.
                var text = Message;
                if (!string.IsNullOrEmpty(OffendingItemName)) text += "\r\nItem: " + OffendingItemName;
                if (!string.IsNullOrEmpty(OffendingItemID)) text += "\r\nItem ID: " + OffendingItemID;
                if (InnerException != null) text += "\r\n" + InnerException.Message;
                return text;
            }
        }

        /// <summary>
        /// Writes the two item values after the base data, under the keys the serialization
        /// constructor reads; null values are stored as null.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("OffendingItemName", OffendingItemName);
            info.AddValue("OffendingItemID", OffendingItemID);
        }
    }
}
