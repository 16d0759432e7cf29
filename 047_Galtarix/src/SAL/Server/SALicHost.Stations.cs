/*
 * Builds the list of licences this host holds for one station from three usage tables: plain
 * feature usage, equivalency groups counted under their most powerful licence, and clustered
 * feature usage. Each entry carries the system licence name and the LicenseHost station type.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;

namespace Galtarix.SAL.Server
{
    internal partial class SALicHost
    {
        /// <summary>
        /// The interface is cast to CLicInterfaceImpClass for the other constructor, so any other
        /// implementation throws InvalidCastException.
        /// </summary>
        internal SALicHost(ILicInterfaceImp oImp, string strHostName)
            : this((CLicInterfaceImpClass)oImp, strHostName)
        {
        }

        /// <summary>
        /// The licences this host holds, under the station id given.
        /// </summary>
        internal List<IConnectedStationLicense> GetConnectedStationLicenses(string strStationID)
        {
            var result = new List<IConnectedStationLicense>();
            // The plain and equivalency tables are read under this lock, and the clustered table
            // under its own lock afterwards.
            lock (m_oUsedFeatureHash)
            {
                foreach (DictionaryEntry de in m_oUsedFeatureHash)
                {
                    result.Add(NewStationLicense(strStationID, (int)de.Key, (int)de.Value));
                }
                foreach (EquivalencyInfo oInfo in m_oEquivalencyInfoHash.Values)
                {
                    // An equivalency group is listed once, under its most powerful licence, with
                    // its usage count.
                    result.Add(NewStationLicense(strStationID, oInfo.m_nMostPowerfulLicense, oInfo.m_nUsage));
                }
            }
            lock (m_oClusteredFeatureUsage)
            {
                foreach (var kv in m_oClusteredFeatureUsage)
                {
                    result.Add(NewStationLicense(strStationID, kv.Key, kv.Value));
                }
            }
            return result;
        }

        private IConnectedStationLicense NewStationLicense(string strStationID, int nLicenseID, int nCount)
        {
            return new SALicConnectedStationLicense(strStationID, nLicenseID, m_oImp.GetSystemLicenseName(nLicenseID),
               nCount, ConnectedStationType.LicenseHost);
        }
    }
}
