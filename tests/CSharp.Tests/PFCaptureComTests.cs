/*
 * Tests the profile-capture wrapper against a freshly created site: logging in with and without
 * the login dialog, checking rights through the logged-in user's groups, driving the setup and
 * assigned-profiles dialogs, and reporting logons to an admin session. Each test seeds a site
 * through Site and gets an initialized ProfileCapture from Capture. The dialog tests call OnDialog
 * before the method that shows the modal form, because that method blocks until the form closes.
 * The queued action then runs on the form's message loop once the form is visible.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Galtarix.Capture.ReportingCom;
using PFCaptureCom;
using Xunit;
using Journal = Galtarix.Reporting.Integration.Journal;
using ProfileData = Galtarix.PrivateProfileDataCom.ProfileData;

public class PFCaptureComTests
{
    /// <summary>A new site with user profiles enabled and user jane (password pw) in group Scanning.</summary>
    static ProfileData Site(bool enable = true)
    {
        TestSite.Create();
        var data = new ProfileData();
        data.InitProfileData();
        data.EnableUserProfiles = enable;
        // AddUser and AddGroup return wrappers whose ProfilePrimaryKey is cast to int because the
        // relationship and right calls take int keys.
        int jane = (int)data.AddUser("jane", "pw", "Jane Roe", "", false, 0, "", false, 30).ProfilePrimaryKey;
        int scanning = (int)data.AddGroup("Scanning", "", false, 0, "", 0).ProfilePrimaryKey;
        data.AddUserGroupRelationship(jane, scanning);
        // The group gets right "7" of table 3. Test 050b checks this same right both as
        // TableType.BatchDefIDTable and as the number 3, and finds it held after jane logs in.
        data.AddProfileRight(scanning, 3, "7");
        return data;
    }

    static ProfileCapture Capture()
    {
        var capture = new ProfileCapture();
        capture.InitProfileCapture();
        return capture;
    }

    /// <summary>Once the named dialog is up, hands it to the action (on the dialog's own message loop).</summary>
    static void OnDialog(string name, Action<Form> act)
    {
        // A Windows Forms timer ticks on the UI thread, so it keeps firing while the modal
        // dialog's ShowDialog pumps messages. It polls for the form every 50 ms.
        var timer = new Timer { Interval = 50 };
        timer.Tick += (s, e) =>
        {
            var form = Application.OpenForms[name];
            // The form may already be in OpenForms before it is shown, so acting is held off until
            // it is visible.
            if (form == null || !form.Visible) return;
            // Stopping the timer first makes the action run only once, even if the form stays open
            // or the action reopens it.
            timer.Stop();
            act(form);
        };
        timer.Start();
    }

    /// <summary>
    /// Find searches nested containers too. Single throws if no control, or more than one, has the
    /// name.
    /// </summary>
    static T Control<T>(Form form, string name) where T : Control => (T)form.Controls.Find(name, true).Single();

    [Fact] // 050a
    public void Login_WithAndWithoutTheDialog_IsTakenOverByOtherModules_UntilLogout()
    {
        Site();
        var capture = Capture();
        Assert.True(capture.RequiresLogin());
        Assert.False(capture.ValidateUser(false, "jane", "wrong"));
        Assert.True(capture.ValidateUser(false, "jane", "pw"));
        // The time-out comes back as a long (30L), so comparing against an int 30 would fail.
        Assert.Equal(new object[] { true, "jane", "Jane Roe", 30L }, new object[] { capture.LoggedIn(), capture.GetUserId(), capture.GetUserName(), capture.GetUserTimeOut() });

        var other = Capture();
        // A second capture that loads the profile data sees jane's profile id and needs no login.
        // The login is shared between instances until Logout.
        other.LoadProfData();
        Assert.Equal(capture.UserProfileId, other.UserProfileId);
        Assert.False(other.RequiresLogin());
        capture.Logout();
        var third = Capture();
        third.LoadProfData();
        Assert.True(third.RequiresLogin());

        // The dialog is queued before ValidateUser(true, ...) shows it. The password typed into
        // the dialog replaces the empty one passed in.
        OnDialog("LoginForm", f => { Control<TextBox>(f, "txtPassword").Text = "pw"; Control<Button>(f, "btnOK").PerformClick(); });
        Assert.True(third.ValidateUser(true, "jane", ""));
        Assert.Equal("jane", third.GetUserId());
        OnDialog("LoginForm", f => Control<Button>(f, "btnCancel").PerformClick());
        // Cancelling the dialog makes validation return false and sets CanceledByUser.
        Assert.False(third.ValidateUser(true, "jane", ""));
        Assert.True(third.CanceledByUser);
    }

    [Fact] // 050b
    public void Rights_OfTheLoggedInUser_Checks_DefaultGroup()
    {
        var data = Site();
        var capture = Capture();
        Assert.True(capture.EnableUserProfiles());
        // With profiles enabled and nobody logged in, even the right granted to Scanning is
        // denied.
        Assert.False(capture.HasRight(TableType.BatchDefIDTable, "7"));
        capture.ValidateUser(false, "jane", "pw");
        Assert.True(capture.HasRight(TableType.BatchDefIDTable, "7"));
        Assert.False(capture.HasRight(TableType.RightsTable, "1"));
        Assert.True(capture.UsersCheckOk(3, "7"));
        Assert.False(capture.UsersCheckOk(3, "12"));
        // The item is granted to the table's default group, and jane's checks include that group,
        // so item "12" passes afterwards.
        capture.LinkToDefaultGroupForNewItem(3, "12");
        Assert.True(capture.UsersCheckOk(3, "12"));
        Assert.True(capture.UsersWithTwoRightsCheckOk(TableType.BatchDefIDTable, "7", TableType.BatchDefIDTable, "12"));
        // Both rights must be held. Jane has no right to process "5", so the pair fails.
        Assert.False(capture.UsersWithTwoRightsCheckOk(TableType.BatchDefIDTable, "7", TableType.ProcessTable, "5"));

        data.EnableUserProfiles = false;
        capture.Logout();
        // With profiles disabled and no user, no login is required and every right check below
        // passes, even for items never granted.
        Assert.False(capture.RequiresLogin());
        Assert.True(capture.HasRight(TableType.RightsTable, "1"));
        Assert.True(capture.UsersCheckOk(3, "99"));
    }

    [Fact] // 050c
    public void ProfileDialogs_SetupCommitsOrUndoes_AssignedListsTheClassProfiles()
    {
        // Profiles start disabled so that the setup dialog has to turn them on.
        var data = Site(false);
        var capture = Capture();
        OnDialog("UserProfilesSetupForm", f =>
        {
            Control<TextBox>(f, "txtUserID").Text = "bob";
            Control<TextBox>(f, "txtPassword").Text = "pw2";
            Control<Button>(f, "btnAddUser").PerformClick();
            Control<CheckBox>(f, "chkEnable").Checked = true;
            // OK commits both the new user bob and the enable switch. The two asserts after the
            // dialog closes check each of them.
            Control<Button>(f, "btnOK").PerformClick();
        });
        capture.ShowUserProfilesSetup();
        Assert.True(capture.EnableUserProfiles());
        Assert.True(data.ValidateUser("bob", "pw2"));

        OnDialog("UserProfilesSetupForm", f =>
        {
            Control<TextBox>(f, "txtGroupName").Text = "Verifiers";
            Control<Button>(f, "btnAddGroup").PerformClick();
            Control<Button>(f, "btnCancel").PerformClick();
        });
        capture.ShowUserProfilesSetup();
        // Three groups are the two the site starts with plus Scanning, so Cancel undid Verifiers.
        Assert.Equal(3, data.GetGroupsColl().Count);

        // Linking item "7" to the default group puts Everyone beside Scanning, which Site already
        // granted; both appear in the list below.
        capture.LinkToDefaultGroupForNewItem(3, "7");
        string[] items = null;
        OnDialog("AssignedProfilesForm", f =>
        {
            items = Control<ListBox>(f, "lstProfiles").Items.Cast<object>().Select(o => o.ToString()).ToArray();
            f.Close();
        });
        capture.ShowAssignedProfiles(7, "Invoices");
        Assert.Equal(new[] { "Group: Everyone", "Group: Scanning" }, items);
    }

    [Fact] // 050d
    public void ReportingAdminSession_GetsLogonsAndLogoff()
    {
        Site();
        var session = new AdminSession();
        // The admin session must be open before the capture reports into it.
        session.Open(new Galtarix.Capture.ReportingCom.SessionInfo { ModuleId = "admin.exe", UserId = "jane" });
        var capture = Capture();
        capture.SetReportingAdminSession(session);
        capture.ValidateUser(false, "jane", "wrong");
        capture.ValidateUser(false, "jane", "pw");
        capture.Logout();
        session.Close();
        var logons = Journal.Read().Elements("Logon").Select(e => (string)e.Attribute("SuccessfulLogon") + ":" + (string)e.Attribute("UserName")).ToArray();
        // The failed logon records an empty user name, and the successful one records the full
        // name rather than the ID.
        Assert.Equal(new[] { "False:", "True:Jane Roe" }, logons);
        // Logout produces the single Logoff entry.
        Assert.Single(Journal.Read().Elements("Logoff"));
    }
}
