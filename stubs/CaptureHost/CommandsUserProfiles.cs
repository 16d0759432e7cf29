// Stand-in for the administration and capture modules as hosts of the user profiles: part 051
// (PrPFData.* classes over Galtarix.PrivateProfileData) and part 050 (Galtarix.PFCapture.ProfileCapture).
// They create the classes by ProgId, open the profile data and call them; results are printed.
using System;
using System.Linq;
using Galtarix.Capture.ReportingCom.Interfaces;
using Galtarix.PrivateProfileDataCom;
using Microsoft.VisualBasic;
using PFCaptureCom;
using ReportingJournal = Galtarix.Reporting.Integration.Journal;

namespace CaptureHost
{
    public static partial class Program
    {
        static IProfileData OpenProfileData()
        {
            var data = (IProfileData)Interaction.CreateObject("PrPFData.ProfileData");
            data.InitProfileData();
            return data;
        }

        static IProfileCapture OpenProfileCapture()
        {
            var capture = (IProfileCapture)Interaction.CreateObject("Galtarix.PFCapture.ProfileCapture");
            capture.ParentAppTitle = "CaptureHost";
            capture.InitProfileCapture();
            return capture;
        }

        static int ProfileKey(IProfileData data, string name)
        {
            try { return (int)((IUserInfo)data.GetUsersColl()[name]).ProfilePrimaryKey; }
            catch (ArgumentOutOfRangeException) { return (int)((IGroupInfo)data.GetGroupsColl()[name]).ProfilePrimaryKey; }
        }

        static void PrintProfiles(IProfileData data)
        {
            var users = data.GetUsersColl();
            for (short i = 1; i <= users.Count; i++)
            {
                var u = (IUserInfo)users[(int)i];
                Console.WriteLine("user " + u.ProfilePrimaryKey + " " + u.UserID + " \"" + u.name + "\" " + u.LinkType +
                    " timeout=" + u.TimeOut + (u.IsAdminUser() ? " admin" : "") + (u.Linked ? " connected=" + u.Connected : ""));
            }
            var groups = data.GetGroupsColl();
            for (short i = 1; i <= groups.Count; i++)
            {
                var g = (IGroupInfo)groups[(int)i];
                var members = data.GetMemberUsersColl((int)g.ProfilePrimaryKey);
                Console.WriteLine("group " + g.ProfilePrimaryKey + " " + g.UniqueID + " " + g.LinkType + " members=" +
                    string.Join(",", Enumerable.Range(1, members.Count).Select(m => ((IUserInfo)members[m]).UserID)));
            }
        }

        [Command("prpf-login", "USER PASSWORD: 051 ProfileData.ValidateUser and the session it opens (051a)")]
        static int PrpfLogin(string[] args)
        {
            var data = OpenProfileData();
            Console.WriteLine("ValidateUser=" + data.ValidateUser(args[0], args[1]));
            Console.WriteLine("IsCurrentlyLoggedin=" + data.IsCurrentlyLoggedin + " UserID=" + data.UserID + " UserName=" + data.UserName +
                " UserProfileID=" + data.UserProfileID + " TimeOut=" + data.TimeOut + " IsLocalLogin=" + data.IsLocalLogin);
            data.Dispose();
            return data.IsCurrentlyLoggedin ? 0 : 1;
        }

        [Command("prpf-password", "USER OLD NEW: 051 ProfileData.ChangePassword (051a)")]
        static int PrpfPassword(string[] args)
        {
            var data = OpenProfileData();
            var changed = data.ChangePassword(args[0], args[1], args[2]);
            Console.WriteLine("ChangePassword=" + changed);
            data.Dispose();
            return changed ? 0 : 1;
        }

        [Command("prpf-right", "grant|revoke PROFILE TABLE ITEM, or list PROFILE TABLE: 051 profile rights (051b)")]
        static int PrpfRight(string[] args)
        {
            var data = OpenProfileData();
            int key = ProfileKey(data, args[1]), table = int.Parse(args[2]);
            if (args[0] == "grant") data.AddProfileRight(key, table, args[3]);
            if (args[0] == "revoke") data.RemoveProfileRight(key, table, args[3]);
            var assigned = data.GetAssignedRightItemsColl(key, table);
            var available = data.GetAvailableRightItemsColl(key, table);
            Console.WriteLine("assigned: " + string.Join(", ", Enumerable.Range(1, assigned.Count).Select(i => ((IRightItem)assigned.Item((short)i)).RightID + " " + ((IRightItem)assigned.Item((short)i)).name)));
            Console.WriteLine("available: " + string.Join(", ", Enumerable.Range(1, available.Count).Select(i => ((IRightItem)available.Item((short)i)).RightID + " " + ((IRightItem)available.Item((short)i)).name)));
            data.Dispose();
            return 0;
        }

        [Command("prpf-profiles", "[enable|disable]: 051 users and groups with members; switches user profiles (051c)")]
        static int PrpfProfiles(string[] args)
        {
            var data = OpenProfileData();
            if (args.Length > 0) data.EnableUserProfiles = args[0] == "enable";
            Console.WriteLine("EnableUserProfiles=" + data.EnableUserProfiles + " admin=" + data.GetAdminID() + " admins=" + data.GetAdminUsers().Count);
            PrintProfiles(data);
            data.Dispose();
            return 0;
        }

        [Command("prpf-user", "add USER PASSWORD [NAME] | update USER NAME TIMEOUT | delete USER | join USER GROUP | leave USER GROUP: 051 user admin (051c)")]
        static int PrpfUser(string[] args)
        {
            var data = OpenProfileData();
            switch (args[0])
            {
                case "add":
                    var user = data.AddUser(args[1], args[2], args.Length > 3 ? args[3] : args[1], "", false, 0, "", false, 0);
                    Console.WriteLine("added " + user.ProfilePrimaryKey);
                    break;
                case "update":
                    var key = ProfileKey(data, args[1]);
                    var old = data.GetUserInfo(key);
                    data.UpdateUser(key, args[1], (string)old.UserPwd, args[2], (string)old.Description, 0);
                    data.UpdateUserTimeOut(key, int.Parse(args[3]));
                    break;
                case "delete": data.DeleteUser(ProfileKey(data, args[1])); break;
                case "join": data.AddUserGroupRelationship(ProfileKey(data, args[1]), ProfileKey(data, args[2])); break;
                case "leave": data.RemoveUserGroupRelationship(ProfileKey(data, args[1]), ProfileKey(data, args[2])); break;
            }
            PrintProfiles(data);
            data.Dispose();
            return 0;
        }

        [Command("prpf-group", "add NAME [TIMEOUT] | delete NAME | default TABLE NAME: 051 group admin (051c)")]
        static int PrpfGroup(string[] args)
        {
            var data = OpenProfileData();
            switch (args[0])
            {
                case "add":
                    var group = data.AddGroup(args[1], "", false, 0, "", args.Length > 2 ? int.Parse(args[2]) : 0);
                    Console.WriteLine("added " + group.ProfilePrimaryKey);
                    break;
                case "delete": data.DeleteGroup(ProfileKey(data, args[1])); break;
                case "default":
                    var name = args[2];
                    data.SetDefaultGroup(int.Parse(args[1]), ref name);
                    Console.WriteLine("default group of table " + args[1] + ": " + data.GetDefaultGroup(int.Parse(args[1])));
                    break;
            }
            PrintProfiles(data);
            data.Dispose();
            return 0;
        }

        [Command("prpf-domain", "WinNT://DOMAIN [link-user NAME | link-group NAME | sync | unlink-all]: 051 domain linking (051d)")]
        static int PrpfDomain(string[] args)
        {
            var data = OpenProfileData();
            IDomainInfo domain = new DomainInfo();
            var path = args[0];
            domain.GetDomainFromADsPath(ref path);
            Console.WriteLine("domain " + domain.name + " SID=" + domain.SID + " Connected=" + domain.Connected + " users=" + domain.Users.Count + " groups=" + domain.Groups.Count);
            var action = args.Length > 1 ? args[1] : "";
            if (action == "link-user")
            {
                var user = (IUserInfo)domain.Users[domain.name + "\\" + args[2]];
                data.LinkUser(ref user);
            }
            if (action == "link-group")
            {
                var group = (IGroupInfo)domain.Groups[args[2]];
                data.LinkGroup(ref group);
            }
            if (action == "sync")
            {
                IUserInfoColl deletedUsers = new UserInfoColl();
                IGroupInfoColl deletedGroups = new GroupInfoColl();
                Console.WriteLine("UpdateLinkedUsers=" + data.UpdateLinkedUsers(ref deletedUsers) + " removed " + deletedUsers.Count +
                    "; UpdateLinkedGroups=" + data.UpdateLinkedGroups(ref deletedGroups) + " removed " + deletedGroups.Count);
            }
            if (action == "unlink-all") data.DeleteAllLinkedProfiles();
            data.InitLinkedUnlinkedUsersGroups();
            Console.WriteLine("linked users " + data.GetLinkedUsersColl().Count + ", linked groups in " + domain.name + " " + data.GetLinkedGroupColl(ref domain).Count);
            PrintProfiles(data);
            data.Dispose();
            return 0;
        }

        [Command("pf-login", "USER PASSWORD [--dialog]: 050 ProfileCapture login, user, logout (050a)")]
        static int PfLogin(string[] args)
        {
            var capture = OpenProfileCapture();
            capture.LoadProfData();
            Console.WriteLine("EnableUserProfiles=" + capture.EnableUserProfiles() + " RequiresLogin=" + capture.RequiresLogin());
            var ok = capture.ValidateUser(args.Contains("--dialog"), args[0], args[1]);
            Console.WriteLine("ValidateUser=" + ok + " CanceledByUser=" + capture.CanceledByUser + " LoggedIn=" + capture.LoggedIn());
            Console.WriteLine("UserId=" + capture.GetUserId() + " UserName=" + capture.GetUserName() + " UserProfileId=" + capture.UserProfileId + " TimeOut=" + capture.GetUserTimeOut());
            capture.Logout();
            Console.WriteLine("after Logout LoggedIn=" + capture.LoggedIn() + " RequiresLogin=" + capture.RequiresLogin());
            capture.Dispose();
            return ok ? 0 : 1;
        }

        [Command("pf-rights", "USER PASSWORD TABLE ITEM [TABLE2 ITEM2] | new-item TABLE ITEM: 050 rights of the logged-in user and checks (050b)")]
        static int PfRights(string[] args)
        {
            var capture = OpenProfileCapture();
            if (args[0] == "new-item")
            {
                capture.LinkToDefaultGroupForNewItem(int.Parse(args[1]), args[2]);
                Console.WriteLine("UsersCheckOk=" + capture.UsersCheckOk(int.Parse(args[1]), args[2]));
                capture.Dispose();
                return 0;
            }
            Console.WriteLine("ValidateUser=" + capture.ValidateUser(false, args[0], args[1]));
            var table = (TableType)int.Parse(args[2]);
            Console.WriteLine("HasRight=" + capture.HasRight(table, args[3]) + " UsersCheckOk=" + capture.UsersCheckOk((int)table, args[3]));
            if (args.Length > 5)
                Console.WriteLine("UsersWithTwoRightsCheckOk=" + capture.UsersWithTwoRightsCheckOk(table, args[3], (TableType)int.Parse(args[4]), args[5]));
            capture.Logout();
            capture.Dispose();
            return 0;
        }

        [Command("pf-setup", "[BATCHCLASSID NAME]: 050 user profiles setup, or the profiles assigned to a batch class (050c; waits for the user)")]
        static int PfSetup(string[] args)
        {
            var capture = OpenProfileCapture();
            if (args.Length > 1)
                capture.ShowAssignedProfiles(int.Parse(args[0]), args[1]);
            else
                capture.ShowUserProfilesSetup();
            Console.WriteLine("EnableUserProfiles=" + capture.EnableUserProfiles());
            capture.Dispose();
            return 0;
        }

        [Command("pf-report", "USER PASSWORD: 050 login and logout reported to 033's admin session (050d)")]
        static int PfReport(string[] args)
        {
            var since = ReportingJournal.Read().Elements().Count();
            var session = ReportingObject<IAdminSession>("AdminSession");
            session.Open(ReportingSessionInfo("admin.exe", args[0]));
            var capture = OpenProfileCapture();
            capture.SetReportingAdminSession(session);
            Console.WriteLine("ValidateUser=" + capture.ValidateUser(false, args[0], args[1]));
            capture.Logout();
            capture.Dispose();
            session.Close();
            PrintReported(since);
            return 0;
        }
    }
}
