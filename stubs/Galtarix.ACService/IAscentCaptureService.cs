// Stand-in for the capture service host's plug-in contract (Galtarix.ACService): the interfaces a
// service plug-in implements and the utility object the host hands it, with the members the plug-ins use.
namespace Galtarix.ACService
{
	/// <summary>A resource the host must provide before it starts a service.</summary>
	public class RequiredResource
	{
		public string Name;
	}

	/// <summary>What the host offers its services: its event log and the capture log.</summary>
	public interface IServiceUtil
	{
		void WriteEventLogEntryError(string strMessage);

		void WriteCaptureLogEntry(string strSource, int nLine, int nBatchId, int nErrorNumber, int nReserved1, int nReserved2, string strMessage, string strDetails, string strExtra);
	}

	/// <summary>A service plug-in: the host creates it from its registry entry, calls Init, then Start and, on shutdown, Stop.</summary>
	public interface IAscentCaptureService
	{
		void Init(IServiceUtil oServiceUtil);
		void Start();
		void Stop();
		string[] ValidateErrorResources();
		string[] ValidateWarningResources();
		string[] Dependencies { get; }
		string DisplayName { get; }
		long HelpID { get; }
		string Key { get; }
		string Protocol { get; }
		bool RequiredLogonUser { get; }
		RequiredResource[] RequiredResources { get; }
	}
}
