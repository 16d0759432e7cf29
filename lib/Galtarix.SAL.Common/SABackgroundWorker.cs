/*
 * Runs subclass work on one background thread. OnStart resets the shared stop event and starts the
 * thread. Run waits the delay, then calls DoWork for as long as it returns true and no stop has
 * been set. OnStop sets the event and joins the thread. An exception from DoWork goes to
 * HandleException, and the loop then waits another delay.
 */
using System;
using System.Threading;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// A background thread that calls DoWork after each delay until OnStop. DoWork returns true
    /// when more work is waiting, so it is called again at once.
    /// </summary>
    public abstract class SABackgroundWorker
    {
        private readonly TimeSpan m_oDelayTime;
        private readonly ThreadPriority m_ePriority;
        private readonly ManualResetEvent m_oStop = new ManualResetEvent(false);
        private Thread m_oThread;

        protected SABackgroundWorker(TimeSpan oDelayTime, ThreadPriority ePriority)
        {
            m_oDelayTime = oDelayTime;
            m_ePriority = ePriority;
        }

        protected abstract void HandleException(Exception oException);

        protected abstract string GetBackgroundThreadName();

        protected abstract bool DoWork();

        public void OnStart()
        {
            // Without this reset, a worker restarted after OnStop would find the event still set,
            // and its new thread would end at once.
            m_oStop.Reset();
            m_oThread = new Thread(Run);
            m_oThread.Name = GetBackgroundThreadName();
            m_oThread.Priority = m_ePriority;
            m_oThread.IsBackground = true;
            m_oThread.Start();
        }

        public void OnStop()
        {
            m_oStop.Set();
            // Skipping the join on the worker's own thread keeps a call from DoWork or
            // HandleException from waiting on itself forever.
            if (m_oThread != null && m_oThread != Thread.CurrentThread)
                m_oThread.Join();
            m_oThread = null;
        }

        private void Run()
        {
            while (!m_oStop.WaitOne(m_oDelayTime))
            {
                try
                {
                    while (DoWork() && !m_oStop.WaitOne(0))
                    {
                    }
                }
                catch (Exception oException)
                {
                    HandleException(oException);
                }
            }
        }
    }
}
