/*
 * Delivers "batch available" signals between capture processes, on one machine or across machines,
 * using .NET Remoting over HTTP. Each machine publishes BatchNotificationService as a SingleCall
 * remoting object, so all of its state lives in static fields guarded by one lock. A server keeps
 * a list of workstation callback Uris, and every machine keeps one event handle per registered
 * process id. BatchNotifier is the COM-facing side inside a client process:
 * EnableBatchNotificationEvents registers its process id with the local service and waits on that
 * process's event, while RaiseBatchAvailableEvent calls the server, whose handler thread sets its
 * own event for that id and forwards the call to the registered workstations. The Installer writes
 * the service's registry entries and runs InstSvc, and the last classes are property holders for
 * notification data.
 */
using System;
using System.ComponentModel;
using System.Configuration.Install;
using System.Security;
using System.Security.Permissions;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;                  // Path
using System.Threading;
using System.Diagnostics;         // EventLog,Process,StackFrame
using System.Resources;
using System.Net;                 // Dns
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using Microsoft.Win32;
using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Remoting;
using Galtarix.RENLETEC.Log;
using Galtarix.RENLETEC.Configuration;
using Galtarix.ACService;
using Galtarix.ACService.Utility;
using Galtarix.ACConfiguration;
using System.Xml;
using System.Xml.Serialization;

namespace Galtarix.AscentCapture.BatchNotification
{
	/// <summary>
	/// Looks up strings using its own full type name as the resource base name; the IDS_ messages
	/// and "DisplayName" below are read through it.
	/// </summary>
	[ComVisible(false)]
	class BatchNotificationResources : DorvolinResourceManager
	{
		public BatchNotificationResources()
			: base(typeof(BatchNotificationResources).FullName)
		{
 		}
    }

	/*
	--------------------------
	Galtarix.AscentCapture.BatchNotification.BatchNotificationService
	--------------------------
	This Ascent Capture 3.0 Service Object is used for both the server and workstation
	portions of the the Distributed Batch Notification mechanism.  On the server it keeps
	the list of registered workstation Uris and dispatches Batch Available events to them;
	on the workstation it registers itself with the server via the HTTP Channel and signals
	the per-process events of its local clients.
	 */
	public class BatchNotificationService : MarshalByRefObject, IBatchNotificationService, IAscentCaptureService
	{
		private delegate void BatchNotificationThreadMainDelegate(int lACProcesId);
		/// <summary>
		/// Single lock for all the static state below. Each remote call runs on a fresh SingleCall
		/// instance, so state is shared only through these statics.
		/// </summary>
		private static object m_oLockObject = new object();
		//
		private static bool m_bIsServer = false;
		/// <summary>
		/// Set by Init. It writes event-log and capture-log entries when a dispatch or Start fails,
		/// so Init must run before either.
		/// </summary>
		private static IServiceUtil m_oServiceUtil = null;
		/// <summary>
		/// Server only: the registered workstation Uris, each stored as both key and value. Keys
		/// are case-insensitive (second argument true), so re-registering a Uri that differs only
		/// in letter case overwrites the existing entry.
		/// </summary>
		private static HybridDictionary m_UriCache = new HybridDictionary(3, true);
		/// <summary>
		/// Maps a boxed process id to the handler Thread last started for it. The indexer yields
		/// null for an unknown id, which ServiceBatchAvailableEventHandler relies on.
		/// </summary>
		private static HybridDictionary m_BatchAvailableEventThreadCache = new HybridDictionary(3, false);
		/// <summary>
		/// Maps a process id to the event RegisterProcessIdLocally created for it. A handler thread
		/// sets the entry for its id, which wakes a BatchNotifier in that process waiting on the
		/// same id.
		/// </summary>
		private static Dictionary<int, EventWaitHandle> m_EventCache = new Dictionary<int, EventWaitHandle>();
		//
		private static string m_strServerUri = null;
		/// <summary>
		/// HttpPort registry value, read only on the workstation path of Init. It is used both for
		/// the server Uri and for this machine's callback Uri.
		/// </summary>
		private static string m_strHttpPort = null;
		/// <summary>
		/// Becomes true once the re-registration timer has started, or in Init on a machine with
		/// the server key. The check-and-set happens under the lock, so at most one timer is
		/// created per process.
		/// </summary>
		private static bool m_bIsRegistered = false;
		/// <summary>
		/// Kept in a static so the timer stays referenced; an unreferenced System.Threading.Timer
		/// can be collected and stop firing.
		/// </summary>
		private static Timer m_oRegisterTimer = null;
		/// <summary>
		/// Null until UseFQDN first runs; after that it caches the answer for the life of the
		/// process.
		/// </summary>
		private static bool? s_bUseFQDN = null;

		/// <summary>
		/// Timer callback. It gets a proxy for the server Uri and calls RegisterWorkstation with
		/// this machine's callback Uri. Because the timer repeats every two minutes, an entry the
		/// server dropped after a failed dispatch is added back on a later tick. Failures are
		/// logged with IDS_0001 and not rethrown, so the timer keeps firing.
		/// </summary>
		private static void CallRegisterWorkstationOnTimer(object oObject)
		{
			try
			{
				IBatchNotificationService oBatchNotificationService = null;
				// The lock covers only reading m_strServerUri into a proxy. The remote call runs
				// outside it, so other static-state users are not held up by the network round
				// trip.
				lock (m_oLockObject)
				{
					// get the server instance
					oBatchNotificationService = (IBatchNotificationService)Activator.GetObject(typeof(BatchNotificationService), m_strServerUri);
				}

				//
				string machineName = "";
				// The path segment must equal the name Start registers, because the server
				// activates exactly this Uri when it dispatches.
				if (UseFQDN()) { machineName = getFullyQuailfiedDomainName(Environment.MachineName); }
				else { machineName = Dns.GetHostName(); }
				string strUri = "http://" + machineName + ":" + m_strHttpPort + "/BatchNotificationService";
				oBatchNotificationService.RegisterWorkstation(strUri);
			}
			catch (Exception e)
			{
				ICaptureLog oCaptureLog = new CaptureLog();
				oCaptureLog.SetAppInfo("BatchNotification", "");

				// Frame 1 is the method that called this one, not this method. File and line come
				// back as null and 0 when no symbol file is available.
				StackFrame oStackFrame = new StackFrame(1, true);
				string strFilename = oStackFrame.GetFileName();
				int nLineNumber = oStackFrame.GetFileLineNumber();
				string strErrorMessage = new BatchNotificationResources().GetString("IDS_0001");

				oCaptureLog.LogError(
					strFilename
					, nLineNumber
					, 0
					, 0
					, 0
					, 0
					, strErrorMessage
					, e.Message
					, ""
					);
			}
		}

		/// <summary>
		/// Body of a handler thread; at most one runs per process id at a time while it is alive.
		/// It first sets this machine's event for the id, if a local process registered that id. On
		/// a server it then calls ServiceBatchAvailableEventHandler on each captured workstation
		/// Uri, and that call repeats the local Set on the workstation. The whole dispatch, remote
		/// calls included, runs under the shared lock, so registrations and other dispatches wait
		/// until it finishes.
		/// </summary>
		private static void BatchAvailableHandlerThreadMain()
		{
			// The process id arrives through the thread name set in SpinBatchAvailableEventThread,
			// since ThreadStart passes no argument.
			int nACProcessId = int.Parse(Thread.CurrentThread.Name);
			//
			lock (m_oLockObject)
			{
				if (m_EventCache.ContainsKey(nACProcessId))
				{
					// Only ids registered on this machine through RegisterProcessIdLocally have an
					// entry; other ids skip the Set.
					m_EventCache[nACProcessId].Set();
				}

				if (m_bIsServer && m_UriCache.Count > 0)
				{
					// capture the Uri list
					string[] list = new string[m_UriCache.Count];
					// The keys are copied so the loop can call UnregisterWorkstationImpl without
					// changing the array it indexes.
					m_UriCache.Keys.CopyTo(list, 0);

					// round robin the Uri list for work distribution at some point
					// distribute in random order for now
					Random oRandomizer = new Random();
					// A random start point varies which workstation is called first. With one Uri,
					// Next(0, 0) returns 0.
					int nStartingIndex = oRandomizer.Next(0, m_UriCache.Count - 1);
					int nUriCount = m_UriCache.Count;

					// Runs once per captured Uri, walking backwards from the start and wrapping.
					// For example, with three Uris and start 1 it visits list[1], then list[0],
					// then wraps to index 2 and visits list[2].
					for (int i = nUriCount - 1; i >= 0; i--)
					{
						string strUri = list[nStartingIndex];

						// roll the index backwards
						if (--nStartingIndex < 0)
						{
							nStartingIndex = m_UriCache.Count - 1;
						}

						try
						{
							// activate each Uri
							BatchNotificationService oBatchNotificationService = (BatchNotificationService)Activator.GetObject(typeof(BatchNotificationService), strUri);
							// The proxy from GetObject makes no network call until this
							// invocation, which runs the handler on the workstation and sets that
							// machine's local event.
							oBatchNotificationService.ServiceBatchAvailableEventHandler(nACProcessId);
						}
						catch (Exception e)
						{
							// A workstation that cannot be reached is dropped from the list until
							// its timer registers it again. The nested lock inside is taken on the
							// same thread, and Monitor locks are reentrant, so this does not
							// block.
							UnregisterWorkstationImpl(strUri);

							m_oServiceUtil.WriteEventLogEntryError(e.Message);

							m_oServiceUtil.WriteCaptureLogEntry(
								e.Message
								, 0
								, 0
								, 0
								, 0
								, 0
								, e.Message
								, ""
								, ""
								);
						}
					}
				}
			}
		}

		/// <summary>
		/// For the local machine it returns the host name from DNS, which can be the fully
		/// qualified name. Any other name is returned unchanged. If the lookup throws, it falls
		/// back to the name passed in.
		/// </summary>
		private static string getFullyQuailfiedDomainName(string machineName)
		{
			//Check that we are asking for the name or FQDN of the local machine
			if (!machineName.Equals(Environment.MachineName, StringComparison.OrdinalIgnoreCase))
			{
				//We will return the machine name here as we will export images from a remote machine to its shared copy.
				return machineName;
			}

			string fqdn;
			try
			{
				IPHostEntry hostEntry = Dns.GetHostEntry(machineName);

				//Even tough we look up the ip address using the machine name it can return the fqdn instead of the machine name. Check.
				//(*If we reversed the lookup we could verify the hostEntry HostName first, but as this reverse lookup can be slow, avoid it)
				fqdn = hostEntry.HostName;
			}
			catch (Exception oe)
			{
				fqdn = machineName;
			}

			return fqdn;
		}

		/// <summary>
		/// Reads /ACConfig/TurnOffFQDN from the ACConfig XML only once per process. The text "1"
		/// (after trimming) turns FQDN use off; any other text, or a missing node, keeps it on. Any
		/// exception yields true.
		/// </summary>
		private static bool UseFQDN()
		{
			bool result = true;
			try
			{
				if( !s_bUseFQDN.HasValue )
				{
					// The default is set before the config is read, so a failure after this point
					// leaves true cached and the config is never read again.
					s_bUseFQDN = true; // default value
					XmlDocument oXMLConfig = new XmlDocument();
					IACConfig oACConfig = new ACConfig();
					oACConfig.Initialize(null, null);
					oXMLConfig.LoadXml(oACConfig.Read());
					XmlNode node = oXMLConfig.SelectSingleNode("/ACConfig/TurnOffFQDN");
					if(node != null)
					{
						s_bUseFQDN = !string.Equals(node.InnerText.Trim(), "1");
					}
				}

				result = s_bUseFQDN.Value;
			}
			catch
			{}

			return result;
		}

		/// <summary>
		/// Shared by the remote UnregisterWorkstation call and by the dispatch failure path.
		/// Removing a Uri that is not present changes nothing.
		/// </summary>
		private static void UnregisterWorkstationImpl(string strUri)
		{
			lock (m_oLockObject)
			{
				m_UriCache.Remove(strUri);
			}
		}

		#region IBatchNotificationServiceInterface Members

		/// <summary>
		/// BatchNotifier calls this through localhost. It creates the event for a process id only
		/// once; a repeat call with the same id keeps the existing handle. On a workstation the
		/// first call also starts the registration timer with zero delay and a two-minute period,
		/// so the server learns this machine's Uri at once.
		/// </summary>
		public void RegisterProcessIdLocally(int lACProcessId)
		{
			lock (m_oLockObject)
			{
				if (!m_EventCache.ContainsKey(lACProcessId))
				{
					EventWaitHandle newEvent = Utility.CreateEvent(lACProcessId);
					m_EventCache[lACProcessId] = newEvent;
				}

				if (!m_bIsServer && !m_bIsRegistered)
				{
					m_oRegisterTimer = new Timer(new TimerCallback(CallRegisterWorkstationOnTimer), null, TimeSpan.FromMinutes(0), TimeSpan.FromMinutes(2));
					m_bIsRegistered = true;
				}
			}
		}

		/// <summary>
		/// Receiving end of the timer call. On a server the Uri is stored, and null or empty values
		/// are ignored. On a workstation nothing is stored and the call is only logged with
		/// IDS_0002.
		/// </summary>
		public void RegisterWorkstation(string strUri)
		{
			lock (m_oLockObject)
			{
				if (m_bIsServer)
				{
					if (strUri != null && "" != strUri)
					{
						m_UriCache[strUri] = strUri;
					}
				}
				else
				{
					ICaptureLog oCaptureLog = new CaptureLog();
					oCaptureLog.SetAppInfo("BatchNotification", "");

					StackFrame oStackFrame = new StackFrame(1, true);
					string strFilename = oStackFrame.GetFileName();
					int nLineNumber = oStackFrame.GetFileLineNumber();

					string strErrorMessage = new BatchNotificationResources().GetString("IDS_0002");

					oCaptureLog.LogError(
						strFilename
						, nLineNumber
						, 0
						, 0
						, 0
						, 0
						, strErrorMessage
						, ""
						, ""
						);
				}
			}
		}

		public void UnregisterWorkstation(string strUri)
		{
			UnregisterWorkstationImpl(strUri);
		}

		/// <summary>
		/// Starts a handler thread for the id unless the previous thread for that id is still
		/// alive. A raise that arrives during a running dispatch for the same id is therefore not
		/// queued and causes no second dispatch. A thread that has finished is replaced.
		/// </summary>
		public void ServiceBatchAvailableEventHandler(int lACProcessId)
		{
			if (m_BatchAvailableEventThreadCache[lACProcessId] == null)
			{
				SpinBatchAvailableEventThread(lACProcessId);
			}
			else
			{
				Thread oExistingThread = (Thread)m_BatchAvailableEventThreadCache[lACProcessId];
				if (!oExistingThread.IsAlive)
				{
					SpinBatchAvailableEventThread(lACProcessId);
				}
			}
		}

		/// <summary>
		/// Background threads do not keep the hosting process alive at shutdown.
		/// </summary>
		private void SpinBatchAvailableEventThread(int lACProcessId)
		{
			// associate the right thread for event dispatch. The thread name is 
			// used to get 'lACProcessId' in the thread main.
			Thread oThread = new Thread(new ThreadStart(BatchAvailableHandlerThreadMain));
			oThread.Name = lACProcessId.ToString();
			oThread.IsBackground = true;
			m_BatchAvailableEventThreadCache[lACProcessId] = oThread;
			oThread.Start();
		}

		#endregion

		#region IAscentCaptureServiceInterface Members

		/// <summary>
		/// Decides the role from the registry. If the Ascent Capture Server key exists, this
		/// machine is a server and is also marked registered, so no timer ever starts. Otherwise
		/// Init reads HttpPort and ServerName: an empty ServerName also makes the machine a server,
		/// while a non-empty name produces the server Uri the timer uses.
		/// </summary>
		public void Init(IServiceUtil oServiceUtil)
		{
			lock (m_oLockObject)
			{
				m_oServiceUtil = oServiceUtil;
				// Mono keeps each remoting call's HTTP connection open: no per-host limit may hold later calls
				ServicePointManager.DefaultConnectionLimit = int.MaxValue;

				RegistryKey oAscentCaptureServerRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Galtarix Image Products\\Ascent Capture Server");
				if (oAscentCaptureServerRegKey == null)
				{
					m_bIsServer = false;

					// get the http port from the registry for the server interface
					RegistryKey oAscentCaptureServiceRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Galtarix Image Products\\Ascent Capture Service");
					m_strHttpPort = (string)oAscentCaptureServiceRegKey.GetValue("HttpPort");
					oAscentCaptureServiceRegKey.Close();

					// get the server name for remote access
					RegistryKey oAscentCaptureRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Galtarix Image Products\\Ascent Capture\\3.0");
					string strServerName = (string)oAscentCaptureRegKey.GetValue("ServerName");
					oAscentCaptureRegKey.Close();

					if (strServerName == null || "" == strServerName)
					{
						// act as the server only if server name is not defined.  This allows scenarios
						// where multiple servers are serving the same workstations.
						m_bIsServer = true;
					}
					else
					{
						m_strServerUri = "http://" + strServerName + ":" + m_strHttpPort + "/BatchNotificationService";
					}
				}
				else
				{
					m_bIsServer = true;
					m_bIsRegistered = true;
					oAscentCaptureServerRegKey.Close();
				}
			}
		}

		/// <summary>
		/// Publishes this type under the path BatchNotificationService in SingleCall mode, so every
		/// incoming call gets a new instance; this is why all state is static. Registration errors
		/// are logged through m_oServiceUtil and not thrown.
		/// </summary>
		public void Start()
		{
			try
			{
				RemotingConfiguration.RegisterWellKnownServiceType(
					typeof(Galtarix.AscentCapture.BatchNotification.BatchNotificationService)
					, "BatchNotificationService"
					,System.Runtime.Remoting.WellKnownObjectMode.SingleCall);
			}
			catch (Exception e)
			{
				m_oServiceUtil.WriteEventLogEntryError(e.Message);

				m_oServiceUtil.WriteCaptureLogEntry(
					e.Message
					, 0
					, 0
					, 0
					, 0
					, 0
					, e.Message
					, ""
					, ""
					);
			}
		}

		public void Stop()
		{
		}

		public string[] ValidateErrorResources()
		{
			return null;
		}

		public string[] ValidateWarningResources()
		{
			return null;
		}

		public string[] Dependencies
		{
			get
			{
				return null;
			}
		}

		/// <summary>
		/// Reads the resource on every access; the Installer's error caption uses it.
		/// </summary>
		public string DisplayName
		{
			get
			{
				return new BatchNotificationResources().GetString("DisplayName");
			}
		}

		public long HelpID
        {
			get
			{
				return 25708L;
			}
		}

		/// <summary>
		/// Matches the registry subkey the Installer creates and the /k argument it passes to
		/// InstSvc.
		/// </summary>
		public string Key
		{
			get
			{
				return "BatchNotification\\Batch Notification Service";
			}
		}

		/// <summary>
		/// Same value the Installer stores under the Protocol registry value.
		/// </summary>
		public string Protocol
		{
			get
			{
				return "http";
			}
		}

		public bool RequiredLogonUser
		{
			get
			{
				return false;
			}
		}

		public RequiredResource[] RequiredResources
		{
			get
			{
				return null;
			}
		}

		#endregion
	}

	/*
	--------------------------
	Galtarix.AscentCapture.BatchNotification.BatchNotifier
	--------------------------
	This Ascent Capture 3.0 Object is used to back the COM object ASBatchNotification.BatchNotifier, allowing COM Server and Client
	code to participat in Batch Notification Events.

	This object does a sequence of actions:
	1) Initializes the HTTP Channel and registers its process id with the local BatchNotificationService instance
	if not alread registered
	2) Creates a per-process event used in this process to detect when a Remote event occurs, and
	fires the Batch Available event to its subscribers when it is signaled or the wait interval elapses
	3) Raises Batch Available events through the cached server BatchNotificationService instance
	*/
	[ComVisible(true),
	ClassInterface(ClassInterfaceType.None),
	ComSourceInterfaces("Galtarix.AscentCapture.BatchNotification.IBatchNotificationEvents"),
	Guid("02d792bf-6488-4f8b-b608-cdf609bca690"),
	]
	public class BatchNotifier : IBatchNotifier, IDisposable
	{
        /// <summary>
        /// Backing delegate for the event. It is touched only under lock(this), so add, remove and
        /// the snapshot in FireBatchAvailableEvent cannot interleave.
        /// </summary>
        private BatchAvailableEventDelegate BatchAvailableEventHandlerDelegates;

		// Connected to server
		private IChannel m_oChannel = null;
		/// <summary>
		/// Built once by InitAndCacheHttpChannel; it points to localhost when no ServerName is set.
		/// </summary>
		private string m_strServerUri = null;
		private string m_strHttpPort = null;
		/// <summary>
		/// Set only by CheckServiceSetting. While it is true, CachedServerInterface returns null,
		/// so raises send nothing.
		/// </summary>
		private bool m_bDisableService = false;
		/// <summary>
		/// Read from EnableBNSLogger. When set, callback errors are logged even while the service
		/// is disabled.
		/// </summary>
		private bool m_bEnableBNSLogger = false;
		private delegate void BatchNotificationThreadMainDelegate(int lACProcesId);
		private bool m_bDisposed = false;
		/// <summary>
		/// Guards registration with the local service. It stays false after a failed attempt, so
		/// the next Enable call tries again.
		/// </summary>
		private bool m_bRegistered = false;
		/// <summary>
		/// The event for this process id. It is waited on through the thread pool and reset after
		/// each callback.
		/// </summary>
		private EventWaitHandle m_oBatchNotificationEvent = null;
		/// <summary>
		/// Current thread-pool registration. Each registration fires once, so the callback replaces
		/// it every time.
		/// </summary>
		private RegisteredWaitHandle m_oRegisteredWaitHandle;
		/// <summary>
		/// In milliseconds; 60000 is one minute.
		/// </summary>
		private int m_nWaitInterval = 60000;
		private IBatchNotificationService m_oServerInterface = null;		//Cache last used server interface. This avoids 
																			//containing lots of connections that would have to be 
																			//cleaned by the garbage collector.
		private string m_strNotificationXML = null;
		/// <summary>
		/// Parsed form of m_strNotificationXML; it stays null until a parse succeeds.
		/// </summary>
		private Notification m_notification = null;

		public BatchNotifier()
		{
		}

		/// <summary>
		/// Explicit accessors let removal also release a COM subscriber.
		/// </summary>
		public event BatchAvailableEventDelegate BatchAvailableEventHandler
        {
            add
            {
                lock (this)
                {
                    BatchAvailableEventHandlerDelegates += value;
                }
            }
            remove
            {
                lock (this)
                {
                    BatchAvailableEventHandlerDelegates -= value;
                }
                // value.Target is the subscriber object behind the delegate. For a COM object,
                // ReleaseComObject lowers its wrapper's reference count instead of leaving the
                // release to garbage collection.
                object oDelegate = value.Target;

                if (Marshal.IsComObject(oDelegate))
                    Marshal.ReleaseComObject(oDelegate); // Release for in-proc subscriber
            }
        }

		/// <summary>
		/// Runs two independent steps. First, once per instance, it opens the HTTP channel and asks
		/// the local service to create the event for lACProcessId; a failure here is logged and
		/// swallowed. Second, if no wait is registered yet, it creates the event for the same id
		/// and registers a thread-pool wait on it; a failure here is logged and rethrown to the
		/// caller.
		/// </summary>
		public void EnableBatchNotificationEvents(int lACProcessId, int nWaitInterval)
		{
			//RegisterWorkstation if needed
			try
			{
				if (!m_bRegistered)
				{
					InitAndCacheHttpChannel();
                    
					// This is always the local service, even on a workstation with a remote
					// ServerName, because the local service owns the event its handler thread
					// sets.
					string strUri = "http://localhost:" + m_strHttpPort + "/BatchNotificationService";
					IBatchNotificationService oBatchNotificationService = (IBatchNotificationService)Activator.GetObject(typeof(Galtarix.AscentCapture.BatchNotification.BatchNotificationService), strUri);
					oBatchNotificationService.RegisterProcessIdLocally(lACProcessId);
					m_bRegistered = true;
				}
			}
			catch (Exception oe)
			{
				ICaptureLog oCaptureLog = new CaptureLog();
				oCaptureLog.SetAppInfo("BatchNotification", string.Empty);

				StackFrame oStackFrame = new StackFrame(1, true);
				string strFilename = oStackFrame.GetFileName();
				int nLineNumber = oStackFrame.GetFileLineNumber();

				String sErrMessage = "BatchNotifier.EnableBatchNotificationEvents";
				oCaptureLog.LogError(
					strFilename
					, nLineNumber
					, 0
					, 0
					, 0
					, 0
					, sErrMessage
					, oe.Message
					, string.Empty
					);
			}

			//Regsiter Event Wait Handle if needed
			try
			{
				// The interval is stored before the null check. On a later call a new value takes
				// effect when the callback next re-registers, not immediately.
				m_nWaitInterval = nWaitInterval;
				// executeOnlyOnce is true, so the callback re-arms itself. It runs when the event
				// is set or after m_nWaitInterval ms without a signal (every 60 seconds at the
				// default), and subscribers are notified in both cases.
				if (m_oRegisteredWaitHandle == null)
				{
					// create the per-process event
					m_oBatchNotificationEvent = Utility.CreateEvent(lACProcessId);

					// Register the BatchNotifier handler for the named event
					m_oRegisteredWaitHandle = ThreadPool.RegisterWaitForSingleObject(
								m_oBatchNotificationEvent,
								new WaitOrTimerCallback(BatchNotificationWaitOrTimerCallback),
								null,
								m_nWaitInterval,
								true);
				}
			}
			catch (Exception oe)
			{
				ICaptureLog oCaptureLog = new CaptureLog();
				oCaptureLog.SetAppInfo("BatchNotification", string.Empty);

				StackFrame oStackFrame = new StackFrame(1, true);
				string strFilename = oStackFrame.GetFileName();
				int nLineNumber = oStackFrame.GetFileLineNumber();

				String sErrMessage = "BatchNotifier.EnableBatchNotificationEvents";
				oCaptureLog.LogError(
					strFilename
					, nLineNumber
					, 0
					, 0
					, 0
					, 0
					, sErrMessage
					, oe.Message
					, string.Empty
					);

				throw;
			}
		}

		public void DisableBatchNotificationEvents()
		{
			// Unregister signals the ManualResetEvent once any running callback has finished, so
			// waiting on it keeps this method from returning mid-callback. If Unregister fails,
			// the event would never be signaled, so the wait is skipped.
			if (m_oRegisteredWaitHandle != null)
			{
				// Remove registered callback and wait for any pending callbacks to complete
				ManualResetEvent oManualResetEvent = new ManualResetEvent(false);

				if (m_oRegisteredWaitHandle.Unregister(oManualResetEvent))
				{
					oManualResetEvent.WaitOne();
				}

				m_oRegisteredWaitHandle = null;
			}
		}

		/// <summary>
		/// Sends the raise to the server, or to the local service when no ServerName is set. That
		/// service's handler thread sets its event and forwards to workstations, which wakes every
		/// BatchNotifier waiting on the id. Errors are logged, never thrown. The message is chosen
		/// after re-reading the disable settings: IDS_0003 with the exception text when the service
		/// is enabled, and IDS_0004 without details when it is disabled.
		/// </summary>
		public void RaiseBatchAvailableEvent(int lACProcessId)
		{
			try
			{
				// Initialize channel to the server object via HTTP -
				// the server interface is cached
				InitAndCacheHttpChannel();

				IBatchNotificationService oBatchNotificationService = CachedServerInterface();
				if (oBatchNotificationService != null)
				{
					oBatchNotificationService.ServiceBatchAvailableEventHandler(lACProcessId);
				}
			}
			catch (Exception oe)
			{
				ICaptureLog oCaptureLog = new CaptureLog();
				oCaptureLog.SetAppInfo("BatchNotification", string.Empty);

				StackFrame oStackFrame = new StackFrame(1, true);
				string strFilename = oStackFrame.GetFileName();
				int nLineNumber = oStackFrame.GetFileLineNumber();

				string strErrMessage = string.Empty;
				string strErrDetails = string.Empty;
				BatchNotificationResources oBatchNotificationResources = new BatchNotificationResources();

				CheckServiceSetting();
				if (!m_bDisableService)
				{
					strErrMessage = oBatchNotificationResources.GetString("IDS_0003");
					strErrDetails = oe.Message;
				}
				else
				{
					strErrMessage = oBatchNotificationResources.GetString("IDS_0004");
				}

				oCaptureLog.LogError(
					strFilename
					, nLineNumber
					, 0
					, 0
					, 0
					, 0
					, strErrMessage
					, strErrDetails
					, string.Empty
					);
			}
		}

		/// <summary>
		/// The setter stores the text first and then re-parses it. Parse errors are swallowed, so
		/// the text changes while m_notification keeps its previous value.
		/// </summary>
		private string NotificationXML
		{
			get
			{
				return m_strNotificationXML;
			}
			set
			{
				m_strNotificationXML = value;
				try
				{
					m_notification = new Notification(NotificationXML);
				}
				catch (Exception e)
				{
				}
			}
		}

		/// <summary>
		/// COM entry point for the setter above.
		/// </summary>
		public void KFSSetNotificationXML(string strNotificationXML)
		{
			NotificationXML = strNotificationXML;
		}

		/// <summary>
		/// Passes the reasons to the parsed notification. Nothing happens when no XML has been set,
		/// and any failure is swallowed.
		/// </summary>
		public void KFSBatchNotify(string reasons)
		{
			if (NotificationXML != null)
			{
				try
				{
					m_notification.NotifyKFS(reasons);
				}
				catch(Exception e)
				{}
			}
		}

		/// <summary>
		/// Returns two empty arrays when no notification has been parsed.
		/// </summary>
		public void KFSGetMacros(out string[] keys, out string[] values)
		{
			if (m_notification == null)
			{
				keys = new string[0];
				values = new string[0];
				return;
			}

			m_notification.GetMacros(out keys, out values);
		}

		/// <summary>
		/// The rewritten XML goes through the setter, so m_notification is re-parsed from it before
		/// the XML is returned.
		/// </summary>
		public string KFSSetMacroValues(string[] keys, string[] values, string[] expandedValues)
		{
			NotificationXML = m_notification.SetMacros(keys, values, expandedValues);
			return NotificationXML;
		}

		/// <summary>
		/// Stops the process-wide KFSNotifier instance, not only this object's notification.
		/// </summary>
		public void KFSShutdown()
		{
			KFSNotifier.Instance.Stop();
		}

		#region Private Members

		/// <summary>
		/// Runs on a thread-pool thread for both a signal and a timeout, and ignores timedOut.
		/// Subscriber errors are logged unless the service is disabled without EnableBNSLogger. The
		/// finally block re-arms the wait even after a failure, so notifications keep coming.
		/// </summary>
		private void BatchNotificationWaitOrTimerCallback(object state, bool timedOut)
		{
			try
			{
				FireBatchAvailableEvent();
			}
			catch (Exception oe)
			{
				if (!m_bDisableService || m_bEnableBNSLogger)
				{
					ICaptureLog oCaptureLog = new CaptureLog();
					oCaptureLog.SetAppInfo("BatchNotification", string.Empty);

					StackFrame oStackFrame = new StackFrame(1, true);
					string strFilename = oStackFrame.GetFileName();
					int nLineNumber = oStackFrame.GetFileLineNumber();

					String sErrMessage = "BatchNotifier.BatchNotificationThreadMain";
					oCaptureLog.LogError(
						strFilename
						, nLineNumber
						, 0
						, 0
						, 0
						, 0
						, sErrMessage
						, oe.Message
						, string.Empty
						);
				}
			}
            finally
            {
                // The signal is cleared first so the new registration does not complete at once on
                // the same signal.
                m_oBatchNotificationEvent.Reset();
                m_oRegisteredWaitHandle = ThreadPool.RegisterWaitForSingleObject(
                            m_oBatchNotificationEvent,
                            new WaitOrTimerCallback(BatchNotificationWaitOrTimerCallback),
                            null,
                            m_nWaitInterval,
                            true);
            }
		}

        /// <summary>
        /// Snapshots the invocation list under the lock and calls the listeners outside it.
        /// Subscribers added or removed meanwhile do not affect this round, and the lock is not
        /// held during callbacks. An exception from one listener skips the rest and goes to the
        /// callback's catch.
        /// </summary>
        private void FireBatchAvailableEvent()
        {
            Delegate[] arrListeners = null;
            lock (this)
            {
                if (BatchAvailableEventHandlerDelegates != null)
                    arrListeners = BatchAvailableEventHandlerDelegates.GetInvocationList();
            }

            if (arrListeners != null)
            {
                foreach (Delegate oListener in arrListeners)
                {
                    BatchAvailableEventDelegate oDelegate = (BatchAvailableEventDelegate)oListener;
                    oDelegate();
                }
            }
        }

		/// <summary>
		/// A non-empty DisableBatchNotification registry value disables the service. Only when that
		/// value is absent or empty is ACConfig read: DisableBatchNotification "1" disables the
		/// service and EnableBNSLogger "1" turns logging on. Config read failures are swallowed, so
		/// the registry result stands. When the registry disables the service, m_bEnableBNSLogger
		/// keeps its earlier value.
		/// </summary>
		private void CheckServiceSetting()
		{
			// Check if the Batch Notification Service is disabled
			// First check for a registry key
			bool bUsingWOW3264Node = false;
			IAscentInfo oAscentInfo = new AscentInfo();

			m_bDisableService = !string.IsNullOrEmpty((string)oAscentInfo.GetRegistrySetting("DisableBatchNotification", string.Empty, bUsingWOW3264Node));

			if (!m_bDisableService)
			{
				try
				{
					// Next check the ASConfig.xml file
					XmlDocument oXMLConfig = new XmlDocument();
					IACConfig oACConfig = new ACConfig();
					oACConfig.Initialize(null, null);
					oXMLConfig.LoadXml(oACConfig.Read());
					XmlNode node = oXMLConfig.SelectSingleNode("/ACConfig/DisableBatchNotification");
					if(node != null)
					{
						m_bDisableService = string.Equals(node.InnerText.Trim(), "1");
					}

					node = oXMLConfig.SelectSingleNode("/ACConfig/EnableBNSLogger");
					if(node != null)
					{
						m_bEnableBNSLogger = string.Equals(node.InnerText.Trim(), "1");
					}
				}
				catch
				{
				}
			}
		}

		/// <summary>
		/// Resolves the port and server Uri once per instance and calls CheckServiceSetting at that
		/// point, so m_bDisableService is set before CachedServerInterface checks it. It then makes
		/// sure an "http" channel exists in the process: an existing one is reused, otherwise this
		/// instance creates and registers one.
		/// </summary>
		private void InitAndCacheHttpChannel()
		{
			// Obtain the Http port from the registry, if it was not previously obtained
			if ( m_strServerUri == null || m_strHttpPort == null )
			{
				using (RegistryKey oAscentCaptureServiceRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Galtarix Image Products\\Ascent Capture Service"))
				{
					m_strHttpPort = (string)oAscentCaptureServiceRegKey.GetValue("HttpPort");
				}

				{
					bool bUsingWOW3264Node = false;
					{
						IAscentInfo oAscentInfo = new AscentInfo();
						{
							string strServerName = (string)oAscentInfo.GetRegistrySetting("ServerName", string.Empty, bUsingWOW3264Node);
							CheckServiceSetting();
							if ( string.IsNullOrEmpty(strServerName) )
							{
								// With no ServerName, the local service handles raises; Init
								// likewise acts as a server in that case.
								m_strServerUri = "http://localhost:" + m_strHttpPort + "/BatchNotificationService";
							}
							else
							{
								m_strServerUri = "http://" + strServerName + ":" + m_strHttpPort + "/BatchNotificationService";
							}
						}
					}
				}
			}

			// Open Channel to allow client side activation. Mono keeps each call's HTTP connection open:
			// no per-host limit may hold later calls.
			ServicePointManager.DefaultConnectionLimit = int.MaxValue;
			IChannel oChannel;

			if (m_oChannel == null)
			{
				oChannel = ChannelServices.GetChannel("http");
				if (oChannel == null)
				{
					System.Collections.IDictionary oHttpChannelProperies = new System.Collections.Hashtable();
					// Remoting calls through this channel time out after 5000 ms.
					oHttpChannelProperies["timeout"] = 5000;

					// Only a channel created here is stored in m_oChannel. Dispose therefore
					// unregisters only the channel this instance registered and leaves a shared
					// one in place.
					m_oChannel = new System.Runtime.Remoting.Channels.Http.HttpChannel(
						oHttpChannelProperies
						, new CaptureClientFormatterSinkProvider()
						, null
					);
					ChannelServices.RegisterChannel(m_oChannel, false);
				}
			}
		}

		#endregion Private Members

		#region IDispose Members
		/// <summary>
		/// The proxy is created once from m_strServerUri and reused for every raise, and it is null
		/// while the service is disabled. InitAndCacheHttpChannel must run first so that the Uri
		/// and the disable flag are set.
		/// </summary>
		private IBatchNotificationService CachedServerInterface()
		{
			if (m_bDisableService)
			{
				return null;
			}
			if (m_oServerInterface == null)
			{
				m_oServerInterface = (IBatchNotificationService)Activator.GetObject(typeof(Galtarix.AscentCapture.BatchNotification.BatchNotificationService), m_strServerUri);
			}
			return m_oServerInterface;
		}

		/// <summary>
		/// Repeat calls do nothing. It stops the wait (waiting for a running callback to finish),
		/// unregisters the channel only if this instance created it, and then forces a collection.
		/// </summary>
		public void Dispose()
		{
			if (!m_bDisposed)
			{
				DisableBatchNotificationEvents();

				if (m_oChannel != null)
				{
					ChannelServices.UnregisterChannel(m_oChannel);
				}

				GC.Collect();
			}
			m_bDisposed = true;
		}
		#endregion IDispose Members
	}

	#region Create Service Setup/Installer

	#region Service Setup/Installer
	/*
	--------------------------
	Galtarix.AscentCapture.BatchNotification Installer
	--------------------------
	This object is used to install the Galtarix.AscentCapture.BatchNotification service
	- either for the Ascent Capture Server or Workstation for Distributed Batch Notification.
	It installs entries into the AC 3.0 Service system.
	*/
	[
	ComVisible(false),
	RunInstaller(true)
	]
	public class Installer : System.Configuration.Install.Installer
	{
		public Installer()
		{
		}

		/// <summary>
		/// Turns installer context parameters into InstSvc options: "silent" or "s" adds "/s ", and
		/// "server" keeps its value and adds "/n ". For example, server=HOST plus s gives the
		/// server name HOST and both options, in the dictionary's enumeration order. Registry keys
		/// are written before InstSvc runs. Access, security and Win32 errors are shown in a
		/// message box; other exceptions propagate.
		/// </summary>
		public override void Install(IDictionary stateSaver)
		{
			base.Install(stateSaver);
			string strService = "";
			// Server based install parameters
			string strServerName = "";
            
			StringDictionary oContextParameters = base.Context.Parameters;
			if (oContextParameters.Count > 0)
			{
				foreach (string strKey in oContextParameters.Keys)
				{
					if (strKey.CompareTo("silent") == 0 || strKey.CompareTo("s") == 0)
					{
						strService += "/s ";
					}
					else if (strKey.CompareTo("server") == 0)
					{
						strServerName = oContextParameters[strKey];
						strService += "/n ";
					}
				}
			}

			try
			{
				InstallRegistryKeys(strServerName);
				LaunchInstSvc(strService);
			}
			catch (UnauthorizedAccessException exUnauthorizedAccessException)
			{
				DisplayErrorMessage(exUnauthorizedAccessException.Message);
			}
			catch (System.Security.SecurityException exSecurityException)
			{
				DisplayErrorMessage(exSecurityException.Message);
			}
			catch (Win32Exception exWin32Exception)
			{
				DisplayErrorMessage(exWin32Exception.Message);
			}
		}

		/// <summary>
		/// Removes ServerName, then runs InstSvc with "/s /d". Errors are handled the same way as
		/// in Install.
		/// </summary>
		public override void Uninstall(IDictionary savedState)
		{
			base.Uninstall(savedState);

			try
			{
				RemoveRegistryKeys();
				LaunchInstSvc("/s /d");
			}
			catch (UnauthorizedAccessException exUnauthorizedAccessException)
			{
				DisplayErrorMessage(exUnauthorizedAccessException.Message);
			}
			catch (SecurityException exSecurityException)
			{
				DisplayErrorMessage(exSecurityException.Message);
			}
			catch (Win32Exception exWin32Exception)
			{
				DisplayErrorMessage(exWin32Exception.Message);
			}
		}

		/// <summary>
		/// PermitOnly limits this method to safe sub-window UI. The caption is the "Enable"
		/// resource followed by the display name; a new, uninitialized service object is enough
		/// because DisplayName reads only resources.
		/// </summary>
		[UIPermission(SecurityAction.PermitOnly, Window = UIPermissionWindow.SafeSubWindows)]
		static void DisplayErrorMessage(string message)
		{
			var captionFormat = (new ACSvcUtlRes()).GetString("Enable");
			var service = new BatchNotificationService();
			var caption = string.Format("{0} {1}", captionFormat, service.DisplayName);
			System.Windows.Forms.MessageBox.Show(null, message, caption, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
		}

		/// <summary>
		/// Writes the service key with Enabled set to 0 and with the assembly and class that locate
		/// BatchNotificationService. ServerName is written under the 3.0 key only when a name was
		/// given; otherwise any existing value is left alone. The permission attributes confine
		/// registry access to these two keys.
		/// </summary>
		[RegistryPermission(SecurityAction.PermitOnly, Read = @"HKEY_LOCAL_MACHINE\SOFTWARE\Galtarix Image Products\Ascent Capture\3.0", Write = @"HKEY_LOCAL_MACHINE\SOFTWARE\Galtarix Image Products\Ascent Capture\3.0", Create = @"HKEY_LOCAL_MACHINE\SOFTWARE\Galtarix Image Products\Ascent Capture\3.0")]
		[RegistryPermission(SecurityAction.PermitOnly, Write = @"HKEY_LOCAL_MACHINE\SOFTWARE\Galtarix Image Products\Ascent Capture Service\BatchNotification\Batch Notification Service", Create = @"HKEY_LOCAL_MACHINE\SOFTWARE\Galtarix Image Products\Ascent Capture Service\BatchNotification\Batch Notification Service")]
		private static void InstallRegistryKeys(string strServerName)
		{
			// Register BatchNotification Service
			string strSubKey = @"SOFTWARE\Galtarix Image Products\Ascent Capture Service\BatchNotification\Batch Notification Service";
			using (RegistryKey oSubKey = Registry.LocalMachine.CreateSubKey(strSubKey))
			{
				oSubKey.SetValue("Assembly Name", "BatchNotification.dll");
				oSubKey.SetValue("Class", "Galtarix.AscentCapture.BatchNotification.BatchNotificationService");
				oSubKey.SetValue("Enabled", 0);
				oSubKey.SetValue("Protocol", "http");
			}

			// Register the server name for remote access
			if (strServerName != null && "" != strServerName)
			{
				// Register the server name for remote access
				string strParentKey = @"SOFTWARE\Galtarix Image Products\Ascent Capture\3.0";
				using (RegistryKey oParentKey = Registry.LocalMachine.OpenSubKey(strParentKey, true))
				{
					oParentKey.SetValue("ServerName", strServerName);
				}
			}
		}

		[RegistryPermission(SecurityAction.PermitOnly, Read = @"HKEY_LOCAL_MACHINE\SOFTWARE\Galtarix Image Products\Ascent Capture\3.0", Write = @"HKEY_LOCAL_MACHINE\SOFTWARE\Galtarix Image Products\Ascent Capture\3.0", Create = @"HKEY_LOCAL_MACHINE\SOFTWARE\Galtarix Image Products\Ascent Capture\3.0")]
		private static void RemoveRegistryKeys()
		{
			// Delete the server name
			string strParentKey = @"SOFTWARE\Galtarix Image Products\Ascent Capture\3.0";
			using (RegistryKey oParentKey = Registry.LocalMachine.OpenSubKey(strParentKey, true))
			{
				// Setting the value first ensures it exists, because DeleteValue without the throw
				// flag raises an exception for a missing value.
				oParentKey.SetValue("ServerName", "DummyValue");
				oParentKey.DeleteValue("ServerName");
			}
		}

		/// <summary>
		/// Runs InstSvc from the product executable directory with /k naming the same key as the
		/// Key property, then blocks until it exits.
		/// </summary>
		private static void LaunchInstSvc(string strOptions)
		{
			string InstSvc = Path.Combine(AscentInfo.ExePath, "InstSvc");
			string arg = "/k \"BatchNotification\\Batch Notification Service\" " + strOptions;
			Process oInstSvc = new Process();
			oInstSvc.StartInfo.FileName = InstSvc;
			oInstSvc.StartInfo.Arguments = arg;
			oInstSvc.StartInfo.UseShellExecute = false;
			oInstSvc.StartInfo.RedirectStandardOutput = false;
			oInstSvc.Start();
			oInstSvc.WaitForExit();
		}
	}
	#endregion Service Setup/Uninstaller
	#endregion Server/Workstation Service Setup/Installer

    /// <summary>
    /// Holds one macro: its key, its raw value and its expanded value.
    /// </summary>
    public class MacroExpansion
    {
        private string m_strKey = null;
        private string m_strValue = null;
        private string m_strExpandedValue = null;

        // Properties
        public string Key
        {
            get
            {
                return m_strKey;
            }
            set
            {
                m_strKey = value;
            }
        }

        public string Value
        {
            get
            {
                return m_strValue;
            }
            set
            {
                m_strValue = value;
            }
        }

        public string ExpandedValue
        {
            get
            {
                return m_strExpandedValue;
            }
            set
            {
                m_strExpandedValue = value;
            }
        }
    }

    /// <summary>
    /// XmlType makes XML serialization use the type name "Notification" instead of
    /// NotificationData.
    /// </summary>
    [XmlType(TypeName = "Notification")]
    public class NotificationData
    {
        private int m_iID;
        private string m_notificationReason;
        private MacroExpansion[] m_macroExpansionList;

        // Properties
        public int ID
        {
            get
            {
                return m_iID;
            }
            set
            {
                m_iID = value;
            }
        }

        public string Reason
        {
            get
            {
                return m_notificationReason;
            }
            set
            {
                m_notificationReason = value;
            }
        }

        public MacroExpansion[] MacroExpansionList
        {
            get
            {
                return m_macroExpansionList;
            }
            set
            {
                m_macroExpansionList = value;
            }
        }

    }

    /// <summary>
    /// Holds a service URL, an API key and a list of notification entries.
    /// </summary>
    public class KFSNotification
    {
        private string m_strServiceURL;
        private string m_strAPIKey;
        private NotificationData[] m_notificationList;

        public string ServiceURL
        {
            get
            {
                return m_strServiceURL;
            }
            set
            {
                m_strServiceURL = value;
            }
        }

        public string APIKey
        {
            get
            {
                return m_strAPIKey;
            }
            set
            {
                m_strAPIKey = value;
            }
        }

        public NotificationData[] NotificationList
        {
            get
            {
                return m_notificationList;
            }
            set
            {
                m_notificationList = value;
            }
        }
    }
}
