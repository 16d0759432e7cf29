using System;
using System.Management;
using System.Management.Instrumentation;
using System.Reflection;
using System.Text;
using System.Diagnostics;
using System.Runtime.InteropServices;
using Galtarix.Capture.WmiProvider.MofCompilerInterop;
using Galtarix.IKdoLib;
using Galtarix.KHelpFinder;
using System.Collections;
using System.Configuration.Install;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Xml;
using Galtarix.ACConfiguration;
using System.Net;
using System.ComponentModel;

namespace Galtarix.Capture.WmiProvider
{
    /// <summary>
    /// RunInstaller makes installer tools run Install and Uninstall on this class when the assembly
    /// is installed or removed.
    /// </summary>
    [RunInstaller(true)]
    public class ProjectInstaller : DefaultManagementProjectInstaller
    {
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Cached per process after the first lookup, so a TurnOffFQDN value changed later in the
        /// same process is ignored.
        /// </summary>
        private static Boolean? s_bUseFQDN = null;
        
        // Note that the order in which the instrumented classes are listed is important
        // because they reference each other. This implies that the
        // headmost (__Namespace) must come before all others.
        private String mofText = @"#pragma autorecover " +
                @"#pragma namespace(""\\\\.\\root"") " +
                @"instance of __Namespace { Name = ""galtarix""; }; " +
                @"#pragma namespace(""\\\\.\\root\\galtarix"") " +
                @"instance of __Namespace { Name = ""capture""; }; " +
                @"#pragma namespace(""\\\\.\\root\\galtarix\\capture"") " +
                @"class GaltarixCapture_Application { [key, read] uint32 Pid; [read] datetime CreationDate; [read] uint32 QueueId; [read] string OsUserName; [write] string CaptureUserName; [write] uint32 BatchesCompleted; [write] uint32 DocumentsCompleted; [write] uint32 PagesCompleted; [write] uint32 BatchesRejected; [write] string ActiveBatchName; [read] uint32 ServiceIndex; }; " +
                @"class GaltarixCapture_LogEventEntry { [key, read] uint32 Pid; [key, read] sint32 Id; [read] datetime TimeWritten; [read] string Message; }; " +
                @"class GaltarixCapture_Service { [key, read] uint32 id; [read] string Name; [read] uint32 QueueId; }; " +
                @"class GaltarixCapture_WorkflowAgentNotification { [key, read] uint32 id; [read] uint32 queueIndex; [read] uint32 applicationIndex; [read] string hrSWRunName; [read] string applicationActiveBatchName; [read] uint32 applicationLogIndex; [read] string applicationLogItem; };";

        public ProjectInstaller()
        {
            InitializeComponent();
        }

        public override void Install(System.Collections.IDictionary stateSaver)
        {
            base.Install(stateSaver);

            // Compile MOF buffer into the WMI CIM database
            ASCIIEncoding encoding = new ASCIIEncoding();
            // The MOF text is pure ASCII, so the byte count equals the character count passed to
            // CompileBuffer.
            Byte[] bytes = encoding.GetBytes(mofText);
            int length = bytes.Length;
            WBEM_COMPILE_STATUS_INFO info = new WBEM_COMPILE_STATUS_INFO();
            IMofCompiler mofCompiler = (IMofCompiler)new MofCompiler();
            mofCompiler.CompileBuffer(length, bytes, null, null, null, null,
                0, 0, 0 /* not used */, ref info);
            // A nonzero HRESULT aborts the install before this machine is added to the shared
            // configuration.
            if (info.hRes != 0)
                throw new System.Configuration.Install.InstallException(info.hRes.ToString());

            // Add the workstation/host to ACConfig.renletec
            this.UpdateACConfig(true);
        }

        public override void Uninstall(System.Collections.IDictionary savedState)
        {
            base.Uninstall(savedState);

            // Remove the workstation/host from ACConfig.renletec
            this.UpdateACConfig(false);

            // Delete the namespace, and all instances defined therein
            ManagementObject namespaceInstanceObject = new ManagementObject("root", @"__NAMESPACE.Name='galtarix'", new ObjectGetOptions());
            // Deleting the root namespace also removes the child namespace and every class and
            // instance declared in the MOF.
            namespaceInstanceObject.Delete();
        }

        private void UpdateACConfig(bool create)
        {
            // Read existing config file element tree
            RENLETEC.Configuration.IAscentInfo ascentInfo = new RENLETEC.Configuration.AscentInfo();
            ACConfiguration.ACConfig configFile = new ACConfiguration.ACConfig();
            configFile.Initialize(ascentInfo.ServerPath, ascentInfo.LocalPath);
            RENLETEC.Xml.DataElement documentRoot = new RENLETEC.Xml.DataElement();
            // The whole document is reloaded and written back, so nodes this method does not touch
            // are kept.
            documentRoot.SetXmlString(configFile.PreWrite());

            // Get/create Workstations node; add Workstation node as child if it doesn't exist
            RENLETEC.Xml.DataElement workstationNode = documentRoot.FindChildElementByName("Workstations");
            if (workstationNode == null)
                workstationNode = documentRoot.CreateChildElement("Workstations");

            // Any failure while reading the TurnOffFQDN flag leaves the default of true in place.
            try
            {
                // Determine whether or not to append the FQDN to the Machine Name
                if (s_bUseFQDN == null)
                {
                    // Use FQDN by default.
                    s_bUseFQDN = true;
                    RENLETEC.Xml.DataElement turnOffFQDNNode = documentRoot.FindChildElementByName("TurnOffFQDN");
                    if (turnOffFQDNNode != null)
                    {
                        // Only the exact text "1", after trimming, turns the FQDN off; any other
                        // value keeps it on.
                        s_bUseFQDN = !String.Equals(turnOffFQDNNode.ElementText.Trim(), "1");
                    }
                }
            }
            catch
            {
                //Use FQDN
            }

            string server;
            if (s_bUseFQDN == true)
            {
                //Get the Fully Qualified Domain Name of the machine
                server = getFullyQualifiedDomainName(System.Environment.MachineName);
            }
            else
            {
                server = System.Environment.MachineName;
            }

            // The host name written at install must equal the one computed at uninstall, otherwise
            // the entry cannot be found and stays in the file.
            RENLETEC.Xml.DataElement workstation = workstationNode.FindChildElementByAttribute("Workstation", "Host", server);
            if (workstation == null)
            {
                // Install adds the entry only when it is missing and uninstall deletes it only
                // when it exists, so running either one twice changes nothing further.
                if (create)
                {
                    workstation = workstationNode.CreateChildElement("Workstation");
                    workstation.SetStringAttribute("Host", server);
                }
            }
            else if (!create)
                workstation.Delete();
            
            // Write new config file element tree
            configFile.Write(documentRoot.GetXmlString());
        }
        /// <summary>
        /// A name other than this machine's name is returned unchanged; a failed DNS lookup also
        /// falls back to the bare machine name.
        /// </summary>
        private string getFullyQualifiedDomainName(string machineName)
        {
            string fullyQualifiedDomainName; 
            if (machineName.Equals(System.Environment.MachineName, System.StringComparison.OrdinalIgnoreCase))
            {
                try
                {                    
                    IPHostEntry hostEntry = Dns.GetHostEntry(machineName);
                    fullyQualifiedDomainName = hostEntry.HostName;
                 }
                catch (Exception)
                {
                    fullyQualifiedDomainName = machineName;
                }
            }
            else
            {
                return machineName;
            }
            return fullyQualifiedDomainName;
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing && components != null )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
    }

    [InstrumentationClass(InstrumentationType.Instance)]
    public sealed class GaltarixCapture_CaptureQueue : Galtarix.Capture.WmiProvider.ICaptureQueue
    {
        private UInt32 id;
        private UInt32 length;
        private String name;
        private String description;
        private String program;

        internal GaltarixCapture_CaptureQueue(UInt32 queueIdArg)
        {
            this.id = queueIdArg;
        }

        public UInt32 Id
        {
            get { return this.id; }
        }

        public String Name
        {
            get { return this.name; }
            internal set { this.name = value; }
        }

        public String Description
        {
            get { return this.description; }
            internal set { this.description = value; }
        }

        public String Program
        {
            get { return this.program; }
            internal set { this.program = value; }
        }

        public UInt32 Length
        {
            get { return this.length; }
            internal set { this.length = value; }
        }
    }

    [InstrumentationClass(InstrumentationType.Instance)]
    public sealed class GaltarixCapture_CaptureSite : Galtarix.Capture.WmiProvider.ICaptureSite
    {
        private IKdoDatabase database;
        private String versionString;
        private UInt32 siteId;
        private String siteName;
        private String siteGuid;
        private GaltarixCapture_CaptureQueue[] queues;

        internal GaltarixCapture_CaptureSite()
        {
            // Get a KDO database object (excluding presentation libraries, giving us a pure object model)
            this.database = new KdoDatabaseClass();
            // The password must be set before Open is called in GetAndCacheData.
            this.database.ActivatePassword = "<activate-password>";
        }

        /// <summary>
        /// Each call opens the database, refreshes version, site and queue data, and always closes
        /// the connection, even on failure.
        /// </summary>
        private void GetAndCacheData()
        {
            try
            {
                this.database.Open();

                this.GetAndCacheVersion();
                this.GetAndCacheSiteInfo();
                this.GetAndCacheQueues();
            }
            finally
            {
                this.database.Close();
            }
        }

        private void GetAndCacheVersion()
        {
            KChmHlp helpViewer = new KChmHlpClass();
            try
            {
                FileVersionInfo versionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetEntryAssembly().Location);

                // With file version 5.2.7 this gives "5.02.007", and a service-pack suffix is
                // appended only when one is present.
                this.versionString = String.Format("{0}.{1}.{2} {3}",
                    versionInfo.FileMajorPart, versionInfo.FileMinorPart.ToString().PadLeft(2, '0'),
                    versionInfo.FileBuildPart.ToString().PadLeft(3, '0'),
                    helpViewer.ServicePack.Length > 0 ? String.Format("({0} {1})", WmiProviderResources.ServicePack, helpViewer.ServicePack) : "");
            }
            finally
            {
                // The COM object is released even if reading the version fails.
                if (Marshal.IsComObject(helpViewer)) Marshal.ReleaseComObject(helpViewer);
            }
        }

        private void GetAndCacheSiteInfo()
        {
            KdoCommand command = null;
            IKdoRecordset recordset = null;
            try
            {
                command = this.database.GetNewCommand("procGetSiteInfo", CommandType.kdoCmdStoredProcedure);
                recordset = this.database.OpenCommandRecordset(command);

                // Just read the first record (there will only be one)
                recordset.MoveFirst();

                this.siteId = (uint)recordset.get_FieldValueLong("SiteID");
                this.siteName = recordset.get_FieldValueString("SiteName");
                this.siteGuid = recordset.get_FieldValueString("SiteGuid");
            }
            finally
            {
                // If we don't explicitly close the recordset then second attempts to open a 
                // recordset/command will not work because the connection is already in use
                recordset.Close();
                if (Marshal.IsComObject(recordset)) Marshal.ReleaseComObject(recordset);
                if (Marshal.IsComObject(command)) Marshal.ReleaseComObject(command);
            }
        }

        private void GetAndCacheQueues()
        {
            KdoCommand command = null;
            IKdoRecordset recordset = null;
            try
            {
                command = this.database.GetNewCommand(@"qryProcess_002", CommandType.KdoCmdQNAMe);
                recordset = this.database.OpenCommandRecordset(command);

                //Create the array based on the number of items
                recordset.MoveFirst();
                // The array is sized from RowCount before the loop, so the loop assumes that count
                // matches the number of rows it visits.
                int size = recordset.RowCount;
                this.queues = new GaltarixCapture_CaptureQueue[size];

                int index = 0;
                while (!recordset.EOF)
                {
                    uint queueId = (uint)recordset.get_FieldValueLong("ProcessID");
                    GaltarixCapture_CaptureQueue captureQueueObject = new GaltarixCapture_CaptureQueue(queueId);
                    captureQueueObject.Name = recordset.get_FieldValueString("Name");
                    captureQueueObject.Description = recordset.get_FieldValueString("Description");
                    captureQueueObject.Program = recordset.get_FieldValueString("Program");
                    // Each queue length is counted on the same open connection, which is why
                    // recordsets must be closed before the next one is opened.
                    captureQueueObject.Length = GetQueueLength(queueId);
                    this.queues[index] = captureQueueObject;

                    recordset.MoveNext();
                    ++index;
                }
            }
            finally
            {
                // If we don't explicitly close the recordset then second attempts to open a 
                // recordset/command will not work because the connection is already in use
                recordset.Close();
                if (Marshal.IsComObject(recordset)) Marshal.ReleaseComObject(recordset);
                if (Marshal.IsComObject(command)) Marshal.ReleaseComObject(command);
            }
        }

        private uint GetQueueLength(uint qid)
        {
            uint queueLength = 0;
            IKdoRecordset recordset = null;
            try
            {
                // Batches in state 4 are not counted toward the queue length; qid is a uint, so
                // only digits are placed into the SQL text.
                String query = "SELECT COUNT(*) AS QueueLength FROM BatchCatalog WHERE State <> 4 AND ProcessID=" + qid;
                recordset = this.database.OpenRecordset(query);
                queueLength = (uint)recordset.get_FieldValueLong("QueueLength");
            }
            finally
            {
                recordset.Close();
                if (Marshal.IsComObject(recordset)) Marshal.ReleaseComObject(recordset);
            }
            return queueLength;
        }

        public UInt32 SiteId
        {
            // Only SiteId triggers a refresh, so the other properties return what was cached the
            // last time SiteId was read, or null before that.
            get { GetAndCacheData(); return this.siteId; }
        }

        public String VersionString
        {
            get { return this.versionString; }
        }

        public String SiteName
        {
            get { return this.siteName; }
        }

        public String SiteGuid
        {
            get { return this.siteGuid; }
        }

        public GaltarixCapture_CaptureQueue[] Queues
        {
            get { return this.queues; }
        }
    }    

    public sealed class SnmpNotification
    {
        // Notifies the SNMP subagent that a new workflow agent notification
        // has been defined.
        private SnmpNotification(){}
        /// <summary>
        /// If the subagent event does not exist, the method returns before logging, so the message
        /// is neither written to the log instance nor stored as a notification.
        /// </summary>
        public static void SendWorkflowAgentNotification(string message)
        {            
            System.Threading.EventWaitHandle hrswSnmpSubagentEvent = null;
            try
            {
                // This is a global event, which means it can transcend different
                // processes as long as they are under the same Session.
                hrswSnmpSubagentEvent = System.Threading.EventWaitHandle.OpenExisting(
                    "Global\\GaltarixSubagentTrapEvent_{36572C54-1750-4110-8FBB-200736FD25B5}");
            }
            catch( System.Threading.WaitHandleCannotBeOpenedException )
            {
                // No subagent is listening; silently discard the notification.
                return;
            }

            // This object provides WMI instrumentation that associates this particular process with KFS instances.
            GaltarixCapture_Application applicationInstrumentation = GaltarixCapture_Application.instance;
            GaltarixCapture_LogEvent logEventInstrumentation = GaltarixCapture_LogEvent.instance;
            
            // Log the event.
            uint eventLogIndex = (uint)logEventInstrumentation.WriteAndPublishMessage(message);

            //Gather information for the WorkflowAgentNotification object.
            string applicationActiveBatchName = applicationInstrumentation.ActiveBatchName;
            uint processId = applicationInstrumentation.Pid; // also known as ApplicationIndex.
            uint queueId = applicationInstrumentation.QueueId; // also known as QueueIndex.
            
            // Create a security entity value that permits full access to the Mutex
            System.Security.AccessControl.MutexSecurity mutexSecurity = new System.Security.AccessControl.MutexSecurity();
            System.Security.AccessControl.MutexAccessRule rule =
                new System.Security.AccessControl.MutexAccessRule(
                    new System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.WorldSid, null),
                    System.Security.AccessControl.MutexRights.Modify | System.Security.AccessControl.MutexRights.Synchronize,
                    System.Security.AccessControl.AccessControlType.Allow);
            mutexSecurity.AddAccessRule(rule);
            
            // Guard the ObjectPut operation, because we can have two or more threads
            //  running the '.Set()' operation and there is nothing to prevent the
            //  generated id from being used/defined by more than one operation.
            bool dummy;
            // The mutex name carries the Global prefix so every process writing notifications on
            // this machine shares one lock, and the access rule above lets processes under other
            // accounts open and wait on it.
            using (System.Threading.Mutex mutexForCounting = new System.Threading.Mutex(false,
                "Global\\GaltarixWmiSynchronization_{8462392C-5B28-4683-8C8E-63C5011274EC}", out dummy, mutexSecurity))
            {
                try
                {
                    // The wait has no timeout, so a holder that never releases the mutex blocks
                    // this caller indefinitely.
                    mutexForCounting.WaitOne();

                    // The existing object count is used as our "Id."
                    int existingObjectCount = ROOT.GALTARIX.CAPTURE.GaltarixCapture.WorkflowAgentNotification.GetInstances().Count;

                    // It is imperative that we Dispose of this managed object,
                    // unmanaged object instrumentation then responds to event become public.
                    using (ROOT.GALTARIX.CAPTURE.GaltarixCapture.WorkflowAgentNotification workflowAgentNotification = ROOT.GALTARIX.CAPTURE.GaltarixCapture.WorkflowAgentNotification.CreateInstance())
                    {
                        // The id is the current instance count plus one, so with 3 notifications
                        // already stored the new one gets id 4; reading the count and committing
                        // must both stay inside the mutex or two callers can compute the same id.
                        workflowAgentNotification.id = (uint)(existingObjectCount + 1);
                        workflowAgentNotification.applicationActiveBatchName = applicationActiveBatchName;
                        workflowAgentNotification.applicationIndex = processId;
                        workflowAgentNotification.queueIndex = queueId;
                        // MainModule gives the executable name of the current process, which is
                        // reported as the run name.
                        workflowAgentNotification.hrSWRunName = Process.GetCurrentProcess().MainModule.ModuleName;
                        workflowAgentNotification.applicationLogIndex = eventLogIndex;
                        workflowAgentNotification.applicationLogItem = message;
                        workflowAgentNotification.CommitObject();
                    }
                }
                finally
                {
                    // Make sure we leave the mutex available
                    mutexForCounting.ReleaseMutex();
                }
            }

            //Set the event!
            hrswSnmpSubagentEvent.Set();
        }
    }
}
