using System;
using Galtarix.Licensing;

namespace Galtarix.SAL.Server
{
    public partial class SALicInterface
    {
        /// <summary>
        /// Sets the server's rules, takes a new boot guid (so clients of an earlier start see the
        /// restart) and starts the clean-up of dead and idle connections.
        /// </summary>
        internal void InitWithoutFlusher(bool bIsStandaloneServer, int nMaxSessionNonEnterprise)
        {
            m_bIsStandaloneServer = bIsStandaloneServer;
            m_nMaxSessionsNonEnterprise = nMaxSessionNonEnterprise;
            m_oBootGuid = Guid.NewGuid();
            m_oLicConnCleanup = new LicenseCleanupWorker(this, TimeSpan.FromMinutes(5));
        }
    }
}
