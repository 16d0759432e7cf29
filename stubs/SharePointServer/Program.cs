// Stand-in for a SharePoint server: starts it on 127.0.0.1 with the site model of a file.
// SharePointServer [siteModel.xml] - the port and the default model file are the settings Port and SiteModel
// in SharePointServer.exe.config. Ctrl+C stops it.
using System;
using System.Configuration;
using System.IO;
using System.Threading;

namespace SharePointServer
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            var file = args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigurationManager.AppSettings["SiteModel"] ?? "SharePointSiteModel.xml");
            var port = int.Parse(ConfigurationManager.AppSettings["Port"] ?? "8780");
            using (var server = new Server(SiteModel.Load(file), port))
            {
                Console.WriteLine("SharePoint server stand-in at " + server.Url + "/ with " + file);
                var stop = new ManualResetEvent(false);
                Console.CancelKeyPress += (s, e) => { e.Cancel = true; stop.Set(); };
                stop.WaitOne();
            }
            return 0;
        }
    }
}
