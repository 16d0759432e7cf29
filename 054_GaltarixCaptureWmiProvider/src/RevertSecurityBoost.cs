/*
 * Suspends an active security boost for the lifetime of a using or try..finally scope and restores
 * it on disposal. A static configuration flag, read lazily, decides whether the boost server is
 * used at all. When it is off, construction and disposal only set flags. The constructor reverts
 * only an active boost. Dispose re-boosts only what this instance reverted, then cleans up and
 * releases the COM object.
 */
namespace Galtarix.Capture.WmiProvider
{
    using System;
    using Galtarix.ACSBST;

    // Encapsulates the use of security boost server.
    // Use in try .. finally to ensure consistent use of add/remove methods
    internal class RevertSecurityBoost : IDisposable
    {
        private static string sm_sInitPwd = "<security-boost-init-password>";
        /// <summary>
        /// -1 means the configuration has not been read yet. After reading, it holds the integer
        /// found, and only 1 enables monitoring.
        /// </summary>
        private static int sm_nSupportMonitoring = -1;
        private IBst m_oSecurityBoost;
        /// <summary>
        /// True only when this instance called Revert, so Dispose never boosts a boost it did not
        /// remove.
        /// </summary>
        private bool m_bReverted;
        private bool disposedValue;

        private static bool SupportMonitoring
        {
            get
            {
                // Read at most once per process in normal use, since ReadConfiguration always
                // replaces -1, with a failure storing 0.
                if (sm_nSupportMonitoring == -1)
                    ReadConfiguration();

                return sm_nSupportMonitoring == 1;
            }
        }

        private static void ReadConfiguration()
        {
            Galtarix.ACConfiguration.ACConfig oACConfig = new Galtarix.ACConfiguration.ACConfig();

            try
            {
                Galtarix.RENLETEC.Xml.DataElement oRootElement = new Galtarix.RENLETEC.Xml.DataElement();
                oACConfig.Initialize("", "");
                oRootElement.SetXmlString(oACConfig.Read());
                Galtarix.RENLETEC.Xml.DataElement oSecurityBoostElement = oRootElement.FindChildElementByName("SecurityBoost");
                if (!oSecurityBoostElement.IsNull())
                {
                    bool bEnableSecurityBoost = oSecurityBoostElement.GetBooleanAttribute("Enable", false);
                    // Enable="true" with SupportMonitoring="2" stores 2, which is not 1, so
                    // monitoring stays off. When Enable is absent or false, 0 is stored regardless
                    // of SupportMonitoring.
                    sm_nSupportMonitoring =  bEnableSecurityBoost ? oSecurityBoostElement.GetIntAttribute("SupportMonitoring", 0) : 0;
                }
                else
                {
                    sm_nSupportMonitoring = 0; 
                }
            }
            catch
            {
                // Any failure reading or parsing the configuration disables monitoring rather than
                // propagating.
                sm_nSupportMonitoring = 0; 
            }
        }

        // ---------------------------------------------------------
        // Constructors
        // ---------------------------------------------------------
        public RevertSecurityBoost()
        {
            m_bReverted = false;

            if (SupportMonitoring)
            {
                m_oSecurityBoost = new CBstClass();
                // Init is called before IsBoostActive or Revert use the server object.
                m_oSecurityBoost.Init( ref sm_sInitPwd );
                if  ( m_oSecurityBoost.IsBoostActive() )
                {
                    m_oSecurityBoost.Revert();
                    m_bReverted = true;
                }
            }
        }

        protected virtual void Dispose(bool bDisposing)
        {
            if ( !this.disposedValue )
            {
                if ( bDisposing )
                {
                    // Dispose managed resources.
                    if (m_bReverted && m_oSecurityBoost != null)
                        m_oSecurityBoost.Boost();

                    // Cleanup and COM release follow the re-boost. Nulling the field means a
                    // second pass cannot release the object twice.
                    if (m_oSecurityBoost != null)
                    {
                        m_oSecurityBoost.Cleanup();
                        if (System.Runtime.InteropServices.Marshal.IsComObject(m_oSecurityBoost)) System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oSecurityBoost);
                        m_oSecurityBoost = null;
                    }
                }
            }

            this.disposedValue = true;
        }

        #region IDisposable Members

        public void Dispose()
        {
            // Do not change this code.  Put cleanup code in Dispose(bool disposing) above.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
    }
}
