using System;
using System.ComponentModel;
using System.Diagnostics;

namespace Galtarix.UnattendedModules
{
    /// <summary>
    /// Keeps the module's log entries in a list that its window shows, each with the time and,
    /// while a batch is open, the batch it belongs to.
    /// </summary>
    public class ListLogTraceListener : TraceListener
    {
        private static readonly BindingList<string> sm_oEntries = new BindingList<string>();
        private string m_strLine = string.Empty;

        public ListLogTraceListener(string strName) : base(strName) { }

        /// <summary>The entries of every list log of the module.</summary>
        public static BindingList<string> Entries
        {
            get { return sm_oEntries; }
        }

        /// <summary>The batch being processed, or null.</summary>
        public object Batch { get; set; }

        public override void Write(string strMessage)
        {
            m_strLine += strMessage;
        }

        public override void WriteLine(string strMessage)
        {
            string strEntry = DateTime.Now.ToString("G") + "  " + m_strLine + strMessage;
            m_strLine = string.Empty;
            if (Batch != null)
            {
                strEntry += "  [" + (Batch as dynamic).Name + "]";
            }
            lock (sm_oEntries)
            {
                sm_oEntries.Add(strEntry);
            }
        }
    }

    /// <summary>
    /// Hands the module's log to whatever watches the module: its standard output.
    /// </summary>
    public class MonitoringTraceListener : TextWriterTraceListener
    {
        public MonitoringTraceListener(string strName) : base(Console.Out, strName) { }

        public override void WriteLine(string strMessage)
        {
            base.WriteLine(strMessage);
            Flush();
        }
    }
}
