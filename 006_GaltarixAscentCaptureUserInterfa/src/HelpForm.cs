using System;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Galtarix.KHelpFinder;

namespace Galtarix.AscentCapture.UserInterface
{
    /// <summary>
    /// Base form of the suite's dialogs that have a help topic. ShowHelp opens the topic given to
    /// the constructor in the help of the module that hosts the dialog.
    /// </summary>
    [ComVisible(false)]
    public partial class HelpForm : Form
    {
        private int m_nHelpId;

        public HelpForm(int nHelpId)
        {
            m_nHelpId = nHelpId;
        }

        protected void ShowHelp()
        {
            // The help belongs to the hosting module: the entry assembly, or the main module of
            // an unmanaged host, which has no entry assembly.
            string strModulePath = string.Empty;
            Assembly oEntryAssembly = Assembly.GetEntryAssembly();
            if (oEntryAssembly != null)
            {
                strModulePath = oEntryAssembly.Location;
            }
            else
            {
                strModulePath = Process.GetCurrentProcess().MainModule.FileName;
            }

            KChmHlp oHelp = new KChmHlpClass();
            try
            {
                ((IKChmHlp)oHelp).ShowHelp(strModulePath, m_nHelpId);
            }
            finally
            {
                if (Marshal.IsComObject(oHelp))
                {
                    Marshal.ReleaseComObject(oHelp);
                }
            }
        }
    }
}
