using System;
using System.Diagnostics;
using System.Reflection;
using System.ServiceProcess;
using System.Windows.Forms;
using Galtarix.ACSBST;
using Galtarix.RENLETEC.ACLicClnt;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Log;
using ServiceControlManager;
using ServiceController = ServiceControlManager.ServiceController;

namespace Galtarix.UnattendedModules
{
    /// <summary>
    /// Shows a message to the user, or not, as the module's start decided.
    /// </summary>
    public delegate void DisplayMessageHandler(string message, MessageBoxIcon icon);

    /// <summary>
    /// What every unattended module does alike: messages and logs, its Windows service
    /// (install, uninstall, stop, one instance or all), the security boost and the licence a
    /// service run needs.
    /// </summary>
    public static class Utilities
    {
        /// <summary>Instances of one module that may be installed as services.</summary>
        public const int MaxServiceInstances = 10;

        /// <summary>Feature licence of the enterprise edition, which runs modules as services.</summary>
        private const int cm_nLicenseEnterprise = 15;

        private const string cm_strSecurityBoostInitPassword = "<security-boost-init-password>";

        private static IBst sm_oSecurityBoost;

        /// <summary>Set by the module at start; does nothing until then.</summary>
        public static DisplayMessageHandler DisplayMessage = delegate { };

        /// <summary>
        /// The service name of an instance: the installer's name, with ":N" from instance 2 on.
        /// </summary>
        public static string GetServiceName(int nInstance)
        {
            string strName = ApplicationState.Instance.ProjectInstaller.ServiceInstaller.ServiceName;
            return nInstance > 1 ? string.Format("{0}:{1}", strName, nInstance) : strName;
        }

        /// <summary>
        /// Installs this program as the service of its instance (/instance:N, else the first),
        /// or of the next instance not yet installed.
        /// </summary>
        public static void InstallService()
        {
            ServiceInstaller oInstaller = ApplicationState.Instance.ProjectInstaller.ServiceInstaller;
            for (int nInstance = Math.Max(1, AscentInfo.InstanceID); nInstance <= MaxServiceInstances; nInstance++)
            {
                string strName = GetServiceName(nInstance);
                if (ServiceRegistry.IsInstalled(strName))
                {
                    continue;
                }
                string strImagePath = string.Format("\"{0}\" /SERVICE", Assembly.GetEntryAssembly().Location);
                if (nInstance > 1)
                {
                    strImagePath += " -instance:" + nInstance;
                }
                ServiceRegistry.Install(strName, nInstance > 1 ? strName : oInstaller.DisplayName, oInstaller.Description,
                    strImagePath, oInstaller.StartType, "LocalSystem");
                Trace.TraceInformation("Installed the service {0}.", strName);
                DisplayMessage(string.Format("The service {0} is installed.", strName), MessageBoxIcon.Information);
                return;
            }
            throw new MaxServicesInstalledException(string.Format("{0} services of {1} are installed already.",
                MaxServiceInstances, ApplicationState.Instance.ApplicationName));
        }

        /// <summary>Uninstalls the service of this instance.</summary>
        public static void UninstallService()
        {
            string strName = GetServiceName(AscentInfo.InstanceID);
            ServiceRegistry.Uninstall(strName);
            Trace.TraceInformation("Uninstalled the service {0}.", strName);
            DisplayMessage(string.Format("The service {0} is uninstalled.", strName), MessageBoxIcon.Information);
        }

        /// <summary>Uninstalls the services of every instance.</summary>
        public static void UninstallAllServices()
        {
            for (int nInstance = 1; nInstance <= MaxServiceInstances; nInstance++)
            {
                string strName = GetServiceName(nInstance);
                if (ServiceRegistry.IsInstalled(strName))
                {
                    ServiceRegistry.Uninstall(strName);
                    Trace.TraceInformation("Uninstalled the service {0}.", strName);
                }
            }
        }

        /// <summary>Stops the service of this instance if it runs.</summary>
        public static void StopService()
        {
            Stop(GetServiceName(AscentInfo.InstanceID));
        }

        /// <summary>Stops the running services of every instance.</summary>
        public static void StopAllServices()
        {
            for (int nInstance = 1; nInstance <= MaxServiceInstances; nInstance++)
            {
                if (ServiceRegistry.IsInstalled(GetServiceName(nInstance)))
                {
                    Stop(GetServiceName(nInstance));
                }
            }
        }

        private static void Stop(string strName)
        {
            using (ServiceController oService = new ServiceController(strName))
            {
                if (oService.Status == ServiceControllerStatus.Running)
                {
                    oService.Stop();
                    oService.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30));
                    Trace.TraceInformation("Stopped the service {0}.", strName);
                }
            }
        }

        /// <summary>Lends the module the rights of the product's service account.</summary>
        public static void BoostSecurity()
        {
            if (sm_oSecurityBoost == null)
            {
                string strPassword = cm_strSecurityBoostInitPassword;
                sm_oSecurityBoost = new CBstClass();
                sm_oSecurityBoost.Init(ref strPassword);
            }
            sm_oSecurityBoost.Boost();
        }

        /// <summary>
        /// A module runs as a service only with the enterprise licence. Without it the refusal
        /// goes to the event log and the module cannot start.
        /// </summary>
        public static void CheckLicenseRequiredForService()
        {
            using (LicClientConnection oLicense = new LicClientConnection { InstanceID = AscentInfo.InstanceID })
            {
                try
                {
                    int nCount = 0;
                    oLicense.Init(ApplicationState.Instance.ApplicationName);
                    oLicense.CheckFeatureLicense(cm_nLicenseEnterprise, ref nCount);
                }
                catch (LicClientException oException)
                {
                    LogToEvent(oException.Message);
                    LogToCapture(MethodBase.GetCurrentMethod().Name, KmMessage.Default, oException.Message);
                    Trace.TraceError(oException.Message);
                    throw new CouldNotStartException(oException.Message, oException);
                }
            }
        }

        /// <summary>Writes an error to the Application event log under the module's name.</summary>
        public static void LogToEvent(string strMessage)
        {
            try
            {
                string strSource = ApplicationState.Instance.ApplicationName;
                if (!EventLog.SourceExists(strSource))
                {
                    EventLog.CreateEventSource(strSource, "Application");
                }
                EventLog.WriteEntry(strSource, strMessage, EventLogEntryType.Error);
            }
            catch (Exception oException)
            {
                Trace.TraceError("{0} ({1})", strMessage, oException.Message);
            }
        }

        /// <summary>Writes an error to the capture site's log.</summary>
        public static void LogToCapture(string strSource, KmMessage eMessage, string strMessage)
        {
            CaptureLog oLog = new CaptureLog();
            oLog.SetAppInfo(ApplicationState.Instance.ApplicationName,
                Assembly.GetEntryAssembly()?.GetName().Version.ToString() ?? string.Empty);
            oLog.LogError(strSource, 0, 0, (int)eMessage, 0, 0, strMessage, string.Empty, string.Empty);
        }
    }
}
