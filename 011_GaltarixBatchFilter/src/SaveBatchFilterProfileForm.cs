namespace Galtarix.BatchFilter
{
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;

    public class SaveBatchFilterProfileForm : Form
    {
        private Button btnCacel;
        private Button btnOK;
        private IContainer components;
        private Label lblCurrentUser;
        private Label lblUser;
        private ListBox lstbFilterProfiles;
        private string m_strProfileName;
        private TextBox txtbInputFilterProfileName;

        /// <summary>
        /// strFilterProfiles and strCurrentFilterID must not be null.
        /// </summary>
        public SaveBatchFilterProfileForm(string strProfleUser, string[] strFilterProfiles, string strCurrentFilterID)
        {
            this.InitializeComponent();
            foreach (string str in strFilterProfiles)
            {
                this.lstbFilterProfiles.Items.Add(str);
            }
            this.lblCurrentUser.Text = strProfleUser;
            this.txtbInputFilterProfileName.Text = strCurrentFilterID;
            // With no current ID, OK stays disabled until a name is typed or a profile picked.
            if (strCurrentFilterID.Equals(""))
            {
                this.btnOK.Enabled = false;
            }
            else
            {
                this.btnOK.Enabled = true;
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Runs before the dialog closes, because btnOK's DialogResult closes the form only
            // after Click; ProfileName stays null unless OK was clicked.
            this.m_strProfileName = this.txtbInputFilterProfileName.Text.Trim();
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
            System.ComponentModel.ComponentResourceManager manager = new System.ComponentModel.ComponentResourceManager(typeof(SaveBatchFilterProfileForm));
            this.lblUser = new Label();
            this.lblCurrentUser = new Label();
            this.txtbInputFilterProfileName = new TextBox();
            this.btnOK = new Button();
            this.lstbFilterProfiles = new ListBox();
            this.btnCacel = new Button();
            base.SuspendLayout();
            manager.ApplyResources(this.lblUser, "lblUser");
            this.lblUser.Name = "lblUser";
            manager.ApplyResources(this.lblCurrentUser, "lblCurrentUser");
            this.lblCurrentUser.Name = "lblCurrentUser";
            manager.ApplyResources(this.txtbInputFilterProfileName, "txtbInputFilterProfileName");
            this.txtbInputFilterProfileName.Name = "txtbInputFilterProfileName";
            this.txtbInputFilterProfileName.TextChanged += new EventHandler(this.txtbInputFilterProfileName_TextChanged);
            this.btnOK.DialogResult = DialogResult.OK;
            manager.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Name = "btnOK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            this.lstbFilterProfiles.FormattingEnabled = true;
            manager.ApplyResources(this.lstbFilterProfiles, "lstbFilterProfiles");
            this.lstbFilterProfiles.Name = "lstbFilterProfiles";
            this.lstbFilterProfiles.SelectedIndexChanged += new EventHandler(this.lstbFilterProfiles_SelectedIndexChanged);
            this.btnCacel.DialogResult = DialogResult.Cancel;
            manager.ApplyResources(this.btnCacel, "btnCacel");
            this.btnCacel.Name = "btnCacel";
            this.btnCacel.UseVisualStyleBackColor = true;
            base.AcceptButton = this.btnOK;
            manager.ApplyResources(this, "$this");
            base.AutoScaleMode = AutoScaleMode.Font;
            base.CancelButton = this.btnCacel;
            base.Controls.Add(this.btnCacel);
            base.Controls.Add(this.lstbFilterProfiles);
            base.Controls.Add(this.btnOK);
            base.Controls.Add(this.txtbInputFilterProfileName);
            base.Controls.Add(this.lblCurrentUser);
            base.Controls.Add(this.lblUser);
            base.FormBorderStyle = FormBorderStyle.FixedDialog;
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = "SaveBatchFilterProfileForm";
            base.ShowInTaskbar = false;
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        private void lstbFilterProfiles_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Picking an existing profile copies its name into the text box, so it returns through
            // the same trim as a typed name.
            this.txtbInputFilterProfileName.Text = this.lstbFilterProfiles.Text;
            this.btnOK.Enabled = true;
        }

        private void txtbInputFilterProfileName_TextChanged(object sender, EventArgs e)
        {
            // Whitespace-only names count as empty, matching the trim applied on OK.
            if (this.txtbInputFilterProfileName.Text.Trim().Equals(""))
            {
                this.btnOK.Enabled = false;
            }
            else
            {
                this.btnOK.Enabled = true;
            }
        }

        public string ProfileName
        {
            get
            {
                return this.m_strProfileName;
            }
        }
    }
}
