/*
 * Borderless, centered splash form that shows the product name and the application's version, and
 * can close itself on a timer once it is shown.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Galtarix.RENLETEC.Error;
using Galtarix.AscentCapture.UserInterface.Properties;

namespace Galtarix.AscentCapture.UserInterface
{
    /// <summary>
    /// Splash form that a program shows while it starts and closes when it is ready. With
    /// EnableAutoClose set it closes by itself AutoCloseDelay milliseconds after it is shown.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), ComVisible(true)]
    public partial class SplashForm : Form, ISplashForm
    {
        private Label lblProduct;
        private Label lblVersion;
        private Timer tmrAutoClose;
        private bool m_bEnableAutoClose;

        public SplashForm()
        {
            InitializeComponent();
            lblProduct.Text = DorvolinResourceManager.ReplaceProductTokens(Resources.strProductName);
            // The version resource is a format string, filled with the application's product
            // version.
            lblVersion.Text = String.Format(Resources.strVersion, Application.ProductVersion);
        }

        public bool EnableAutoClose
        {
            get { return m_bEnableAutoClose; }
            set { m_bEnableAutoClose = value; }
        }

        public int AutoCloseDelay
        {
            // The delay is the timer's interval itself, which is 3000 ms unless it is set.
            get { return tmrAutoClose.Interval; }
            set { tmrAutoClose.Interval = value; }
        }

        private void SplashForm_Shown(object sender, EventArgs e)
        {
            // The flag is read only here, when the form is first shown. Changing EnableAutoClose
            // later does not start or stop the timer.
            tmrAutoClose.Enabled = m_bEnableAutoClose;
        }

        private void tmrAutoClose_Tick(object sender, EventArgs e)
        {
            // Stopping the timer first keeps it from firing again while the form closes.
            tmrAutoClose.Enabled = false;
            Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                tmrAutoClose.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.lblProduct = new System.Windows.Forms.Label();
            this.lblVersion = new System.Windows.Forms.Label();
            this.tmrAutoClose = new System.Windows.Forms.Timer();
            this.SuspendLayout();
            // 
            // lblProduct
            // 
            this.lblProduct.Font = new System.Drawing.Font(SystemFonts.DialogFont.FontFamily, 16F, System.Drawing.FontStyle.Bold);
            this.lblProduct.Location = new System.Drawing.Point(20, 40);
            this.lblProduct.Name = "lblProduct";
            this.lblProduct.Size = new System.Drawing.Size(360, 40);
            this.lblProduct.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblVersion
            // 
            this.lblVersion.Location = new System.Drawing.Point(20, 100);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(360, 20);
            this.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // tmrAutoClose
            // 
            this.tmrAutoClose.Interval = 3000;
            this.tmrAutoClose.Tick += new System.EventHandler(this.tmrAutoClose_Tick);
            // 
            // SplashForm
            // 
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ClientSize = new System.Drawing.Size(400, 180);
            this.Controls.Add(this.lblProduct);
            this.Controls.Add(this.lblVersion);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "SplashForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Shown += new System.EventHandler(this.SplashForm_Shown);
            this.ResumeLayout(false);
        }
    }
}
