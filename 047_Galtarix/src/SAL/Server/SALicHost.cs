/*
 * Keeps one host's license holdings on top of the shared implementation object. Licenses in an
 * equivalency group keep one held license per group, upgraded as needed, plus a usage count. Other
 * feature licenses are reference-counted per ID. Clustered licenses record a held count per ID,
 * and each request replaces that count. The cluster node counter releases every clustered license
 * when it drops to zero. m_oUsedFeatureHash guards the feature and equivalency tables, and
 * m_oClusteredFeatureUsage guards the clustered table and node count.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Galtarix.SAL.SALicImpLib;

namespace Galtarix.SAL.Server
{
	/// <summary>
	/// Tracks the feature licenses used by a single host.
	/// </summary>
	internal partial class SALicHost
	{
        private CLicInterfaceImpClass m_oImp;
		private Hashtable m_oUsedFeatureHash = new Hashtable(53);
        private Dictionary<int, int> m_oClusteredFeatureUsage = new Dictionary<int, int>();
		private Hashtable m_oEquivalencyInfoHash = new Hashtable(11);
		private string m_strHostName;
        private int m_nClusteredNodeCount;

        internal SALicHost(CLicInterfaceImpClass oImp, string strHostName)
		{
			m_oImp = oImp;
			m_strHostName = strHostName;
		}

		public override string ToString()
		{
			return m_strHostName;
		}

		public void RequestFeatureLicense(int nLicenseID, ref int nChallenge)
		{
			lock( m_oUsedFeatureHash )
			{
				// An equivalency ID of -1 means the license belongs to no group and takes the
				// plain reference-counted path.
				int nEquiv = m_oImp.GetLicenseEquivalencyID( nLicenseID );

				if ( nEquiv != -1 )
				{
					if (!m_oEquivalencyInfoHash.Contains(nEquiv))
						m_oEquivalencyInfoHash.Add(nEquiv, new EquivalencyInfo());

					EquivalencyInfo oInfo = (EquivalencyInfo)m_oEquivalencyInfoHash[nEquiv];

					// The group holds only the result of the upgrade, starting from -1 when
					// nothing is held yet, while the usage count records every request.
					oInfo.m_nMostPowerfulLicense = 
						m_oImp.UpgradeEquivalentFeatureLicense( nLicenseID, oInfo.m_nMostPowerfulLicense, ref nChallenge );
					oInfo.m_nUsage++;
				}
				else
				{
					int nUsage = 0;
					if (m_oUsedFeatureHash.Contains(nLicenseID))
					{
						// A repeated request releases the held license and requests it again,
						// keeping the count. For example, a stored usage of 2 becomes 3 after the
						// fresh request.
						m_oImp.ReleaseFeatureLicense( nLicenseID );
						nUsage = (int)m_oUsedFeatureHash[nLicenseID];
						m_oUsedFeatureHash.Remove(nLicenseID);
					}

					m_oImp.RequestFeatureLicense( nLicenseID, ref nChallenge );
					m_oUsedFeatureHash.Add( nLicenseID, ++nUsage );

				}
			}
		}

        public void RequestClusteredFeatureLicenses(int licenseID, int licenseCount, ref int challenge)
        {
            lock (m_oClusteredFeatureUsage)
            {
                int currentLicenseCount = 0;
                if (m_oClusteredFeatureUsage.ContainsKey(licenseID))
                {
                    currentLicenseCount = m_oClusteredFeatureUsage[licenseID];
                    // The whole previous count is released first, so licenseCount replaces it. For
                    // example, holding 3 and asking for 5 releases 3 and requests 5, and asking
                    // for 0 only releases.
                    m_oImp.ReleaseClusteredFeatureLicenses(licenseID, currentLicenseCount, ref challenge);
                    m_oClusteredFeatureUsage.Remove(licenseID);
                }

                if( licenseCount > 0 )
                {
                    try
                    {
                        m_oImp.RequestClusteredFeatureLicenses(licenseID, licenseCount, ref challenge);
                        m_oClusteredFeatureUsage.Add(licenseID, licenseCount);
                    }
                    catch
                    {
                        if (currentLicenseCount > 0)
                        {
                            try
                            {
                                // The rollback uses a throwaway challenge so the caller's
                                // challenge is not touched by it, and the original exception is
                                // rethrown whether or not the restore succeeds.
                                int tempChallenge = 0;
                                m_oImp.RequestClusteredFeatureLicenses(licenseID, currentLicenseCount, ref tempChallenge);
                                m_oClusteredFeatureUsage.Add(licenseID, currentLicenseCount);
                            }
                            catch { }
                        }
                        throw;
                    }
                }
            }
        }

		public void ReleaseFeatureLicense(int nLicenseID)
		{
			lock( m_oUsedFeatureHash )
			{
				// Negative license IDs are ignored.
				if (nLicenseID >= 0)
				{
					int nEquiv = m_oImp.GetLicenseEquivalencyID( nLicenseID );

					if ( nEquiv != -1 )
					{
						if (m_oEquivalencyInfoHash.Contains(nEquiv))
						{
							EquivalencyInfo oInfo = (EquivalencyInfo)m_oEquivalencyInfoHash[nEquiv];
							if (oInfo.m_nUsage > 1)
								oInfo.m_nUsage--;
							else
							{
								// When the last use of a group ends, the group's most powerful
								// license is released, which may differ from nLicenseID.
								int nLicToRelease = oInfo.m_nMostPowerfulLicense;
								m_oEquivalencyInfoHash.Remove(nEquiv);
								m_oImp.ReleaseFeatureLicense( nLicToRelease );
							}
						}
					}
					else if (m_oUsedFeatureHash.Contains(nLicenseID))
					{
						int nUsage = (int)m_oUsedFeatureHash[nLicenseID];
						if (nUsage > 1)
							m_oUsedFeatureHash[nLicenseID] = nUsage - 1;
						else
						{
							m_oUsedFeatureHash.Remove(nLicenseID);
							m_oImp.ReleaseFeatureLicense( nLicenseID );
						}
					}
				}
			}
		}

        internal void AddClusterNode()
        {
            lock (m_oClusteredFeatureUsage)
            {
                m_nClusteredNodeCount++;
            }
        }

        internal void RemoveClusterNode()
        {
            lock (m_oClusteredFeatureUsage)
            {
                m_nClusteredNodeCount--;
                if (m_nClusteredNodeCount == 0)
                {
                    // The lock is re-entrant, so taking it again inside
                    // ReleaseAllClusteredFeatures is allowed.
                    ReleaseAllClusteredFeatures();
                }
            }
        }

        internal int ClusterNodeCount
        {
            get
            {
                return m_nClusteredNodeCount;
            }
        }

        private void ReleaseAllClusteredFeatures()
        {
            lock (m_oClusteredFeatureUsage)
            {
                // Keys are copied because each release removes its entry, and changing the
                // dictionary while enumerating it would throw.
                int[] keys = new int[m_oClusteredFeatureUsage.Count];
                m_oClusteredFeatureUsage.Keys.CopyTo(keys, 0);
                foreach (int licenseID in keys)
                {
                    int challenge = 0;
                    // A count of 0 releases the held licenses and requests none.
                    RequestClusteredFeatureLicenses(licenseID, 0, ref challenge);
                }
            }
        }

		#region Private class definitions
		private class EquivalencyInfo
		{
			public int m_nUsage = 0;
			public int m_nMostPowerfulLicense = -1;
		}
		#endregion
	}
}
