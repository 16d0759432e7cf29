/*
 * Builds a fixed-size About dialog. The title and product name come from resources with product
 * tokens replaced, and the version line formats the running application's product version into a
 * resource template. OK both accepts and cancels the dialog, and Help shows the topic passed to
 * the base HelpForm.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Galtarix.RENLETEC.Error;
using Galtarix.AscentCapture.UserInterface.Properties;

namespace Galtarix.AscentCapture.UserInterface
{
    /// <summary>
    /// About box of a program: product name and the program's version, with a Help button for
    /// the help topic given to the constructor.
    /// </summary>
    [ComVisible(false)]
    public partial class AboutBoxForm : HelpForm
    {
        private Label lblProduct;
        private Label lblVersion;
        private Button cmdOK;
        private Button cmdHelp;

        public AboutBoxForm(int nHelpId)
            : base(nHelpId)
        {
            // This must run first, because it creates the labels that the next lines fill in.
            InitializeComponent();
            Text = DorvolinResourceManager.ReplaceProductTokens(Resources.strAboutTitle);
            lblProduct.Text = DorvolinResourceManager.ReplaceProductTokens(Resources.strProductName);
            lblVersion.Text = String.Format(Resources.strVersion, Application.ProductVersion);
        }

        private void cmdHelp_Click(object sender, EventArgs e)
        {
            ShowHelp();
        }

        private void InitializeComponent()
        {
            this.lblProduct = new System.Windows.Forms.Label();
            this.lblVersion = new System.Windows.Forms.Label();
            this.cmdOK = new System.Windows.Forms.Button();
            this.cmdHelp = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblProduct
            // 
            this.lblProduct.Location = new System.Drawing.Point(12, 15);
            this.lblProduct.Name = "lblProduct";
            this.lblProduct.Size = new System.Drawing.Size(320, 20);
            // 
            // lblVersion
            // 
            this.lblVersion.Location = new System.Drawing.Point(12, 40);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(320, 20);
            // 
            // cmdOK
            // 
            this.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.cmdOK.Location = new System.Drawing.Point(176, 75);
            this.cmdOK.Name = "cmdOK";
            this.cmdOK.Size = new System.Drawing.Size(75, 23);
            this.cmdOK.TabIndex = 0;
            this.cmdOK.Text = "OK";
            // 
            // cmdHelp
            // 
            this.cmdHelp.Location = new System.Drawing.Point(257, 75);
            this.cmdHelp.Name = "cmdHelp";
            this.cmdHelp.Size = new System.Drawing.Size(75, 23);
            this.cmdHelp.TabIndex = 1;
            this.cmdHelp.Text = "Help";
            this.cmdHelp.Click += new System.EventHandler(this.cmdHelp_Click);
            // 
            // AboutBoxForm
            // 
            this.AcceptButton = this.cmdOK;
            this.CancelButton = this.cmdOK;
            this.ClientSize = new System.Drawing.Size(344, 110);
            this.Controls.Add(this.lblProduct);
            this.Controls.Add(this.lblVersion);
            this.Controls.Add(this.cmdOK);
            this.Controls.Add(this.cmdHelp);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AboutBoxForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.ResumeLayout(false);
        }
    }
}
