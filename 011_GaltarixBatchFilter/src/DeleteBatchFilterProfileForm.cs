/*
 * Dialog that lists a user's filter profile names. Each time Delete is clicked, it removes the
 * selected name from the list and passes it to the caller's callback, which does the actual
 * deleting.
 */
namespace Galtarix.BatchFilter
{
	using System;
	using System.ComponentModel;
	using System.Windows.Forms;

	/// 
	/// Called with the name of each profile the user deletes.
	/// 
	public delegate void DeleteFilterProfileCallback(string strFilterProfileID);

	/// 
	/// Lists the user's stored filter profiles and deletes the chosen ones through the callback.
	/// 
	public class DeleteBatchFilterProfileForm : Form
	{
		private Button btnClose;
		private Button btnDelete;
		private IContainer components;
		private Label lblCurrentUser;
		private Label lblUser;
		private ListBox lstbFilterProfiles;
		private DeleteFilterProfileCallback m_oDeleteCallback;

		public DeleteBatchFilterProfileForm(string strProfleUser, string[] strFilterProfiles, string strCurrentFilterID, DeleteFilterProfileCallback oDeleteCallback)
		{
			this.InitializeComponent();
			this.m_oDeleteCallback = oDeleteCallback;
			// A null profile array leaves the list empty.
			if (strFilterProfiles != null)
			{
				foreach (string str in strFilterProfiles)
				{
					this.lstbFilterProfiles.Items.Add(str);
				}
			}
			this.lblCurrentUser.Text = strProfleUser;
			// The current profile is chosen when listed; Delete stays off until one is chosen.
			this.lstbFilterProfiles.SelectedIndex = this.lstbFilterProfiles.Items.IndexOf(strCurrentFilterID);
			this.btnDelete.Enabled = this.lstbFilterProfiles.SelectedIndex >= 0;
		}

		private void btnDelete_Click(object sender, EventArgs e)
		{
			string strProfile = (string)this.lstbFilterProfiles.SelectedItem;
			// Delete is turned off until another profile is chosen, and the callback gets the name
			// only after it has left the list.
			this.lstbFilterProfiles.Items.Remove(strProfile);
			this.btnDelete.Enabled = false;
			this.m_oDeleteCallback(strProfile);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (this.components != null))
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager manager = new System.ComponentModel.ComponentResourceManager(typeof(DeleteBatchFilterProfileForm));
			this.lblUser = new Label();
			this.lblCurrentUser = new Label();
			this.lstbFilterProfiles = new ListBox();
			this.btnDelete = new Button();
			this.btnClose = new Button();
			base.SuspendLayout();
			manager.ApplyResources(this.lblUser, "lblUser");
			this.lblUser.Name = "lblUser";
			manager.ApplyResources(this.lblCurrentUser, "lblCurrentUser");
			this.lblCurrentUser.Name = "lblCurrentUser";
			this.lstbFilterProfiles.FormattingEnabled = true;
			manager.ApplyResources(this.lstbFilterProfiles, "lstbFilterProfiles");
			this.lstbFilterProfiles.Name = "lstbFilterProfiles";
			this.lstbFilterProfiles.SelectedIndexChanged += new EventHandler(this.lstbFilterProfiles_SelectedIndexChanged);
			manager.ApplyResources(this.btnDelete, "btnDelete");
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.UseVisualStyleBackColor = true;
			this.btnDelete.Click += new EventHandler(this.btnDelete_Click);
			this.btnClose.DialogResult = DialogResult.Cancel;
			manager.ApplyResources(this.btnClose, "btnClose");
			this.btnClose.Name = "btnClose";
			this.btnClose.UseVisualStyleBackColor = true;
			manager.ApplyResources(this, "$this");
			base.AutoScaleMode = AutoScaleMode.Font;
			base.CancelButton = this.btnClose;
			base.Controls.Add(this.btnClose);
			base.Controls.Add(this.btnDelete);
			base.Controls.Add(this.lstbFilterProfiles);
			base.Controls.Add(this.lblCurrentUser);
			base.Controls.Add(this.lblUser);
			base.FormBorderStyle = FormBorderStyle.FixedDialog;
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			base.Name = "DeleteBatchFilterProfileForm";
			base.ShowInTaskbar = false;
			base.ResumeLayout(false);
			base.PerformLayout();
		}

		private void lstbFilterProfiles_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Keeps Delete enabled exactly while a profile is selected.
			this.btnDelete.Enabled = this.lstbFilterProfiles.SelectedIndex >= 0;
		}
	}
}
