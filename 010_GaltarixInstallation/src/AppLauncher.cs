/*
 * Runs an external command on a worker thread and blocks the caller until that thread finishes,
 * while keeping the UI message loop pumping. The Execute overloads fill in defaults, a hidden
 * window and the command's parent folder as working directory, then store the settings in fields
 * that the worker reads. With the progress dialog, showing the form raises Load, which starts the
 * worker; otherwise Execute starts the worker directly. The worker sets a shared flag in its
 * finally block, Execute polls that flag every 100 ms, and then it returns the stored exit code.
 */
using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.Threading;

namespace Galtarix.Installation
{
    /// <summary>
    /// Launches an external program, optionally showing a progress dialog while it runs.
    /// </summary>
    public class AppLauncher : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Label lblMessage;
        private System.Windows.Forms.PictureBox pictIcon;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Settings copied in by Execute so that DoWork can read them on the worker thread.
        /// </summary>
        private bool m_bWaitForExit;
        private string m_strCmdPath = "";
        private string m_strCmdLineArgs = "";
        /// <summary>
        /// Set by DoWork to the process exit code when waiting for exit, or to -1 when the process
        /// could not be started.
        /// </summary>
        private int m_nExitCode;
        private ProcessWindowStyle m_eWindowStyle;
        private string m_strWorkingDirectory;
        private Thread m_oThread;
        /// <summary>
        /// Set only by DoWork's finally block; Execute does not return until this turns true.
        /// </summary>
        private bool m_bThreadExited = false;

        public AppLauncher()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            // The dialog shows the form's own icon as a bitmap beside the message.
            pictIcon.Image = Icon.ToBitmap();
            //need to handle the special KTM tokens after all InitializeComponents
            Galtarix.RENLETEC.Forms.DorvolinFormResourceManager.ReplaceProductTokens( this );
        }

        public string Message
        {
            get
            {
                return lblMessage.Text;
            }
            set
            {
                lblMessage.Text = value;
            }
        }

        public int Execute(string strCmdPath, string strCmdLineArgs, bool bWaitForExit, bool bShowProgressDialog)
        {
            return Execute(strCmdPath, strCmdLineArgs, bWaitForExit, bShowProgressDialog, ProcessWindowStyle.Hidden);
        }

        public int Execute(string strCmdPath, string strCmdLineArgs, bool bWaitForExit, bool bShowProgressDialog, ProcessWindowStyle eWindowStyle)
        {
            string strWorkingDirectory = "";
            try
            {
                // For example, a path of C:\Tools\setup.exe gives C:\Tools; an empty or invalid
                // path throws, and the catch then leaves the working directory empty.
                strWorkingDirectory = System.IO.Directory.GetParent(strCmdPath).FullName;
            }
            catch
            {
                strWorkingDirectory = "";
            }

            return Execute(strCmdPath, strCmdLineArgs, bWaitForExit, bShowProgressDialog, eWindowStyle, strWorkingDirectory);
        }

        public int Execute(string strCmdPath, string strCmdLineArgs, bool bWaitForExit, bool bShowProgressDialog, ProcessWindowStyle eWindowStyle, string strWorkingDirectory)
        {
            m_strCmdPath = strCmdPath;
            m_strCmdLineArgs = strCmdLineArgs;
            m_bWaitForExit = bWaitForExit;
            m_eWindowStyle = eWindowStyle;
            m_strWorkingDirectory = strWorkingDirectory;

            // Show raises Load, whose handler starts the worker, so either branch starts the
            // thread once.
            if ( bShowProgressDialog )
            {
                this.Show();
            }
            else
            {
                StartBackgroundThread();
            }

            // DoEvents keeps the dialog painting while this thread waits, and the sleep limits
            // polling to about ten checks per second.
            while ( ! m_bThreadExited )
            {
                Application.DoEvents();
                Thread.Sleep(100);
            }

            if ( bShowProgressDialog )
            {
                this.Close();
            }

            return m_nExitCode;
        }

        private void ProgressDialog_Load(object sender, System.EventArgs e)
        {
            StartBackgroundThread();
        }

        private void StartBackgroundThread()
        {
            m_oThread = new Thread(new ThreadStart(this.DoWork));
            m_oThread.Start();
        }

        private void DoWork()
        {
            try
            {
                Process proc = new Process();
                proc.StartInfo.FileName             = m_strCmdPath;
                proc.StartInfo.Arguments            = m_strCmdLineArgs;
                proc.StartInfo.WindowStyle          = m_eWindowStyle;
                proc.StartInfo.WorkingDirectory     = m_strWorkingDirectory;

                proc.Start();

                // Without waiting, the worker finishes as soon as the process has started and does
                // not touch the exit code.
                if ( m_bWaitForExit )
                {
                    proc.WaitForExit();
                    m_nExitCode = proc.ExitCode;
                }
            }
            catch ( Exception e )
            {
                // Process.Start throws a Win32Exception when the file cannot be launched; other
                // exceptions are caught without changing the exit code.
                if ( e is System.ComponentModel.Win32Exception )
                {
                    m_nExitCode = -1; //cannot start process
                }
            }
            finally
            {
                // Placed in finally so that Execute's polling loop also ends when the start fails.
                m_bThreadExited = true;
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // The designer components are released only on an explicit Dispose, not from the
            // finalizer.
            if ( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AppLauncher));
            this.lblMessage = new System.Windows.Forms.Label();
            this.pictIcon = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.pictIcon)).BeginInit();
            this.SuspendLayout();
            // 
            // lblMessage
            // 
            resources.ApplyResources(this.lblMessage, "lblMessage");
            this.lblMessage.Name = "lblMessage";
            // 
            // pictIcon
            // 
            resources.ApplyResources(this.pictIcon, "pictIcon");
            this.pictIcon.Name = "pictIcon";
            this.pictIcon.TabStop = false;
            // 
            // AppLauncher
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ControlBox = false;
            this.Controls.Add(this.pictIcon);
            this.Controls.Add(this.lblMessage);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AppLauncher";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Load += new System.EventHandler(this.ProgressDialog_Load);
            ((System.ComponentModel.ISupportInitialize)(this.pictIcon)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
