/*
 * Numeric codes that name configuration failures, such as being unable to open a database, reach
 * the license server or assign a profile. The enum is exposed to COM under a fixed GUID.
 */
using System;

namespace Galtarix.ACIS.ACISConfiguration
{
    [System.Runtime.InteropServices.Guid("BAFD8162-493E-4609-AFBC-9B006FFB4C83")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum AcisConfigExceptionEnum
    {
        /// <summary>
        /// Zero means success; the named failures sit between 101 and 118, and 1000 covers anything
        /// not otherwise named.
        /// </summary>
        NoException = 0,

        CantOpenAcisDatabase = 101,
        CantOpenBatchDatabase = 102,
        CantConnectToLicenseServer = 103,

        LoadLicenseError = 110,

        DataMissing = 104,
        ProfileIsAssigned = 105,
        ClientComError = 107,
        AssignProfileError = 108,
        AssignNoneProfile = 109,

        UnknownError = 1000,

        UnableGetRemoteActivationCode = 110,
        SiteLicNotObtained = 111,
        LicenseNoLongerExists = 112,
        SiteVersionNotCompatible = 113,
        SiteNotSynchronized = 114,
        RemoveAlternateSite = 115,
        DuplicateSiteName = 116,
        DatabaseNeedsRefresh = 117,
        CannotRecallBatchDatabaseVersionMismatch = 118
    }
}
