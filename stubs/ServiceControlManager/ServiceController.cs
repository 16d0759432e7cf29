// Stand-in for the Windows service control manager (the services that System.ServiceProcess's
// ServiceInstaller and ServiceController reach on Windows; under Mono they do nothing or throw).
// A service is the key HKLM\SYSTEM\CurrentControlSet\Services\<name> with DisplayName, Description,
// ImagePath ("program" arguments), Start (2 automatic, 3 manual, 4 disabled) and ObjectName, as on
// Windows; Mono keeps the registry in files, so a later run lists what is installed. A running
// service is its program under ServiceRunner; the stand-in keeps its process id as ProcessId.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.ServiceProcess;
using System.Text.RegularExpressions;
using System.Threading;
using Microsoft.Win32;

namespace ServiceControlManager
{
	/// <summary>Installs and removes services.</summary>
	public static class ServiceRegistry
	{
		public const string ServicesKey = @"SYSTEM\CurrentControlSet\Services";

		/// <summary>The service's key, or null when it is not installed.</summary>
		public static RegistryKey OpenService(string strName, bool bWritable = false)
		{
			RegistryKey oKey = Registry.LocalMachine.OpenSubKey(ServicesKey + "\\" + strName, bWritable);
			if (oKey != null && oKey.GetValue("ImagePath") == null)
			{
				oKey.Close();
				return null;
			}
			return oKey;
		}

		public static bool IsInstalled(string strName)
		{
			using (RegistryKey oKey = OpenService(strName))
			{
				return oKey != null;
			}
		}

		/// <summary>The names of the installed services.</summary>
		public static string[] GetServiceNames()
		{
			List<string> oNames = new List<string>();
			using (RegistryKey oServices = Registry.LocalMachine.OpenSubKey(ServicesKey))
			{
				if (oServices != null)
				{
					foreach (string strName in oServices.GetSubKeyNames())
					{
						if (IsInstalled(strName))
						{
							oNames.Add(strName);
						}
					}
				}
			}
			return oNames.ToArray();
		}

		public static void Install(string strName, string strDisplayName, string strDescription, string strImagePath,
			ServiceStartMode eStartMode, string strAccount)
		{
			if (IsInstalled(strName))
			{
				throw new InvalidOperationException(string.Format("The service {0} is already installed.", strName));
			}
			using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(ServicesKey + "\\" + strName))
			{
				oKey.SetValue("Type", 16);
				oKey.SetValue("DisplayName", strDisplayName ?? strName);
				oKey.SetValue("Description", strDescription ?? string.Empty);
				oKey.SetValue("ImagePath", strImagePath);
				oKey.SetValue("Start", (int)eStartMode);
				oKey.SetValue("ObjectName", strAccount ?? "LocalSystem");
			}
		}

		public static void Uninstall(string strName)
		{
			if (!IsInstalled(strName))
			{
				throw new InvalidOperationException(string.Format("The service {0} is not installed.", strName));
			}
			using (ServiceController oService = new ServiceController(strName))
			{
				if (oService.Status != ServiceControllerStatus.Stopped)
				{
					oService.Stop();
					oService.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30));
				}
			}
			Registry.LocalMachine.DeleteSubKeyTree(ServicesKey + "\\" + strName);
		}
	}

	/// <summary>An installed service, in the shape of System.ServiceProcess.ServiceController.</summary>
	public class ServiceController : IDisposable
	{
		private ServiceControllerStatus m_eStatus;

		public ServiceController(string strName)
		{
			ServiceName = strName;
			Refresh();
		}

		public static ServiceController[] GetServices()
		{
			return Array.ConvertAll(ServiceRegistry.GetServiceNames(), strName => new ServiceController(strName));
		}

		public string ServiceName { get; }

		public string DisplayName
		{
			get { return Read("DisplayName", ServiceName) as string; }
		}

		public ServiceStartMode StartType
		{
			get { return (ServiceStartMode)Convert.ToInt32(Read("Start", (int)ServiceStartMode.Manual)); }
		}

		public string ImagePath
		{
			get { return Read("ImagePath", string.Empty) as string; }
		}

		public ServiceControllerStatus Status
		{
			get { return m_eStatus; }
		}

		public bool CanStop
		{
			get { return m_eStatus == ServiceControllerStatus.Running; }
		}

		/// <summary>Reads the service's state again: running while its process lives.</summary>
		public void Refresh()
		{
			if (!ServiceRegistry.IsInstalled(ServiceName))
			{
				throw new InvalidOperationException(string.Format("The service {0} is not installed.", ServiceName));
			}
			m_eStatus = ProcessOf() == null ? ServiceControllerStatus.Stopped : ServiceControllerStatus.Running;
		}

		/// <summary>Starts the service's program under the runner with the image path's arguments.</summary>
		public void Start()
		{
			Refresh();
			if (m_eStatus != ServiceControllerStatus.Stopped)
			{
				throw new InvalidOperationException(string.Format("The service {0} is already running.", ServiceName));
			}
			if (StartType == ServiceStartMode.Disabled)
			{
				throw new InvalidOperationException(string.Format("The service {0} is disabled.", ServiceName));
			}
			Match oMatch = Regex.Match(ImagePath, "^\\s*(\"(?<exe>[^\"]*)\"|(?<exe>\\S+))\\s*(?<args>.*)$");
			string strExe = oMatch.Groups["exe"].Value;
			// The runner beside this assembly; it runs the program in the program's folder, as mono-service does.
			string strRunner = Path.Combine(Path.GetDirectoryName(typeof(ServiceController).Assembly.Location), "ServiceRunner.exe");
			ProcessStartInfo oStart = new ProcessStartInfo("mono",
				string.Format("\"{0}\" \"{1}\" {2}", strRunner, strExe, oMatch.Groups["args"].Value));
			oStart.UseShellExecute = false;
			oStart.WorkingDirectory = Path.GetDirectoryName(strExe);
			Process oProcess = Process.Start(oStart);
			using (RegistryKey oKey = ServiceRegistry.OpenService(ServiceName, true))
			{
				oKey.SetValue("ProcessId", oProcess.Id);
			}
			m_eStatus = ServiceControllerStatus.Running;
		}

		/// <summary>Asks the service's process to stop (SIGTERM: the runner calls the service's OnStop).</summary>
		public void Stop()
		{
			Process oProcess = ProcessOf();
			if (oProcess == null)
			{
				throw new InvalidOperationException(string.Format("The service {0} is not running.", ServiceName));
			}
			Process.Start("kill", "-TERM " + oProcess.Id).WaitForExit();
			m_eStatus = ServiceControllerStatus.StopPending;
		}

		public void WaitForStatus(ServiceControllerStatus eStatus)
		{
			WaitForStatus(eStatus, TimeSpan.MaxValue);
		}

		public void WaitForStatus(ServiceControllerStatus eStatus, TimeSpan oTimeout)
		{
			DateTime dtEnd = oTimeout == TimeSpan.MaxValue ? DateTime.MaxValue : DateTime.Now + oTimeout;
			for (Refresh(); m_eStatus != eStatus; Refresh())
			{
				if (DateTime.Now > dtEnd)
				{
					throw new System.ServiceProcess.TimeoutException(string.Format("The service {0} did not reach {1}.", ServiceName, eStatus));
				}
				Thread.Sleep(100);
			}
		}

		public void Close()
		{
		}

		public void Dispose()
		{
			Close();
		}

		private object Read(string strValue, object oDefault)
		{
			using (RegistryKey oKey = ServiceRegistry.OpenService(ServiceName))
			{
				return oKey == null ? oDefault : oKey.GetValue(strValue, oDefault);
			}
		}

		private Process ProcessOf()
		{
			object oId = Read("ProcessId", null);
			if (oId == null)
			{
				return null;
			}
			try
			{
				Process oProcess = Process.GetProcessById(Convert.ToInt32(oId));
				return oProcess.HasExited ? null : oProcess;
			}
			catch (ArgumentException)
			{
				return null;
			}
			catch (InvalidOperationException)
			{
				return null;
			}
		}
	}
}
