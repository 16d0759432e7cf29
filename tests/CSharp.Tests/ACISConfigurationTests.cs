/*
 * Exercises the profile manager over a freshly created test site. It covers profiles and their
 * batch classes, remote sites and the profile each gets, refused licensing, batch routing,
 * alternate central sites with site priorities, users and rights, and the saved option with its
 * broadcast. Most tests store data through one manager and read it through a second, so the
 * assertions see what was persisted rather than the first manager's objects. Each manager comes
 * from Manager(), and each profile from AddProfile.
 */
using System;
using System.Collections;
using System.Linq;
using Galtarix.ACIS.ACISConfiguration;
using Galtarix.ACIS.ACISInterface;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.ACLicClnt;
using Xunit;

public class ACISConfigurationTests
{
    static AcisProfileManager Manager()
    {
        // InitAdminExtensions is called before the manager is handed out, so every test starts
        // from an initialised manager.
        var manager = new AcisProfileManager();
        manager.InitAdminExtensions();
        return manager;
    }

    static AcisSiteProfile AddProfile(AcisProfileManager manager, string name)
    {
        // The new profile starts from the Default system profile's settings and is then renamed
        // and marked NonSystem before the manager registers it.
        var profile = new AcisSiteProfile(manager.GetSystemProfile(ProfileEnum.Default)) { Name = name, SystemProfile = ProfileEnum.NonSystem };
        manager.AddProfile(profile);
        return profile;
    }

    static IKdoDatabase Database()
    {
        // The caller owns the opened database and closes it.
        IKdoDatabase database = new KdoDatabaseClass();
        database.Open();
        return database;
    }

    // 002a: a profile is added, gets a batch class, is read back by a new manager and removed.
    [Fact]
    public void ProfileWithBatchClassIsStoredAndRemoved()
    {
        TestSite.Create();
        using (var manager = Manager())
        {
            AddProfile(manager, "East");
            manager.AddBatchClassToProfile("East", 1);
        }
        using (var manager = Manager())
        {
            var profile = manager.GetProfileByName("East");
            // Giving the profile one batch class by ID turns AllBatchClasses off, and ID 1 is read
            // back with its name from the site's data.
            Assert.False(profile.AllBatchClasses);
            Assert.Equal("Invoices", ((AcisProfileBatchClass)profile.BatchClassList.Cast<object>().Single()).BatchClassName);
            // Look-up by ID must return the very object that look-up by name returned.
            Assert.Same(profile, manager.GetProfileByID(profile.ProfileID));
            manager.RemoveProfile("East");
            Assert.Null(manager.GetProfileByName("East"));
        }
    }

    // 002b: a new remote site gets the Default profile, is assigned another, and a second site
    // may not take its name.
    [Fact]
    public void RemoteSiteIsRegisteredAndAssigned()
    {
        TestSite.Create();
        using (var manager = Manager())
        {
            var west = AddProfile(manager, "West");
            // The second argument lets an unknown site be registered, and a new site is given the
            // Default profile.
            var site = manager.GetACISRemoteSiteInfo(new ACIRemoteInfo(Guid.NewGuid(), "Remote1", 7, "10.0"), true);
            Assert.Equal("Default", site.ProfileName);
            manager.AssignProfileToSites(west, new ArrayList { site });
            // A different GUID under an existing site name is refused, and the exception's Error
            // holds the enum value as an int.
            var ex = Assert.Throws<AcisConfigException>(() => manager.GetACISRemoteSiteInfo(new ACIRemoteInfo(Guid.NewGuid(), "Remote1", 8, "10.0")));
            Assert.Equal((int)AcisConfigExceptionEnum.DuplicateSiteName, ex.Error);
            using (var other = Manager())
                Assert.Equal("West", other.GetSiteByID(site.SiteGUID).ProfileName);
        }
    }

    // 002g branch: with SiteNameDefault a new site named like a profile gets that profile.
    [Fact]
    public void SiteNameOptionPicksTheSiteNamedProfile()
    {
        TestSite.Create();
        using (var manager = Manager())
        {
            AddProfile(manager, "North");
            manager.SaveOption(AcisOption.SiteNameDefault);
            // With SiteNameDefault saved, a site whose name matches a profile gets that profile,
            // and an unmatched name still falls back to Default.
            Assert.Equal("North", manager.GetACISRemoteSiteInfo(new ACIRemoteInfo(Guid.NewGuid(), "North", 3, "10.0")).ProfileName);
            Assert.Equal("Default", manager.GetACISRemoteSiteInfo(new ACIRemoteInfo(Guid.NewGuid(), "South", 4, "10.0")).ProfileName);
        }
    }

    // 002c: the licence server holds nothing and refuses activations.
    [Fact]
    public void LicensingIsRefused()
    {
        TestSite.Create();
        using (var manager = Manager())
        {
            Assert.Empty(manager.GetAvailableFeatureLicenses());
            Assert.False(manager.HasEnterpriseLicense());
            int challenge = 0;
            // The challenge is passed by reference, but the call throws LicClientException before
            // any activation.
            Assert.Throws<LicClientException>(() => manager.UseVolumeActivations("old", "new", ref challenge));
        }
    }

    // 002d: removing a batch's site routing sends that batch, and no other, back to the central site.
    [Fact]
    public void RemoveSiteRoutingTouchesOnlyThatBatch()
    {
        TestSite.Create();
        var database = Database();
        using (var manager = Manager())
        {
            // The first argument is the batch, as the later check on batch 2 shows; its routed
            // site is noted before the routing is removed.
            string remote = manager.GetDefaultSiteForQueue(1, 1, database);
            using (var routing = new AcisBatchRouting())
                routing.RemoveSiteRouting(1, database);
            // Batch 1 now falls back to the central site's GUID, while batch 2 keeps the remote
            // site.
            Assert.Equal(manager.GetCentralSiteGUID(), manager.GetDefaultSiteForQueue(1, 1, database));
            Assert.Equal(remote, manager.GetDefaultSiteForQueue(2, 1, database));
            Assert.False(manager.IsBatchRecalled(1));
        }
        database.Close();
    }

    // 002e: alternate central sites; removing one renumbers the site priorities of the profiles
    // that listed it. A profile another manager added is read with its own site priorities.
    [Fact]
    public void AlternateSiteRemovalRenumbersPriorities()
    {
        TestSite.Create();
        Guid first = Guid.NewGuid(), second = Guid.NewGuid();
        using (var manager = Manager())
        {
            manager.AddAlternateSite(first, "AltA", "http://127.0.0.1:1/a");
            manager.AddAlternateSite(second, "AltB", "http://127.0.0.1:1/b");
            // Only the URL of the second site changes, and the new URL is what a fresh manager
            // must report.
            manager.UpdateAlternateSite(second, "AltB", "http://127.0.0.1:1/b2");
            var profile = AddProfile(manager, "East");
            profile.AddSitePriority(1, first);
            profile.AddSitePriority(2, second);
            manager.UpdateProfile(profile, false);
            // East listed the first site at 1 and the second at 2, so removing the first must
            // leave the second alone, renumbered to priority 1.
            manager.RemoveAlternateSite(first);
        }
        using (var manager = Manager())
        {
            var site = (ICentralSiteInfo)manager.GetAlternateSites().Cast<object>().Single();
            Assert.Equal("http://127.0.0.1:1/b2", site.SiteURL);
            var priority = (ISitePriority)manager.GetProfileByName("East").SitePriorityList.Cast<object>().Single();
            Assert.Equal(second, priority.SiteGuid);
            Assert.Equal(1, priority.Priority);
        }
        // Stale is made before North and South exist, so it must load profiles added afterwards,
        // each with exactly its own one priority.
        using (var stale = Manager())
        using (var manager = Manager())
        {
            foreach (var name in new[] { "North", "South" })
            {
                var profile = AddProfile(manager, name);
                profile.AddSitePriority(1, second);
                manager.UpdateProfile(profile, false);
            }
            foreach (var name in new[] { "North", "South" })
                Assert.Single(stale.GetProfileByName(name).SitePriorityList.Cast<object>());
        }
    }

    // 002f: modules, batch classes (a queue row of no batch class is passed over), users and their
    // rights (own, through a group and through Everyone) from the user profiles (051), user deletion.
    [Fact]
    public void AdminDataListsUsersAndRights()
    {
        TestSite.Create();
        var profiles = new Galtarix.PrivateProfileDataCom.ProfileData();
        profiles.InitProfileData();
        int user = (int)profiles.AddUser("operator", "pw", "Operator", "", false, 0, "", false, 0).ProfilePrimaryKey;
        int group = (int)profiles.AddGroup("Scanners", "", false, 0, "", 0).ProfilePrimaryKey;
        profiles.AddUserGroupRelationship(user, group);
        // Right kind 2 carries module IDs and kind 3 carries batch class names, as the module and
        // batch-class results below show.
        profiles.AddProfileRight(user, 2, "1");
        profiles.AddProfileRight(user, 3, "Invoices");
        profiles.AddProfileRight(group, 2, "4");
        // Key 2 is neither the user nor the group, yet its Letters right still appears among the
        // user's batch classes.
        profiles.AddProfileRight(2, 3, "Letters");
        profiles.Dispose();
        var database = Database();
        // This queue row has batch definition 0, so it matches no batch class and the list must
        // pass over it.
        database.Execute("INSERT INTO Queue (QueueID, BatchDefID, ProcessID) VALUES (9, 0, 1)", false);
        database.Close();
        using (var manager = Manager())
        {
            Assert.Equal(4, manager.GetACModuleList().Count);
            Assert.Equal(3, manager.GetACBatchClassList().Cast<ACBatchClass>().Single(b => b.BatchClassName == "Invoices").ModuleList.Count);
            // The user's modules come from its own right and from its group's, giving two.
            Assert.Equal(new[] { "release.exe", "scan.exe" }, manager.GetACModulesByUser(user).Cast<ACModule>().Select(m => m.UniqueID).OrderBy(s => s));
            Assert.Equal(new[] { "Invoices", "Letters" }, manager.GetACBatchClassesByUser(user).Cast<ACBatchClass>().Select(b => b.BatchClassName).OrderBy(s => s));
            manager.DeleteUser(user);
            // After the deletion only the user with key 1 remains.
            Assert.Equal(new[] { 1 }, manager.GetUsers().Cast<AcisUser>().Select(u => u.PrimaryKey));
        }
    }

    // 002g: the new-site option is saved, and a change is broadcast to the host.
    [Fact]
    public void OptionIsSavedAndChangeBroadcast()
    {
        TestSite.Create();
        using (var manager = Manager())
        {
            manager.SaveOption(AcisOption.None);
            // BroadcastCount is static and shared by all tests, so the check compares against the
            // count read just before the call.
            int broadcasts = ACIAdmin.BroadcastCount;
            manager.BroadcastChangeNotification();
            Assert.Equal(broadcasts + 1, ACIAdmin.BroadcastCount);
        }
        using (var manager = Manager())
            Assert.Equal(AcisOption.None, manager.GetOption());
    }

    // A batch-class row with BatchClassID 0 is skipped; the profiles after it keep their batch classes.
    [Fact]
    public void BatchClassRowWithIdZeroDoesNotStopLoading()
    {
        TestSite.Create();
        string later;
        using (var manager = Manager())
        {
            var early = AddProfile(manager, "Early");
            var late = AddProfile(manager, "Late");
            // The two profiles are ordered so that the ID-zero row goes to the one whose ID sorts
            // first and the valid row to the one after it.
            if (string.CompareOrdinal(early.ProfileID, late.ProfileID) > 0) (early, late) = (late, early);
            later = late.ProfileID;
            var database = Database();
            database.Execute("INSERT INTO AcisCBatchClass (AcisCBatchClassID, ProfileID, BatchClassID) VALUES ('{0}', '" + early.ProfileID + "', 0)", false);
            database.Execute("INSERT INTO AcisCBatchClass (AcisCBatchClassID, ProfileID, BatchClassID) VALUES ('{z}', '" + later + "', 2)", false);
            database.Close();
        }
        using (var manager = Manager())
            Assert.Contains(2, manager.GetProfileByID(later).BatchClassList.Cast<AcisProfileBatchClass>().Select(b => b.BatchClassID));
    }
}
