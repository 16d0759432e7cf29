// Host side of part 003 (ACISRemote): a remote site's synchronization host creates the central
// site controller, loads the central sites, picks a reachable one and fails over, sets a central
// site's URL and identity, and probes a URL. The central sites are replacement web services
// (stubs/AcisCentralSite) on 127.0.0.1; their URLs come from the command line.
using System;
using Galtarix.ACIS.ACISInterface;
using Galtarix.ACIS.Remote;
using AcisCentralSite;

namespace CaptureHost
{
    public static partial class Program
    {
        static void PrintCentralSites(ACINetClientController controller)
        {
            foreach (IACINetClient client in controller.GetAciNetClients())
                Console.WriteLine("central site " + client.SiteName + " " + client.URL + (client.Primary ? " primary" : "") + " version " + client.ACVersion);
            Console.WriteLine("primary " + controller.PrimaryURL);
        }

        [Command("acis-central-sites", "(003a): the remote site's central sites, the primary and the current one")]
        static int AcisCentralSites(string[] args)
        {
            using (ACINetClientController controller = new ACINetClientController())
            {
                controller.Init();
                Console.WriteLine("site " + controller.SiteName + " " + controller.SiteGuid + " station " + controller.StationID);
                PrintCentralSites(controller);
                IACINetClient current = controller.CurrentAciNetClient;
                Console.WriteLine("current " + (current == null ? "(none)" : current.URL));
                return 0;
            }
        }

        [Command("acis-central-site-set", "URL [USER PASSWORD] [--url NEWURL] (003c): adds the central site that answers at URL, then moves it to NEWURL")]
        static int AcisCentralSiteSet(string[] args)
        {
            string user = args.Length > 2 && !args[1].StartsWith("--") ? args[1] : "", password = user.Length > 0 ? args[2] : "";
            int newUrl = Array.IndexOf(args, "--url");
            using (ACINetClientController controller = new ACINetClientController())
            {
                controller.Init();
                IACIRemoteInfo info = ACINetClientController.GetCentralSiteInfo(args[0], user, password);
                controller.SetCentralSiteInfo(args[0], user, password, info);
                if (newUrl > 0) controller.SetCentralSiteURL(args[newUrl + 1], user, password, info.SiteGuidString);
                PrintCentralSites(controller);
                return 0;
            }
        }

        [Command("acis-probe", "URL [USER PASSWORD] (003d): whether a central site answers at URL")]
        static int AcisProbe(string[] args)
        {
            int lastHttpError = 0;
            IACINetClientController controller = new ACINetClientController();
            bool valid = controller.ValidateUrl(args[0], args.Length > 2 ? args[1] : "", args.Length > 2 ? args[2] : "", ref lastHttpError);
            Console.WriteLine((valid ? "valid" : "not valid") + " (HTTP error " + lastHttpError + ")");
            return valid ? 0 : 1;
        }

        [Command("acis-failover", "PORT1 PORT2 (003b): two central sites; the next one is chosen, the other stops, and the next choice skips it")]
        static int AcisFailover(string[] args)
        {
            using (CentralSiteServer first = new CentralSiteServer(int.Parse(args[0]), "acis", Guid.NewGuid(), "CentralA", null, null))
            using (CentralSiteServer second = new CentralSiteServer(int.Parse(args[1]), "acis", Guid.NewGuid(), "CentralB", null, null))
            using (ACINetClientController controller = new ACINetClientController())
            {
                controller.Init();
                foreach (CentralSiteServer server in new[] { first, second })
                    controller.SetCentralSiteInfo(server.Url, "", "", ACINetClientController.GetCentralSiteInfo(server.Url, "", ""));
                Console.WriteLine("current " + controller.CurrentAciNetClient.SiteName);
                IACINetClient next = controller.NextAciNetClient;
                Console.WriteLine("next " + next.SiteName);
                CentralSiteServer other = next.SiteName == first.SiteName ? second : first;
                other.Dispose();
                Console.WriteLine("stopped " + other.SiteName);
                Console.WriteLine("next " + controller.NextAciNetClient.SiteName + " (" + other.SiteName + " failed: "
                    + controller.GetAciNetClientByURL(other.Url).HasFailed + ")");
                return 0;
            }
        }
    }
}
