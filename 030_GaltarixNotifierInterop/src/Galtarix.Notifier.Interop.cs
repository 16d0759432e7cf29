/*
 * Declares the .NET side of a COM notifier object, and bridges its COM events to .NET delegates.
 * Method calls on CaptureNotifierClass go straight through the ICaptureNotifier layout to the COM
 * server. For events, each add_ call on _ICaptureNotifierEvents_EventProvider lazily finds the
 * event connection point on the container, creates one _ICaptureNotifierEvents_SinkHelper holding
 * the handler, and advises it. When the server fires an event, it calls the sink, and the sink
 * forwards to its delegate. The provider's connection point and sink list are shared state guarded
 * by a Monitor lock on the provider; the last remove_ or Dispose tears the connection down so a
 * later add_ reconnects.
 */
using System;
using System.Threading;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Collections;
using Microsoft.Win32;

namespace Galtarix.Notifier.Interop
{
	/// <summary>
	/// Implements the event interface so the COM source can call it. The provider sets only one of
	/// the four delegate fields on each sink it creates, so for any event other than that one the
	/// sink's method does nothing.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class _ICaptureNotifierEvents_SinkHelper : _ICaptureNotifierEvents
	{
		/// <summary>
		/// Fields are public so the provider can fill them in directly after Advise has returned
		/// the cookie.
		/// </summary>
		public _ICaptureNotifierEvents_WorkflowStatusChangedEventHandler m_WorkflowStatusChangedDelegate;
		public _ICaptureNotifierEvents_ActiveDocLogChangedEventHandler m_ActiveDocLogChangedDelegate;
		public _ICaptureNotifierEvents_FinishedDocLogChangedEventHandler m_FinishedDocLogChangedDelegate;
		public _ICaptureNotifierEvents_StationLogChangedEventHandler m_StationLogChangedDelegate;
		/// <summary>
		/// Cookie returned by IConnectionPoint.Advise for this sink. Unadvise needs this exact
		/// value to detach the sink, so it must not be changed after the provider stores it.
		/// </summary>
		public int m_dwCookie;

		/// <summary>
		/// Called by the COM source. When no workflow delegate is set, because this sink was
		/// created for another event, the call is silently ignored.
		/// </summary>
		public void WorkflowStatusChanged(string a, int b)
		{
			if (m_WorkflowStatusChangedDelegate != null)
			{
				m_WorkflowStatusChangedDelegate(a, b);
				return;
			}
		}

		public void ActiveDocLogChanged()
		{
			if (m_ActiveDocLogChangedDelegate != null)
			{
				m_ActiveDocLogChangedDelegate();
				return;
			}
		}

		public void FinishedDocLogChanged()
		{
			if (m_FinishedDocLogChangedDelegate != null)
			{
				m_FinishedDocLogChangedDelegate();
				return;
			}
		}

		public void StationLogChanged(string a)
		{
			if (m_StationLogChangedDelegate != null)
			{
				m_StationLogChangedDelegate(a);
				return;
			}
		}

		/// <summary>
		/// Internal, so only code in this assembly creates sinks. A sink starts with a zero cookie
		/// and no delegates until an add_ method fills them.
		/// </summary>
		internal _ICaptureNotifierEvents_SinkHelper()
		{
			this.m_dwCookie = 0;
			this.m_WorkflowStatusChangedDelegate = null;
			this.m_ActiveDocLogChangedDelegate = null;
			this.m_FinishedDocLogChangedDelegate = null;
			this.m_StationLogChangedDelegate = null;
		}

	}

	internal sealed partial class _ICaptureNotifierEvents_EventProvider : _ICaptureNotifierEvents_Event, IDisposable
	{
		/// <summary>
		/// Held weakly so the provider does not by itself keep the COM container alive. Init reads
		/// Target each time a connection is (re)established.
		/// </summary>
		private WeakReference m_wkConnectionPointContainer;
		/// <summary>
		/// One entry per successful add_ call, each a sink with one delegate. It is null before the
		/// first Init and again after the last removal or Dispose; Init creates it and Init,
		/// remove_ and Dispose clear it together with m_ConnectionPoint.
		/// </summary>
		private ArrayList m_aEventSinkHelpers;
		/// <summary>
		/// Null means not connected. Every add_ method tests this to decide whether Init must run
		/// first.
		/// </summary>
		private IConnectionPoint m_ConnectionPoint;

		/// <summary>
		/// Asks the container for the connection point matching the fixed interface identifier,
		/// then starts an empty sink list. Runs only under the lock, from an add_ method, when no
		/// connection point is held.
		/// </summary>
		private void Init()
		{
			IConnectionPoint a = null;
			Guid identifier = new Guid(new byte[] { 11, 44, 96, 139, 129, 185, 135, 68, 168, 147, 96, 218, 194, 192, 82, 187 });
			((IConnectionPointContainer)m_wkConnectionPointContainer.Target).FindConnectionPoint(ref identifier, out a);
			this.m_ConnectionPoint = (IConnectionPoint)a;
			this.m_aEventSinkHelpers = new ArrayList();
		}

		/// <summary>
		/// The sink is advised before the delegate is stored, and added to the list only after
		/// Advise returns. If Advise throws, the list is unchanged. Adding the same handler twice
		/// creates two separate sinks, each with its own cookie.
		/// </summary>
		public void add_WorkflowStatusChanged(_ICaptureNotifierEvents_WorkflowStatusChangedEventHandler handler)
		{
			bool lockTaken = false;
			try
			{
				// The lockTaken overload lets the finally block exit the monitor only if it was
				// really entered.
				Monitor.Enter(this, ref lockTaken);
				
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				_ICaptureNotifierEvents_SinkHelper sink = new _ICaptureNotifierEvents_SinkHelper();
				int iCookie = 0;
				m_ConnectionPoint.Advise(sink, out iCookie);
				sink.m_dwCookie = iCookie;
				sink.m_WorkflowStatusChangedDelegate = handler;
				m_aEventSinkHelpers.Add((object)sink);
			}
			finally
			{
				if (lockTaken)
				{
					System.Threading.Monitor.Exit(this);
				}
			}
		}

		/// <summary>
		/// Scans sinks from index 0 and removes only the first one whose workflow delegate equals
		/// the handler, so one call undoes one add. Sinks made for other events have a null field
		/// here and are skipped. A null list or no match leaves everything unchanged.
		/// </summary>
		public void remove_WorkflowStatusChanged(_ICaptureNotifierEvents_WorkflowStatusChangedEventHandler handler)
		{
			bool lockTaken = false;
			try
			{
				Monitor.Enter(this, ref lockTaken);
				
				if (this.m_aEventSinkHelpers != null)
				{
					// num is the count before RemoveAt, so num <= 1 below means the sink just
					// removed was the only one. For example, with one sink num is 1, and after
					// removal the list is empty and the connection is released.
					int num = this.m_aEventSinkHelpers.Count;
					int index = 0;
					if (0 < num)
					{
						while (true)
						{
							_ICaptureNotifierEvents_SinkHelper helper = (_ICaptureNotifierEvents_SinkHelper)this.m_aEventSinkHelpers[index];
							if (helper.m_WorkflowStatusChangedDelegate != null && ((helper.m_WorkflowStatusChangedDelegate.Equals(handler) ? 1 : 0) != 0))
							{
								this.m_aEventSinkHelpers.RemoveAt(index);
								this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
								// Releasing the connection point and nulling both fields returns
								// the provider to its unconnected state. The next add_ then calls
								// Init again instead of using a released object.
								if (num <= 1)
								{
									Marshal.ReleaseComObject(this.m_ConnectionPoint);
									this.m_ConnectionPoint = null;
									this.m_aEventSinkHelpers = null;
								}
								break;
							}
							// Stops after the last index; with num = 3 the loop checks indexes 0,
							// 1 and 2, then breaks without a match.
							if ((index + 1) >= num)
							{
								break;
							}
							index++;
						}
					}
				}
			}
			finally
			{
				if (lockTaken)
				{
					System.Threading.Monitor.Exit(this);
				}
			}
		}

		/// <summary>
		/// Same steps as add_WorkflowStatusChanged, but the new sink carries only the active-log
		/// delegate; the cast leaves the handler unchanged.
		/// </summary>
		public void add_ActiveDocLogChanged(_ICaptureNotifierEvents_ActiveDocLogChangedEventHandler handler)
		{
			bool lockTaken = false;
			try
			{
				Monitor.Enter(this, ref lockTaken);
				
				if (this.m_ConnectionPoint == null)
				{
					this.Init();
				}
				_ICaptureNotifierEvents_SinkHelper helper = new _ICaptureNotifierEvents_SinkHelper();
				int num = 0;
				this.m_ConnectionPoint.Advise(helper, out num);
				helper.m_dwCookie = num;
				helper.m_ActiveDocLogChangedDelegate = (_ICaptureNotifierEvents_ActiveDocLogChangedEventHandler)handler;
				this.m_aEventSinkHelpers.Add(helper);
			}
			finally
			{
				if (lockTaken)
				{
					System.Threading.Monitor.Exit(this);
				}
			}
		}

		/// <summary>
		/// Same scan as remove_WorkflowStatusChanged, matching on the active-log delegate field;
		/// the last removal releases the connection point.
		/// </summary>
		public void remove_ActiveDocLogChanged(_ICaptureNotifierEvents_ActiveDocLogChangedEventHandler handler)
		{
			bool lockTaken = false;
			try
			{
				Monitor.Enter(this, ref lockTaken);
				
				if (this.m_aEventSinkHelpers != null)
				{
					int num = this.m_aEventSinkHelpers.Count;
					int num2 = 0;
					if (0 < num)
					{
						while (true)
						{
							_ICaptureNotifierEvents_SinkHelper helper = (_ICaptureNotifierEvents_SinkHelper)this.m_aEventSinkHelpers[num2];
							if (helper.m_ActiveDocLogChangedDelegate != null && ((helper.m_ActiveDocLogChangedDelegate.Equals(handler) ? 1 : 0) != 0))
							{
								this.m_aEventSinkHelpers.RemoveAt(num2);
								this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
								if (num <= 1)
								{
									Marshal.ReleaseComObject(this.m_ConnectionPoint);
									this.m_ConnectionPoint = null;
									this.m_aEventSinkHelpers = null;
								}
								break;
							}
							if ((num2 + 1) >= num)
							{
								break;
							}
							num2++;
						}
					}
				}
			}
			finally
			{
				if (lockTaken)
				{
					System.Threading.Monitor.Exit(this);
				}
			}
		}

		/// <summary>
		/// Same steps as add_WorkflowStatusChanged, storing the finished-log delegate on its own
		/// new sink.
		/// </summary>
		public void add_FinishedDocLogChanged(_ICaptureNotifierEvents_FinishedDocLogChangedEventHandler handler)
		{
			bool lockTaken = false;
			try
			{
				Monitor.Enter(this, ref lockTaken);
				
				if (this.m_ConnectionPoint == null)
				{
					this.Init();
				}
				_ICaptureNotifierEvents_SinkHelper helper = new _ICaptureNotifierEvents_SinkHelper();
				int num = 0;
				this.m_ConnectionPoint.Advise(helper, out num);
				helper.m_dwCookie = num;
				helper.m_FinishedDocLogChangedDelegate = (_ICaptureNotifierEvents_FinishedDocLogChangedEventHandler)handler;
				this.m_aEventSinkHelpers.Add(helper);
			}
			finally
			{
				if (lockTaken)
				{
					System.Threading.Monitor.Exit(this);
				}
			}
		}

		/// <summary>
		/// Same scan as remove_WorkflowStatusChanged, matching on the finished-log delegate field.
		/// </summary>
		public void remove_FinishedDocLogChanged(_ICaptureNotifierEvents_FinishedDocLogChangedEventHandler handler)
		{
			bool lockTaken = false;
			try
			{
				Monitor.Enter(this, ref lockTaken);
				
				if (this.m_aEventSinkHelpers != null)
				{
					int num = this.m_aEventSinkHelpers.Count;
					int num2 = 0;
					if (0 < num)
					{
						while (true)
						{
							_ICaptureNotifierEvents_SinkHelper helper = (_ICaptureNotifierEvents_SinkHelper)this.m_aEventSinkHelpers[num2];
							if (helper.m_FinishedDocLogChangedDelegate != null && ((helper.m_FinishedDocLogChangedDelegate.Equals(handler) ? 1 : 0) != 0))
							{
								this.m_aEventSinkHelpers.RemoveAt(num2);
								this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
								if (num <= 1)
								{
									Marshal.ReleaseComObject(this.m_ConnectionPoint);
									this.m_ConnectionPoint = null;
									this.m_aEventSinkHelpers = null;
								}
								break;
							}
							if ((num2 + 1) >= num)
							{
								break;
							}
							num2++;
						}
					}
				}
			}
			finally
			{
				if (lockTaken)
				{
					System.Threading.Monitor.Exit(this);
				}
			}
		}

		/// <summary>
		/// Same steps as add_WorkflowStatusChanged, storing the station-log delegate on its own new
		/// sink.
		/// </summary>
		public void add_StationLogChanged(_ICaptureNotifierEvents_StationLogChangedEventHandler handler)
		{
			bool lockTaken = false;
			try
			{
				Monitor.Enter(this, ref lockTaken);
				
				if (this.m_ConnectionPoint == null)
				{
					this.Init();
				}
				_ICaptureNotifierEvents_SinkHelper helper = new _ICaptureNotifierEvents_SinkHelper();
				int num = 0;
				this.m_ConnectionPoint.Advise(helper, out num);
				helper.m_dwCookie = num;
				helper.m_StationLogChangedDelegate = (_ICaptureNotifierEvents_StationLogChangedEventHandler)handler;
				this.m_aEventSinkHelpers.Add(helper);
			}
			finally
			{
				if (lockTaken)
				{
					System.Threading.Monitor.Exit(this);
				}
			}
		}

		/// <summary>
		/// Same scan as remove_WorkflowStatusChanged, matching on the station-log delegate field.
		/// </summary>
		public void remove_StationLogChanged(_ICaptureNotifierEvents_StationLogChangedEventHandler handler)
		{
			bool lockTaken = false;
			try
			{
				Monitor.Enter(this, ref lockTaken);
				
				if (this.m_aEventSinkHelpers != null)
				{
					int num = this.m_aEventSinkHelpers.Count;
					int num2 = 0;
					if (0 < num)
					{
						while (true)
						{
							_ICaptureNotifierEvents_SinkHelper helper = (_ICaptureNotifierEvents_SinkHelper)this.m_aEventSinkHelpers[num2];
							if (helper.m_StationLogChangedDelegate != null && ((helper.m_StationLogChangedDelegate.Equals(handler) ? 1 : 0) != 0))
							{
								this.m_aEventSinkHelpers.RemoveAt(num2);
								this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
								if (num <= 1)
								{
									Marshal.ReleaseComObject(this.m_ConnectionPoint);
									this.m_ConnectionPoint = null;
									this.m_aEventSinkHelpers = null;
								}
								break;
							}
							if ((num2 + 1) >= num)
							{
								break;
							}
							num2++;
						}
					}
				}
			}
			finally
			{
				if (lockTaken)
				{
					System.Threading.Monitor.Exit(this);
				}
			}
		}

		/// <summary>
		/// The cast throws InvalidCastException if the container does not implement
		/// IConnectionPointContainer. No connection is made here; that waits for the first add_
		/// call.
		/// </summary>
		public _ICaptureNotifierEvents_EventProvider(object container)
		{
			this.m_wkConnectionPointContainer = new WeakReference((IConnectionPointContainer)container, false);
		}

		/// <summary>
		/// Detaches every sink still listed and releases the connection point under the lock. If
		/// the provider never connected, or all handlers were already removed, nothing happens
		/// besides SuppressFinalize.
		/// </summary>
		public void Dispose()
		{
			bool lockTaken = false;
			try
			{
				Monitor.Enter(this, ref lockTaken);
				if (this.m_ConnectionPoint != null)
				{
					// Safe to read the list here because Init, remove_ and Dispose always set or
					// clear it together with m_ConnectionPoint, so a non-null connection point
					// means a list exists.
					int count = this.m_aEventSinkHelpers.Count;
					for (int i = 0; i < count; i++)
					{
						_ICaptureNotifierEvents_SinkHelper helper = (_ICaptureNotifierEvents_SinkHelper)this.m_aEventSinkHelpers[i];
						this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
					}
					Marshal.ReleaseComObject(this.m_ConnectionPoint);
					this.m_ConnectionPoint = null;
					this.m_aEventSinkHelpers = null;
				}
			}
			finally
			{
				if (lockTaken)
				{
					System.Threading.Monitor.Exit(this);
				}
			}
			GC.SuppressFinalize(this);
		}
	}

	/// <summary>
	/// Document states with values starting at 1.
	/// </summary>
	[Guid("D3326B81-8236-4BFE-9EBE-FCC98FF4AC88")]
	public enum CaptureDocStatus
	{
		DS_PENDING = 1,
		DS_ACTIVE = 2,
		DS_FINISHED = 3,
		DS_FINISHEDHADERRORS = 4,
		DS_HUNG = 5
	}

	/// <summary>
	/// ComImport class whose extern members the runtime forwards to the COM object.
	/// ComSourceInterfaces names the event interface, which is how this class can offer the events
	/// declared by _ICaptureNotifierEvents_Event. Most members return an int status whose meaning
	/// the COM server defines; GetErrorStrings returns a string instead.
	/// </summary>
	[ComImport]
	[ComSourceInterfaces("Galtarix.Notifier.Interop._ICaptureNotifierEvents\0\0")]
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	[Guid("09E09531-2F38-421F-9ACA-A0C2CBAD9F13")]
	public class CaptureNotifierClass : ICaptureNotifier, CaptureNotifier, _ICaptureNotifierEvents_Event
	{
		/// <summary>
		/// The DispIds on this class match those on ICaptureNotifier, member for member.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(2)]
		public virtual extern int EnumerateWorkflows(
			[MarshalAs(UnmanagedType.BStr)] out string workflows
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(3)]
		public virtual extern int EnumerateFontSets(
			[MarshalAs(UnmanagedType.BStr)] out string fontSets
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(4)]
		public virtual extern int EnumerateActiveStations(
			[MarshalAs(UnmanagedType.BStr)] out string stationList
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(5)]
		public virtual extern int EnumerateDictionaries(
			[MarshalAs(UnmanagedType.BStr)] out string dictionaryList
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(6)]
		public virtual extern int EnumerateZoneFiles(
			[MarshalAs(UnmanagedType.BStr)] out string zoneFiles
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(7)]
		public virtual extern int GetWorkflowStatus(
			[In] [MarshalAs(UnmanagedType.BStr)] string Workflow,
			out int wfStatus
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(8)]
		public virtual extern int DoesDocExist(
			[In] [MarshalAs(UnmanagedType.BStr)] string Workflow,
			[In] [MarshalAs(UnmanagedType.BStr)] string DocName
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(9)]
		public virtual extern int DeleteDocument(
			[In] [MarshalAs(UnmanagedType.BStr)] string Workflow,
			[In] [MarshalAs(UnmanagedType.BStr)] string DocName
		);

		/// <summary>
		/// RecordNum selects a log record; the record comes back as a COM interface reference.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(12)]
		public virtual extern int GetActiveLogEntry(
			[In] int RecordNum,
			[MarshalAs(UnmanagedType.Interface)] out CaptureDocRecord record
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(13)]
		public virtual extern int GetFinishedLogEntry(
			[In] int RecordNum,
			[MarshalAs(UnmanagedType.Interface)] out CaptureDocRecord record
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(14)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetErrorStrings(
			[In] [MarshalAs(UnmanagedType.BStr)] string ErrorList
		);

		/// <summary>
		/// Selects a record within the log of the named station.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(16)]
		public virtual extern int GetStationLogEntry(
			[In] [MarshalAs(UnmanagedType.BStr)] string station,
			[In] int RecordNum,
			[MarshalAs(UnmanagedType.Interface)] out CaptureStationRecord record
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(17)]
		public virtual extern int NotifierInitialize(
			[In] [MarshalAs(UnmanagedType.BStr)] string hubDir
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(18)]
		public virtual extern int NotifierUninitialize();
	}

	[Guid("477F3DFF-DF22-477D-9F73-CC3642A42CD8")]
	public enum CaptureNotifierStatus
	{
		NE_SUCCESS = 1,
		NE_UNEXPECTEDEXCEPTION = 2,
		NE_HUBNOTSET = 3,
		NE_INVALIDWORKFLOW = 4,
		NE_HUBACCESSERROR = 5,
		NE_INVALIDHUB = 6,
		NE_QUERYFAILURE = 7
	}

	[Guid("747A0D7F-E1A9-40E6-9B98-5BE072EAA9DF")]
	public enum CaptureWorkflowStatus
	{
		WS_ACTIVE = 1,
		WS_CAPPED = 2,
		WS_STOPPED = 3,
		WS_LOCKED = 4
	}

	/// <summary>
	/// Dual interface: callers may bind through the vtable or through IDispatch with the DispIds.
	/// For a ComImport interface the member order defines the vtable layout, so reordering or
	/// inserting members would make calls land on the wrong server methods.
	/// </summary>
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	[Guid("9E17C457-3469-423B-A569-0EA302968741")]
	public interface ICaptureNotifier
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(2)]
		int EnumerateWorkflows(
			[MarshalAs(UnmanagedType.BStr)] out string workflows
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(3)]
		int EnumerateFontSets(
			[MarshalAs(UnmanagedType.BStr)] out string fontSets
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(4)]
		int EnumerateActiveStations(
			[MarshalAs(UnmanagedType.BStr)] out string stationList
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(5)]
		int EnumerateDictionaries(
			[MarshalAs(UnmanagedType.BStr)] out string dictionaryList
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(6)]
		int EnumerateZoneFiles(
			[MarshalAs(UnmanagedType.BStr)] out string zoneFiles
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(7)]
		int GetWorkflowStatus(
			[In] [MarshalAs(UnmanagedType.BStr)] string Workflow,
			out int wfStatus
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(8)]
		int DoesDocExist(
			[In] [MarshalAs(UnmanagedType.BStr)] string Workflow,
			[In] [MarshalAs(UnmanagedType.BStr)] string DocName
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(9)]
		int DeleteDocument(
			[In] [MarshalAs(UnmanagedType.BStr)] string Workflow,
			[In] [MarshalAs(UnmanagedType.BStr)] string DocName
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(12)]
		int GetActiveLogEntry(
			[In] int RecordNum,
			[MarshalAs(UnmanagedType.Interface)] out CaptureDocRecord record
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(13)]
		int GetFinishedLogEntry(
			[In] int RecordNum,
			[MarshalAs(UnmanagedType.Interface)] out CaptureDocRecord record
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(14)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetErrorStrings(
			[In] [MarshalAs(UnmanagedType.BStr)] string ErrorList
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(16)]
		int GetStationLogEntry(
			[In] [MarshalAs(UnmanagedType.BStr)] string station,
			[In] int RecordNum,
			[MarshalAs(UnmanagedType.Interface)] out CaptureStationRecord record
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(17)]
		int NotifierInitialize(
			[In] [MarshalAs(UnmanagedType.BStr)] string hubDir
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(18)]
		int NotifierUninitialize();
	}

	[Guid("4A479549-69E7-4DEC-AF83-94C1EC6129C5")]
	public enum StationLogEventType
	{
		SL_INFO = 1,
		SL_WARNING = 2,
		SL_ERROR = 3,
		SL_DIAGNOSTIC = 4,
		SL_RESULT = 5
	}

	/// <summary>
	/// Dispatch-only interface the COM source calls by DispId when it raises events;
	/// _ICaptureNotifierEvents_SinkHelper implements it, and parameter types must match what the
	/// source sends.
	/// </summary>
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[Guid("8B602C0B-B981-4487-A893-60DAC2C052BB")]
	public interface _ICaptureNotifierEvents
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1)]
		void WorkflowStatusChanged(
			[In] [MarshalAs(UnmanagedType.BStr)] string Workflow,
			[In] int Status
		);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(2)]
		void ActiveDocLogChanged();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(3)]
		void FinishedDocLogChanged();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(4)]
		void StationLogChanged(
			[In] [MarshalAs(UnmanagedType.BStr)] string station
		);
	}

	/// <summary>
	/// Not visible to COM; used only on the .NET side as the types stored in the sink helper.
	/// </summary>
	[ComVisible(false)]
	public delegate void _ICaptureNotifierEvents_ActiveDocLogChangedEventHandler();

	[ComVisible(false)]
	public delegate void _ICaptureNotifierEvents_FinishedDocLogChangedEventHandler();

	/// <summary>
	/// Receives the station string passed to StationLogChanged.
	/// </summary>
	[ComVisible(false)]
	public delegate void _ICaptureNotifierEvents_StationLogChangedEventHandler(
		[In] [MarshalAs(UnmanagedType.BStr)] string station);

	/// <summary>
	/// Mirrors WorkflowStatusChanged; Status arrives as a plain int, not as CaptureWorkflowStatus.
	/// </summary>
	[ComVisible(false)]
	public delegate void _ICaptureNotifierEvents_WorkflowStatusChangedEventHandler(
		[In] [MarshalAs(UnmanagedType.BStr)] string Workflow,
		[In] int Status);

	/// <summary>
	/// Same members and values as CaptureNotifierStatus.
	/// </summary>
	public enum __MIDL___MIDL_itf_Notifier_0000_0001
	{
		NE_SUCCESS = 1,
		NE_UNEXPECTEDEXCEPTION = 2,
		NE_HUBNOTSET = 3,
		NE_INVALIDWORKFLOW = 4,
		NE_HUBACCESSERROR = 5,
		NE_INVALIDHUB = 6,
		NE_QUERYFAILURE = 7
	}

	/// <summary>
	/// Same members and values as CaptureWorkflowStatus.
	/// </summary>
	public enum __MIDL___MIDL_itf_Notifier_0000_0002
	{
		WS_ACTIVE = 1,
		WS_CAPPED = 2,
		WS_STOPPED = 3,
		WS_LOCKED = 4
	}

	/// <summary>
	/// Same members and values as CaptureDocStatus.
	/// </summary>
	public enum __MIDL___MIDL_itf_Notifier_0000_0003
	{
		DS_PENDING = 1,
		DS_ACTIVE = 2,
		DS_FINISHED = 3,
		DS_FINISHEDHADERRORS = 4,
		DS_HUNG = 5
	}

	/// <summary>
	/// Same members and values as StationLogEventType.
	/// </summary>
	public enum __MIDL___MIDL_itf_Notifier_0000_0004
	{
		SL_INFO = 1,
		SL_WARNING = 2,
		SL_ERROR = 3,
		SL_DIAGNOSTIC = 4,
		SL_RESULT = 5
	}
}
