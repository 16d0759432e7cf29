using System.Threading;

namespace Galtarix.ACService.Utility
{
	/// <summary>
	/// Helpers shared by the capture service and its clients.
	/// </summary>
	public class Utility
	{
		/// <summary>
		/// Opens (or creates) the named per-process event that tells a capture process a batch is available.
		/// The service sets it and the process's BatchNotifier waits on it, so both get the same event for one id.
		/// </summary>
		public static EventWaitHandle CreateEvent(int lACProcessId)
		{
			return new EventWaitHandle(false, EventResetMode.ManualReset, "Galtarix.BatchNotification." + lACProcessId.ToString());
		}
	}
}
