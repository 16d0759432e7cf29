/*
 * Runs SALicInterface.LicConnectionCleanup on a background worker at the configured delay, at
 * normal thread priority. Any exception passed to HandleException is discarded.
 */
using System;
using System.Threading;
using Galtarix.SAL.Common;


namespace Galtarix.SAL.Server
{
	/// <summary>
	/// Background worker that periodically cleans up license server connections.
	/// </summary>
	class SALicBackgroundConnectionCleanup : SABackgroundWorker
	{
		private SALicInterface m_oLicInf;
		internal SALicBackgroundConnectionCleanup(SALicInterface oLicInf, TimeSpan oDelayTime)
			: base(oDelayTime, ThreadPriority.Normal)
		{
			// The interface is stored before OnStart is called, so anything OnStart sets off sees
			// the field already assigned.
			m_oLicInf = oLicInf;
			OnStart();
		}
		protected override void HandleException(Exception oException)
		{
		}

		protected override string GetBackgroundThreadName()
		{
			return "License Server Connection Cleanup";
		}


		protected override bool DoWork()
		{
			m_oLicInf.LicConnectionCleanup();
			return false;
		}
	}
}
