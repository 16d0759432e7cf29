/*
 * Calls BackgroundFlush on the license implementation object from a background worker at the given
 * delay, at normal thread priority. HandleException ignores every exception it receives.
 */
using System;
using Galtarix.SAL.Common;
using Galtarix.SAL.SALicImpLib;
using System.Threading;

namespace Galtarix.SAL.Server
{
    class SALicBackgroundFlusher : SABackgroundWorker
    {
        private CLicInterfaceImpClass m_oImp;

        internal SALicBackgroundFlusher(CLicInterfaceImpClass oImp, TimeSpan oDelayTime)
            : base(oDelayTime, ThreadPriority.Normal)
        {
            // The implementation object is assigned before OnStart runs, so the first DoWork can
            // already use it.
            m_oImp = oImp;
            OnStart();
        }
        protected override void HandleException(Exception oException)
        {
        }

        protected override string GetBackgroundThreadName()
        {
            return "License Server Background Flusher";
        }
        protected override bool DoWork()
        {
            m_oImp.BackgroundFlush();
            return false;
        }
    }
}
