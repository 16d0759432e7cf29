/*
 * Read-only view of one site's priority within a profile.
 */
using System;

namespace Galtarix.ACIS.ACISConfiguration
{
    public interface ISitePriority
    {
        int Priority { get; }
        Guid SiteGuid { get; }
        Guid ProfileID { get; }
    }
}
