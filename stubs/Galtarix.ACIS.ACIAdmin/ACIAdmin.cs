// Stand-in for the central site host's admin notifier: it tells the host's processes that the
// distributed-capture configuration changed. Here each broadcast is counted and raised as an event
// to the host in this process.
using System;

namespace Galtarix.ACIS.ACISInterface
{
	public static class ACIAdmin
	{
		private static int sm_nBroadcasts;

		/// <summary>Raised for each broadcast change notification.</summary>
		public static event EventHandler ChangeBroadcast;

		/// <summary>How many change notifications this process has broadcast.</summary>
		public static int BroadcastCount
		{
			get { return sm_nBroadcasts; }
		}

		public static void BroadcastChangeNotification()
		{
			System.Threading.Interlocked.Increment(ref sm_nBroadcasts);
			EventHandler oHandler = ChangeBroadcast;
			if (oHandler != null)
			{
				oHandler(null, EventArgs.Empty);
			}
		}
	}
}
