/*
 * Builds a fixed dialog with a single Close button that lists the groups and then the users
 * assigned to one batch class, read from ProfileData by the batch class ID.
 */
using System.Drawing;
using System.Windows.Forms;
using Galtarix.PrivateProfileData;

namespace Galtarix.PFCapture
{
  /// <summary>The users and groups assigned to one batch class.</summary>
  internal class AssignedProfilesForm : Form
  {
    public AssignedProfilesForm(ProfileData oData, int batchClassId, string name)
    {
      Name = "AssignedProfilesForm";
      Text = "Assigned User Profiles - " + name;
      FormBorderStyle = FormBorderStyle.FixedDialog;
      MaximizeBox = MinimizeBox = false;
      StartPosition = FormStartPosition.CenterScreen;
      ClientSize = new Size(300, 260);
      ListBox lstProfiles = new ListBox { Name = "lstProfiles", Location = new Point(12, 30), Size = new Size(276, 186) };
      // Uses the batch-class table type of ProfileCapture.TableType (value 3), and the ID is
      // passed as its decimal text.
      int lTable = (int)ProfileCapture.TableType.BatchDefIDTable;
      // Groups are added before users, and each entry is labelled with its UniqueID.
      foreach (GroupInfo oGroup in oData.GetAssignedGroupsColl(lTable, batchClassId.ToString()).Values)
        lstProfiles.Items.Add("Group: " + oGroup.UniqueID);
      foreach (UserInfo oUser in oData.GetAssignedUsersColl(lTable, batchClassId.ToString()).Values)
        lstProfiles.Items.Add("User: " + oUser.UniqueID);
      Button btnClose = new Button { Name = "btnClose", Text = "Close", Location = new Point(213, 226), DialogResult = DialogResult.Cancel };
      Controls.Add(new Label { Text = "Assigned user and group profiles:", Location = new Point(12, 10), AutoSize = true });
      Controls.AddRange(new Control[] { lstProfiles, btnClose });
      // Close serves as both the accept and the cancel button, so Enter and Esc both close the
      // dialog with DialogResult.Cancel.
      AcceptButton = CancelButton = btnClose;
    }
  }
}
