using System;
using System.Diagnostics;
using System.Management;
using System.Management.Instrumentation;

namespace Galtarix.Capture.WmiProvider
{
    /// <summary>
    /// This process as a capture application in WMI (class GaltarixCapture_Application): its
    /// process id, the queue it works on and its active batch.
    /// </summary>
    [InstrumentationClass(InstrumentationType.Instance)]
    public sealed class GaltarixCapture_Application
    {
        public static readonly GaltarixCapture_Application instance = new GaltarixCapture_Application();

        private GaltarixCapture_Application()
        {
            this.Pid = (UInt32)Process.GetCurrentProcess().Id;
        }

        public UInt32 Pid { get; private set; }

        public UInt32 QueueId { get; set; }

        public String ActiveBatchName { get; set; }
    }

    /// <summary>
    /// This process's log in WMI: each message becomes an instance of GaltarixCapture_LogEventEntry
    /// (Pid, Id, TimeWritten, Message), numbered from 1 within the process.
    /// </summary>
    public sealed class GaltarixCapture_LogEvent
    {
        public static readonly GaltarixCapture_LogEvent instance = new GaltarixCapture_LogEvent();

        private int lastId = 0;

        private GaltarixCapture_LogEvent()
        {
        }

        public int WriteAndPublishMessage(string message)
        {
            ManagementScope scope = new ManagementScope(@"root\galtarix\capture");
            ManagementClass entryClass = new ManagementClass(scope, new ManagementPath("GaltarixCapture_LogEventEntry"), null);
            lock (this)
            {
                ManagementObject entry = entryClass.CreateInstance();
                entry["Pid"] = GaltarixCapture_Application.instance.Pid;
                entry["Id"] = ++this.lastId;
                entry["TimeWritten"] = DateTime.Now;
                entry["Message"] = message;
                entry.Put();
                return this.lastId;
            }
        }
    }
}
