/*
 * Read-only view of the central site: database version, GUID, name and URL.
 */
using System;

namespace Galtarix.ACIS.ACISConfiguration
{
    public interface ICentralSiteInfo
    {
        int DatabaseVersion { get; }
        Guid SiteGuid { get; }
        string SiteName { get; }
        string SiteURL { get; }
    }
}
