// Host side of part 002 (ACISConfiguration): the central site's administration creates the
// profile manager and the batch router by ProgId and works on site profiles, remote sites,
// licences, routing, failover central sites, admin data and options.
using System;
using System.Collections;
using Galtarix.ACIS.ACISConfiguration;
using Galtarix.ACIS.ACISInterface;
using Galtarix.IKdoLib;
using Microsoft.VisualBasic;

namespace CaptureHost
{
    public static partial class Program
    {
        static IAcisProfileManager ProfileManager() => (IAcisProfileManager)Interaction.CreateObject("ACISConfiguration.AcisProfileManager");

        static void PrintProfile(IAcisSiteProfile profile)
        {
            Console.WriteLine(profile.Name + " " + profile.ProfileID + " system=" + profile.SystemProfile + " revision=" + profile.Revision
                + " allBatchClasses=" + profile.AllBatchClasses + " modules=" + profile.ModuleList.Count);
            foreach (AcisProfileBatchClass batchClass in profile.BatchClassList)
                Console.WriteLine("  batch class " + batchClass.BatchClassID + " " + batchClass.BatchClassName);
        }

        [Command("acis-profile", "list | add NAME | show NAME | remove NAME | batchclass-add NAME ID | batchclass-remove NAME ID (002a)")]
        static int AcisProfile(string[] args)
        {
            IAcisProfileManager manager = ProfileManager();
            try
            {
                manager.InitAdminExtensions();
                switch (args.Length > 0 ? args[0] : "")
                {
                    case "list":
                        foreach (string name in manager.GetProfileNames()) Console.WriteLine(name);
                        return 0;
                    case "add":
                        AcisSiteProfile profile = new AcisSiteProfile(manager.GetSystemProfile(ProfileEnum.Default));
                        profile.Name = args[1];
                        profile.SystemProfile = ProfileEnum.NonSystem;
                        manager.AddProfile(profile);
                        PrintProfile(manager.GetProfileByID(profile.ProfileID));
                        return 0;
                    case "show":
                        IAcisSiteProfile found = manager.GetProfileByName(args[1]);
                        if (found == null) { Console.WriteLine("no profile " + args[1]); return 1; }
                        PrintProfile(found);
                        return 0;
                    case "remove":
                        manager.RemoveProfile(args[1]);
                        Console.WriteLine("removed " + args[1]);
                        return 0;
                    case "batchclass-add":
                        manager.AddBatchClassToProfile(args[1], int.Parse(args[2]));
                        PrintProfile(manager.GetProfileByName(args[1]));
                        return 0;
                    case "batchclass-remove":
                        manager.RemoveBatchClassFromProfile(args[1], int.Parse(args[2]));
                        PrintProfile(manager.GetProfileByName(args[1]));
                        return 0;
                }
                Console.WriteLine("usage: acis-profile list|add|show|remove|batchclass-add|batchclass-remove ...");
                return 2;
            }
            finally
            {
                manager.Dispose();
            }
        }

        [Command("acis-site", "SITENAME [PROFILE] (002b): a remote site connects for the first time, then is assigned PROFILE")]
        static int AcisSite(string[] args)
        {
            IAcisProfileManager manager = ProfileManager();
            try
            {
                IACIRemoteInfo remote = new ACIRemoteInfo(Guid.NewGuid(), args[0], 7, "10.0");
                IAcisRemoteSiteInfo site = manager.GetACISRemoteSiteInfo(remote, true);
                Console.WriteLine("registered " + site.SiteName + " " + site.SiteGUID + " profile=" + site.ProfileName);
                if (args.Length > 1)
                {
                    manager.AssignProfileToSites(manager.GetProfileByName(args[1]), new ArrayList { site });
                    Console.WriteLine("assigned " + manager.GetSiteByID(site.SiteGUID).ProfileName);
                }
                foreach (IAcisRemoteSiteInfo s in manager.GetSites())
                    Console.WriteLine("site " + s.SiteName + " profile=" + s.ProfileName + " adminRevision=" + s.LastACISAdminRevision);
                return 0;
            }
            finally
            {
                manager.Dispose();
            }
        }

        [Command("acis-licensing", "(002c): licences of the licence server, enterprise licence, a remote activation")]
        static int AcisLicensing(string[] args)
        {
            IAcisProfileManager manager = ProfileManager();
            try
            {
                manager.LoadLicenseFromServer();
                Console.WriteLine("feature licences " + manager.GetAvailableFeatureLicenses().Count + ", volume licences " + manager.GetAvailableVolumeLicenses().Count);
                Console.WriteLine("enterprise licence " + manager.HasEnterpriseLicense());
                int challenge = 0;
                manager.GetRemoteActivationCode(Guid.NewGuid().ToString("B"), ref challenge);
                return 0;
            }
            catch (Exception e)
            {
                Console.WriteLine("refused: " + e.Message);
                return 1;
            }
            finally
            {
                manager.Dispose();
            }
        }

        [Command("acis-routing", "BATCHID QUEUEID (002d): the batch's site for the queue, then its site routing removed")]
        static int AcisRouting(string[] args)
        {
            int batchId = int.Parse(args[0]), queueId = int.Parse(args[1]);
            IKdoDatabase batchDatabase = new KdoDatabaseClass();
            batchDatabase.Open();
            IAcisProfileManager manager = ProfileManager();
            try
            {
                string site = manager.GetDefaultSiteForQueue(batchId, queueId, batchDatabase);
                Console.WriteLine("site " + site + " recalled=" + manager.IsBatchRecalled(batchId)
                    + " profiles routing to it: " + string.Join(",", manager.GetProfilesWithBatchRoutingsToSite(site)));
                IAcisBatchRouting routing = (IAcisBatchRouting)Interaction.CreateObject("ACISConfiguration.AcisBatchRouting");
                routing.RemoveSiteRouting(batchId, batchDatabase);
                routing.Dispose();
                Console.WriteLine("site " + manager.GetDefaultSiteForQueue(batchId, queueId, batchDatabase) + " (central " + manager.GetCentralSiteGUID() + ")");
                return 0;
            }
            finally
            {
                manager.Dispose();
                batchDatabase.Close();
            }
        }

        [Command("acis-alternate", "list | add NAME URL | update GUID NAME URL | remove GUID (002e)")]
        static int AcisAlternate(string[] args)
        {
            IAcisProfileManager manager = ProfileManager();
            try
            {
                manager.Refresh();
                switch (args.Length > 0 ? args[0] : "")
                {
                    case "add": manager.AddAlternateSite(Guid.NewGuid(), args[1], args[2]); break;
                    case "update": manager.UpdateAlternateSite(new Guid(args[1]), args[2], args[3]); break;
                    case "remove": manager.RemoveAlternateSite(new Guid(args[1])); break;
                    case "list": break;
                    default:
                        Console.WriteLine("usage: acis-alternate list|add|update|remove ...");
                        return 2;
                }
                foreach (ICentralSiteInfo site in manager.GetAlternateSites())
                    Console.WriteLine(site.SiteGuid.ToString("B") + " " + site);
                return 0;
            }
            finally
            {
                manager.Dispose();
            }
        }

        [Command("acis-admin-data", "[delete-user KEY] (002f): modules, batch classes, users and their rights from the batch catalog")]
        static int AcisAdminData(string[] args)
        {
            IAcisProfileManager manager = ProfileManager();
            try
            {
                manager.InitAdminExtensions();
                if (args.Length > 1 && args[0] == "delete-user") manager.DeleteUser(int.Parse(args[1]));
                foreach (ACModule module in manager.GetACModuleList()) Console.WriteLine("module " + module.UniqueID + " " + module.ModuleName);
                foreach (ACBatchClass batchClass in manager.GetACBatchClassList())
                    Console.WriteLine("batch class " + batchClass.BatchClassID + " " + batchClass.BatchClassName + " modules=" + batchClass.ModuleList.Count);
                foreach (AcisUser user in manager.GetUsers())
                {
                    Console.WriteLine("user " + user.PrimaryKey + " " + user.UserID);
                    foreach (ACModule module in manager.GetACModulesByUser(user.PrimaryKey)) Console.WriteLine("  module " + module.UniqueID);
                    foreach (ACBatchClass batchClass in manager.GetACBatchClassesByUser(user.PrimaryKey)) Console.WriteLine("  batch class " + batchClass.BatchClassName);
                }
                return 0;
            }
            finally
            {
                manager.Dispose();
            }
        }

        [Command("acis-options", "[None|Default|SiteNameNone|SiteNameDefault] (002g): the new-site option, saved, then a change broadcast")]
        static int AcisOptions(string[] args)
        {
            IAcisProfileManager manager = ProfileManager();
            try
            {
                manager.Refresh();
                if (args.Length > 0) manager.SaveOption((AcisOption)Enum.Parse(typeof(AcisOption), args[0]));
                Console.WriteLine("option " + manager.GetOption());
                ACIAdmin.ChangeBroadcast += (s, e) => Console.WriteLine("change notification broadcast");
                manager.BroadcastChangeNotification();
                manager.ChangeNotified();
                Console.WriteLine("central site " + manager.GetCentralSiteName() + " " + manager.GetCentralSiteGUID());
                return 0;
            }
            finally
            {
                manager.Dispose();
            }
        }
    }
}
