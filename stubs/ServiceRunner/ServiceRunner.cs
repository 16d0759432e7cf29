// Stand-in for the Windows service control manager's start of a service process (ServiceController.Start
// in stubs/ServiceControlManager starts it): runs the program as mono-service does (its own application
// domain in the program's folder; ServiceBase.Run calls OnStart, and SIGTERM or SIGINT calls OnStop), and,
// as on Windows, ServiceBase.Run also returns when the service stops itself (ServiceBase.Stop), so that a
// service process whose program has ended ends with it.
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.ServiceProcess;
using System.Threading;
using Mono.Unix;
using Mono.Unix.Native;

namespace ServiceRunner
{
	public class Runner : MarshalByRefObject
	{
		private string[] m_astrArgs;

		/// <summary>ServiceRunner.exe program [arguments]</summary>
		public static int Main(string[] astrArgs)
		{
			string strExe = Path.GetFullPath(astrArgs[0]);
			AppDomainSetup oSetup = new AppDomainSetup
			{
				ApplicationBase = Path.GetDirectoryName(strExe),
				ConfigurationFile = strExe + ".config",
				ApplicationName = Path.GetFileName(strExe)
			};
			AppDomain oDomain = AppDomain.CreateDomain(oSetup.ApplicationName, null, oSetup);
			Runner oRunner = (Runner)oDomain.CreateInstanceFromAndUnwrap(typeof(Runner).Assembly.Location, typeof(Runner).FullName);
			return oRunner.Run(strExe, astrArgs.Skip(1).ToArray());
		}

		/// <summary>Runs the program in this domain, with ServiceBase.Run handed to RunServices.</summary>
		public int Run(string strExe, string[] astrArgs)
		{
			m_astrArgs = astrArgs;
			FieldInfo oRunService = typeof(ServiceBase).GetField("RunService", BindingFlags.Static | BindingFlags.NonPublic);
			oRunService.SetValue(null, Delegate.CreateDelegate(oRunService.FieldType, this, "RunServices"));
			return AppDomain.CurrentDomain.ExecuteAssembly(strExe, astrArgs);
		}

		/// <summary>
		/// Starts the first service, waits until a signal or the service's own Stop (Mono's ServiceBase.Stop
		/// sets its stop event where there is one, as when Windows runs it) and stops it.
		/// </summary>
		private void RunServices(ServiceBase[] aoServices)
		{
			ManualResetEvent oStop = new ManualResetEvent(false);
			typeof(ServiceBase).GetField("stop_event", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(aoServices[0], oStop);
			Call(aoServices[0], "OnStart", new object[] { m_astrArgs });
			UnixSignal[] aoSignals = { new UnixSignal(Signum.SIGTERM), new UnixSignal(Signum.SIGINT) };
			new Thread(() => { UnixSignal.WaitAny(aoSignals); oStop.Set(); }) { IsBackground = true }.Start();
			oStop.WaitOne();
			Call(aoServices[0], "OnStop", null);
		}

		private static void Call(ServiceBase oService, string strMethod, object[] aoArgs)
		{
			typeof(ServiceBase).GetMethod(strMethod, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(oService, aoArgs);
		}
	}
}
