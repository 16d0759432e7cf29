using System;
using System.Collections;
using System.ComponentModel;
using System.Configuration.Install;
using Galtarix.RENLETEC.Configuration;
using Microsoft.Win32;
using System.Resources;
using System.Reflection;
using Galtarix.RENLETEC.ACLicClnt;
using System.Windows.Forms;
using Galtarix.ACService.Utility;

namespace SnmpExtensionAgent
{
    /// <summary>
    /// Summary description for ProjectInstaller.
    /// </summary>
    [RunInstaller(true)]
    public class ProjectInstaller : System.Configuration.Install.Installer
    {
        #region Fields
        private bool unattended;
        private string agentFilePathSuffix;
        private string registryValueName;
        private string snmpRegistryPath;
        private string agentNumber;
        private System.ComponentModel.Container components;
        #endregion
        #region Construction or destruction
        public ProjectInstaller()
            : base()
        {
            registryValueName = "Pathname";
            agentFilePathSuffix = "\\SnmpExtensionAgent.dll";
            snmpRegistryPath = @"SYSTEM\CurrentControlSet\Services\SNMP\Parameters\ExtensionAgents";
        }
        #endregion
        #region Public methods
        public override void Install(IDictionary stateSaver)
        {
            RegistryKey rk;	// currrent registry key being read/changed. 
            string AgentPath;
            // the full path to the agent file
            string errorMsg;
            // message string

            base.Install(stateSaver);

            //
            // this is how we tell if this installation is the in the background or not
            //
            if (Context.Parameters.Count > 0 && Context.IsParameterTrue("unattended") == true)
                unattended = true;
            //
            // Get the SNMP registry path for ExtensionAgents - if it is null throw the exception
            //
            ResourceManager rm = new ResourceManager("SnmpExtensionAgent.SnmpExtensionAgentResources", Assembly.GetAssembly(GetType()));
            rk = Registry.LocalMachine.OpenSubKey(this.snmpRegistryPath, true);
            if (rk == null) {
                errorMsg = rm.GetString("SnmpMissingError");
                DisplayErrorOrWarningMessage(ResourceMessageForm.MsgTypeEnum.msgError, 
                                                errorMsg);
                throw new InstallException(errorMsg);
            }
            //
            // Set the agent number (count of numbers in the ExtensionAgents folder ...
            //
            int agentId = rk.ValueCount;
            while (rk.GetValue(String.Format("{0}", agentId)) != null)
                agentId++;
            // The agent's value name is the current number of values under ExtensionAgents: with
            // three entries already present it becomes "3". If a value of that name exists,
            // the next unused number is taken instead.
            this.agentNumber = String.Format("{0}", agentId);
            //
            // Write out the agentNumber value - claim the registry spot
            //
            AscentInfo info = new AscentInfo();
            string ascPath = AscentInfo.AscentHKLM;
            // The new entry's data is the AscentHKLM key path, not the DLL path. The DLL path is
            // written under that key in a later step, as the "Pathname" value.
            rk.SetValue(agentNumber, ascPath);   
            rk.Close();
            //
            // save our state in case we need to back out later on
            //
            stateSaver.Add("agentNumber", agentNumber);
            //
            // Now, try to find the agent directory, and write its path out
            //
            AgentPath = AscentInfo.ExePath;
            // agentFilePathSuffix begins with a backslash, so ExePath is expected to have no
            // trailing separator.
            AgentPath = AgentPath + agentFilePathSuffix;
            AscentInfo.SetRegistrySetting(registryValueName, AgentPath, false);
            // check to see if Enterprise License is in place
            if (!this.HasEnterpriseLicense())
            {
                // A missing licence is only a warning. The registry entries written above stay in
                // place and the install still succeeds.
                errorMsg = rm.GetString("EnterpriseLicMissingWarning");
                DisplayErrorOrWarningMessage(ResourceMessageForm.MsgTypeEnum.msgWarning,
                                                errorMsg);
            }
        }
        public override void Uninstall(IDictionary savedState)
        {
            RegistryKey rk;	// currrent registry key being read/changed. 
            object value;
            // object read from registry

            base.Uninstall(savedState);
            //
            // only remove our value name if one exists ...
            //
            if (savedState.Contains("agentNumber"))
            {
                RegistryKey parentkey = Registry.LocalMachine.OpenSubKey(this.snmpRegistryPath,true);
                value = savedState["agentNumber"];
                // The stored object is cast to string, since Install saved it as the formatted
                // agent number.
                this.agentNumber = (String)value;       // save for error messages
                // Removes the value name saved at install time, not a recount. Other agents may
                // have been added or removed since, so recounting could hit the wrong entry.
                if (parentkey != null)
                {
                    parentkey.DeleteValue((string)value);
                    parentkey.Close();
                }

                AscentInfo asc = new AscentInfo();
                string ascPath = AscentInfo.AscentHKLM;
                // Clears the "Pathname" value written by Install under the AscentHKLM key. This
                // runs only when an agent number was saved.
                rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(ascPath,true);
                rk.DeleteValue(registryValueName);
                rk.Close();
            }
        }

        public override string HelpText
        {
            get
            {
                ResourceManager rm = 
                    new ResourceManager("SnmpExtensionAgent.SnmpExtensionAgentResources", Assembly.GetAssembly(GetType()));

                // The switch name here must match the "unattended" parameter that Install tests.
                return "/unattended\n " + rm.GetString("unattended");
            }
        }

        #endregion Public methods
        #region Helper methods
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        private void DisposeComponents()
        {
            if (components != null) 
            {
                components.Dispose();
            }
        }


        /// <summary>
        /// Check the system to see if the Enterprise License exists or not
        /// </summary>
        /// <returns>True if the enterprise license exists, false otherwise</returns>
        private bool HasEnterpriseLicense()
        {
            LicClientConnection ldObj = null;
            int			       numSeats;
            // Starts true, so only a LicClientException from the feature check makes the result
            // false.
            bool		       licenseFlag = true;

            using (ldObj = new LicClientConnection())
            {
                // Init runs inside the using block, so the connection is disposed even if Init
                // throws. Only the feature check is inside the try.
                ldObj.Init("SnmpExtensionAgent");
                numSeats = 0;
                try
                {
                    // A LicClientException is taken as "no enterprise licence". Any other
                    // exception passes up out of Install. numSeats is passed by ref but never read
                    // afterwards.
                    ldObj.CheckFeatureLicense(15, ref numSeats);   
                }
                catch (LicClientException)
                {
                    licenseFlag = false; 
                }
            }

            return licenseFlag;
        }
        /// <summary>
        /// Handle writing warning and error messages to the correct place, unattended
        /// or attended.
        /// </summary>
        /// <param name="msgType">Error or warning</param>
        /// <param name="message">The message to display</param>
        private void DisplayErrorOrWarningMessage(ResourceMessageForm.MsgTypeEnum msgType, string message)
        {
            // In unattended installs no dialog is shown, so nothing blocks waiting for input.
            // Errors and warnings then reach only the install log, with no heading.
            if (unattended == true)
            {
                Context.LogMessage(message);
            }
            else
            {
                using (ResourceMessageForm frm = new ResourceMessageForm())
                {
                    ResourceManager rm = new ResourceManager("SnmpExtensionAgent.SnmpExtensionAgentResources", Assembly.GetAssembly(GetType()));

                    frm.Caption = rm.GetString("Enable");
                    if (msgType == ResourceMessageForm.MsgTypeEnum.msgError)
                        frm.Heading = rm.GetString("ErrorHeading");
                    else
                        frm.Heading = rm.GetString("WarningHeading");
                    frm.Message = message;
                    frm.ShowDialog();
                }
            }
        }
        #endregion Helper methods
        #region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
        private void InitializeComponent()
        {
        }
#endregion Component Designer generated code
        #region Dispose pattern
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                try
                {
                    // The finally block makes sure the base installer is still disposed if
                    // releasing the components throws.
                    DisposeComponents();
                }
                finally
                {
                    base.Dispose( true );
                }
            }
            else
            {
                base.Dispose(false);
            }
        }
        #endregion
    }
}
