using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml.Serialization;
using ServiceController = ServiceControlManager.ServiceController;

namespace KCRestartProcessManager
{
    /// <summary>
    /// A program or service that uses the target files, and what was done to it. Saved to and
    /// restored from KCRestart.xml; the process and service objects are not saved.
    /// </summary>
    public class ProcessInfo
    {
        private Process m_oProcess = null;
        private ServiceController m_oService = null;

        public string ProcessName { get; set; }
        public int ProcessID { get; set; }
        public bool IsService { get; set; }
        public string ServiceName { get; set; }
        public int ServiceStartType { get; set; }
        public bool ServiceStopped { get; set; }
        public bool ServiceStartTypeModified { get; set; }
        public bool ApplicationStopped { get; set; }
        public bool StopAttemptFailed { get; set; }

        public void SetProcess(Process oProcess)
        {
            m_oProcess = oProcess;
            ProcessID = oProcess.Id;
        }

        public Process GetProcess()
        {
            return m_oProcess;
        }

        public void SetService(ServiceController oService)
        {
            m_oService = oService;
            IsService = oService != null;
            ServiceName = oService != null ? oService.ServiceName : null;
        }

        public ServiceController GetService()
        {
            return m_oService;
        }
    }

    [XmlRoot("Processes")]
    public class ProcessInfoList
    {
        private List<ProcessInfo> m_oItems = new List<ProcessInfo>();

        [XmlElement("Process")]
        public List<ProcessInfo> Items
        {
            get { return m_oItems; }
        }
    }

    /// <summary>
    /// The program file a process runs. Under Mono a managed program's main module is the runtime
    /// itself: its program is the first file on its command line (after the service runner's), from the
    /// process's working directory.
    /// </summary>
    public static class ProcessCommandLine
    {
        [DllImport("libc", SetLastError = true)]
        private static extern int readlink(string strPath, byte[] arrayBuffer, int nSize);

        public static string MainFileName(Process oProcess)
        {
            string strFileName = oProcess.MainModule.FileName;
            string strCmdLine = "/proc/" + oProcess.Id + "/cmdline";

            if (Path.GetFileName(strFileName).StartsWith("mono") && File.Exists(strCmdLine))
            {
                string[] arrayArgs = File.ReadAllText(strCmdLine).Split('\0');
                for (int nIndex = 1; nIndex < arrayArgs.Length; nIndex++)
                {
                    string strArg = arrayArgs[nIndex];
                    if (strArg.Length > 0 && !strArg.StartsWith("-") && !Path.GetFileName(strArg).StartsWith("ServiceRunner"))
                    {
                        byte[] arrayCwd = new byte[4096];
                        int nLength = readlink("/proc/" + oProcess.Id + "/cwd", arrayCwd, arrayCwd.Length);
                        return nLength > 0 ? Path.Combine(Encoding.UTF8.GetString(arrayCwd, 0, nLength), strArg) : strArg;
                    }
                }
            }

            return strFileName;
        }
    }
}
