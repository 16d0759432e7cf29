/*
 * Exposes installation paths, the locale name and site details as instance properties, forwarding
 * path and locale reads to InfoModule. Site values come from a new login object created on each
 * property read.
 */
namespace Galtarix.SDK.CaptureInfo
{
    using Galtarix.AbsDB;
    using ComDisposer = Galtarix.AscentCapture.AdminDataSubstitution.ComDisposer;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using System.Threading;

    [OptionText]
    public class CaptureInfo
    {
        public string LocaleName
        {
            get
            {
                return InfoModule.LocaleName();
            }
        }

        public string ExePath
        {
            get
            {
                return InfoModule.ExePath();
            }
        }

        public string ServerPath
        {
            get
            {
                return InfoModule.ServerPath();
            }
        }

        public string LocalPath
        {
            get
            {
                return InfoModule.LocalPath();
            }
        }

        /// <summary>
        /// Unlike the properties, this is static, so callers can set a thread's UI language without
        /// creating an instance; it delegates through InfoModule.
        /// </summary>
        public static void SetThreadUILanguage(Thread oThread)
        {
            InfoModule.SetThreadUILanguage(oThread);
        }

        public string SiteID
        {
            get
            {
                string str;
                // No result is cached, so every read of this property constructs a login object
                // and calls Login again.
                CAbsLoginClass oLogin = new CAbsLoginClass();
                // The using block disposes the ComDisposer when the block exits, even if Login or
                // the site lookup throws; the exception then propagates and no value is returned.
                using (new ComDisposer(oLogin))
                {
                    // Login runs before SiteInfo is read.
                    oLogin.Login("", "");
                    str = oLogin.SiteInfo.SiteID.ToString();
                }
                return str;
            }
        }

        public string SiteName
        {
            get
            {
                string str;
                // Same pattern as SiteID, but the name is returned as given rather than converted
                // with ToString.
                CAbsLoginClass oLogin = new CAbsLoginClass();
                using (new ComDisposer(oLogin))
                {
                    oLogin.Login("", "");
                    str = oLogin.SiteInfo.SiteName;
                }
                return str;
            }
        }
    }
}
