/*
 * Shows a dialog that edits the user-profiles switch and the local users and groups through
 * ProfileData, all inside one database transaction begun in the constructor. Each Add or Delete
 * button runs its change through Apply. Apply writes to the database at once, refreshes both lists
 * from it, and shows an argument or invalid-operation error as a message instead of letting it
 * escape. Each change that succeeds also queues a reporting callback. When the form closes, Finish
 * either rolls everything back, or writes the checkbox setting, commits, and then replays the
 * queued callbacks against the capture's reporting admin session when it has one.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Galtarix.Capture.ReportingCom.Interfaces;
using Galtarix.PrivateProfileData;

namespace Galtarix.PFCapture
{
  /// <summary>
  /// The user profiles setup: the switch for user profiles, and local users and groups to add or
  /// delete. The changes form one transaction: OK commits them (and reports them), Cancel undoes them.
  /// </summary>
  internal class UserProfilesSetupForm : Form
  {
    private readonly ProfileCapture capture;
    private readonly ProfileData data;
    /// <summary>
    /// Report callbacks queued in the order the changes succeeded; they run only after a commit, so
    /// a cancelled dialog reports nothing even though the database was already written.
    /// </summary>
    private readonly List<Action<IAdminSession>> reports = new List<Action<IAdminSession>>();
    private readonly CheckBox chkEnable = new CheckBox { Name = "chkEnable", Text = "Enable user profiles", Location = new Point(12, 10), AutoSize = true };
    private readonly ListBox lstUsers = new ListBox { Name = "lstUsers", Location = new Point(12, 60), Size = new Size(200, 150) };
    private readonly TextBox txtUserID = new TextBox { Name = "txtUserID", Location = new Point(90, 218), Width = 122 };
    private readonly TextBox txtUserName = new TextBox { Name = "txtUserName", Location = new Point(90, 244), Width = 122 };
    private readonly TextBox txtPassword = new TextBox { Name = "txtPassword", Location = new Point(90, 270), Width = 122, UseSystemPasswordChar = true };
    private readonly Button btnAddUser = new Button { Name = "btnAddUser", Text = "Add", Location = new Point(12, 298) };
    private readonly Button btnDeleteUser = new Button { Name = "btnDeleteUser", Text = "Delete", Location = new Point(93, 298) };
    private readonly ListBox lstGroups = new ListBox { Name = "lstGroups", Location = new Point(230, 60), Size = new Size(200, 150) };
    private readonly TextBox txtGroupName = new TextBox { Name = "txtGroupName", Location = new Point(308, 218), Width = 122 };
    private readonly Button btnAddGroup = new Button { Name = "btnAddGroup", Text = "Add", Location = new Point(230, 298) };
    private readonly Button btnDeleteGroup = new Button { Name = "btnDeleteGroup", Text = "Delete", Location = new Point(311, 298) };
    /// <summary>
    /// The DialogResult on OK and Cancel closes the modal form with that result, and the FormClosed
    /// handler reads it to choose between commit and rollback.
    /// </summary>
    private readonly Button btnOK = new Button { Name = "btnOK", Text = "OK", Location = new Point(274, 340), DialogResult = DialogResult.OK };
    private readonly Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", Location = new Point(355, 340), DialogResult = DialogResult.Cancel };

    public UserProfilesSetupForm(ProfileCapture oCapture)
    {
      capture = oCapture;
      data = oCapture.Data;
      Name = "UserProfilesSetupForm";
      Text = "User Profiles";
      FormBorderStyle = FormBorderStyle.FixedDialog;
      MaximizeBox = MinimizeBox = false;
      StartPosition = FormStartPosition.CenterScreen;
      ClientSize = new Size(442, 375);
      Controls.Add(new Label { Text = "Users:", Location = new Point(12, 40), AutoSize = true });
      Controls.Add(new Label { Text = "Groups:", Location = new Point(230, 40), AutoSize = true });
      Controls.Add(new Label { Text = "User ID:", Location = new Point(12, 221), AutoSize = true });
      Controls.Add(new Label { Text = "Name:", Location = new Point(12, 247), AutoSize = true });
      Controls.Add(new Label { Text = "Password:", Location = new Point(12, 273), AutoSize = true });
      Controls.Add(new Label { Text = "Group:", Location = new Point(230, 221), AutoSize = true });
      Controls.AddRange(new Control[] { chkEnable, lstUsers, txtUserID, txtUserName, txtPassword, btnAddUser, btnDeleteUser,
        lstGroups, txtGroupName, btnAddGroup, btnDeleteGroup, btnOK, btnCancel });
      AcceptButton = btnOK;
      CancelButton = btnCancel;

      // The transaction is opened before any edit, so every change made through the buttons stays
      // undoable until Finish runs.
      data.BeginTrans();
      data.InitUserProfilesSetup();
      // The checkbox starts from the stored setting; Finish compares it with the same property to
      // learn whether the user changed it.
      chkEnable.Checked = data.EnableUserProfiles;
      FillLists();
      btnAddUser.Click += (s, e) => Apply(AddUser);
      btnDeleteUser.Click += (s, e) => Apply(DeleteUser);
      btnAddGroup.Click += (s, e) => Apply(AddGroup);
      btnDeleteGroup.Click += (s, e) => Apply(DeleteGroup);
      // Any close whose result is not OK, such as the Cancel button or the Escape key, rolls the
      // transaction back.
      FormClosed += (s, e) => Finish(DialogResult == DialogResult.OK);
    }

    /// <summary>
    /// Rebuilds both lists from the database; each entry keeps the profile's primary key for
    /// deletion and shows its UniqueID, in the collections' case-insensitive key order.
    /// </summary>
    private void FillLists()
    {
      lstUsers.Items.Clear();
      foreach (UserInfo oUser in data.GetUsersColl().Values)
        lstUsers.Items.Add(new Entry(oUser.PrimaryKey, oUser.UniqueID));
      lstGroups.Items.Clear();
      foreach (GroupInfo oGroup in data.GetGroupsColl().Values)
        lstGroups.Items.Add(new Entry(oGroup.PrimaryKey, oGroup.UniqueID));
    }

    /// <summary>Runs one change; a refused change (a taken name, a built-in profile) is shown.</summary>
    private void Apply(Action oChange)
    {
      try
      {
        oChange();
        // The lists are refreshed only after a change succeeds; a refused change leaves them and
        // the text boxes as they were.
        FillLists();
      }
      catch (Exception ex) when (ex is ArgumentException || ex is InvalidOperationException)
      {
        // Only ArgumentException and InvalidOperationException are turned into a message; any
        // other exception leaves the click handler.
        MessageBox.Show(this, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
      }
    }

    /// <summary>
    /// The ID is trimmed and required, and a blank name falls back to the ID, e.g. ID "jdoe" with
    /// an empty name is stored with name "jdoe". The user is local: empty description, domain 0, no
    /// SID, not temporary, time-out 0. A taken ID makes ProfileData.AddUser throw
    /// ArgumentException, so no report is queued and the boxes keep their text.
    /// </summary>
    private void AddUser()
    {
      string strUserID = txtUserID.Text.Trim();
      if (strUserID.Length == 0)
        throw new ArgumentException("Enter a user ID.");
      data.AddUser(strUserID, txtPassword.Text, txtUserName.Text.Trim().Length == 0 ? strUserID : txtUserName.Text.Trim(), "", false, 0, "", false, 0);
      // The closure captures the local strUserID, so later edits of the text box do not change
      // what is reported.
      reports.Add(s => s.UserCreate(strUserID));
      // The boxes are cleared only here, after the insert succeeded.
      txtUserID.Text = txtUserName.Text = txtPassword.Text = "";
    }

    private void DeleteUser()
    {
      Entry oEntry = lstUsers.SelectedItem as Entry;
      if (oEntry == null)
        throw new ArgumentException("Select a user.");
      // A built-in profile makes DeleteUser throw InvalidOperationException, which Apply shows;
      // the report then uses the displayed UniqueID, not the key.
      data.DeleteUser(oEntry.Key);
      reports.Add(s => s.UserRemove(oEntry.Name));
    }

    private void AddGroup()
    {
      // The group name is trimmed and required; the group is created local, with no description,
      // domain 0 and time-out 0, and a name already held by a group throws ArgumentException in
      // AddGroup.
      string strName = txtGroupName.Text.Trim();
      if (strName.Length == 0)
        throw new ArgumentException("Enter a group name.");
      data.AddGroup(strName, "", false, 0, "", 0);
      reports.Add(s => s.GroupCreate(strName));
      txtGroupName.Text = "";
    }

    private void DeleteGroup()
    {
      Entry oEntry = lstGroups.SelectedItem as Entry;
      if (oEntry == null)
        throw new ArgumentException("Select a group.");
      data.DeleteGroup(oEntry.Key);
      reports.Add(s => s.GroupRemove(oEntry.Name));
    }

    private void Finish(bool bCommit)
    {
      if (!bCommit)
      {
        data.RollBackTrans();
        return;
      }
      // The switch is written only when it differs from the stored value, still inside the
      // transaction, so it commits with the list changes and its report is queued last.
      if (chkEnable.Checked != data.EnableUserProfiles)
      {
        data.EnableUserProfiles = chkEnable.Checked;
        reports.Add(s => { if (chkEnable.Checked) s.EnableUserProfiles(); else s.DisableUserProfiles(); });
      }
      data.CommitTrans();
      // Reports run after the commit, in queue order; when the capture has no reporting session
      // none run and the queue is dropped.
      if (capture.ReportingAdminSession != null)
        foreach (Action<IAdminSession> oReport in reports)
          oReport(capture.ReportingAdminSession);
    }

    /// <summary>
    /// List item pairing a profile key with its display text; the ListBox shows it through
    /// ToString.
    /// </summary>
    private class Entry
    {
      public readonly int Key;
      public readonly string Name;

      public Entry(int nKey, string strName)
      {
        Key = nKey;
        Name = strName;
      }

      public override string ToString()
      {
        return Name;
      }
    }
  }
}
