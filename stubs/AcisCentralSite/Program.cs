// Stand-in for a central site's distributed-capture web service: starts CentralSiteServer.
// ./run.sh AcisCentralSite PORT [PATH] [SITENAME] [SITEGUID] [USER PASSWORD]
using System;
using System.Threading;

namespace AcisCentralSite
{
	public static class Program
	{
		public static int Main(string[] args)
		{
			if (args.Length == 0)
			{
				Console.WriteLine("usage: AcisCentralSite PORT [PATH] [SITENAME] [SITEGUID] [USER PASSWORD]");
				return 2;
			}
			using (CentralSiteServer oServer = new CentralSiteServer(int.Parse(args[0]), args.Length > 1 ? args[1] : "acis",
				args.Length > 3 ? new Guid(args[3]) : Guid.NewGuid(), args.Length > 2 ? args[2] : "Central",
				args.Length > 5 ? args[4] : null, args.Length > 5 ? args[5] : null))
			{
				oServer.OpenSyncDatabase(Environment.GetEnvironmentVariable("ACIS_CENTRAL_DB") ?? "AcisCentralSite.db");
				Console.WriteLine("central site {0} {1} at {2}", oServer.SiteName, oServer.SiteGuid.ToString("B"), oServer.Url);
				ManualResetEvent oStop = new ManualResetEvent(false);
				Console.CancelKeyPress += (s, e) => { e.Cancel = true; oStop.Set(); };
				oStop.WaitOne();
			}
			return 0;
		}
	}
}
