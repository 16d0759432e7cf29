using System;
using System.Diagnostics;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// Writes the licence server's entries to the application event log.
    /// </summary>
    public static class SAEventLogger
    {
        private const string EventSource = "Galtarix License Server";

        public static void WriteErrorToEventLog(string strMessage)
        {
            WriteToEventLog(strMessage, EventLogEntryType.Error);
        }

        public static void WriteToEventLog(string strMessage, EventLogEntryType eType)
        {
            EventLog.WriteEntry(EventSource, strMessage, eType);
        }
    }
}
