namespace Galtarix.ACDeployUtil
{
    using System;
    using System.Text;
    using Microsoft.Win32;

    /// <summary>
    /// Rewrites installer records under HKLM that still point to an old server folder so they point
    /// to the new one; it needs write access to HKLM and opens each key writable.
    /// </summary>
    public class WindowsInstallerUtil
    {
        /// <summary>
        /// This method is used to update Key Capture server path registries from the value in
        /// HKEY_LOCAL_MACHINE/SOFTWARE/Microsoft/Windows/Installer/Folders and HKEY_LOCAL_MACHINE/SOFTWARE/Microsoft/Window/Installer/UserData,
        /// when the user changes server path using Galtarix Import Conenctor Server Path Updater utility.
        /// </summary>
        /// <param name="prevServerPath">Previous Galtarix Import Connector installed folder</param>
        /// <param name="serverPath">New Galtarix Import Connector server folder</param>
        public static void UpdateKCWindowsInstallerRegistry(string prevServerPath, string serverPath, bool userSpecifiedPreviousPath, string errorMsg)
        {
            // Set from count once both scans finish; it is true only when nothing was rewritten.
            bool invalid = true;
            int count = 0;

            /** HKEY_LOCAL_MACHINE/SOFTWARE/Microsoft/Windows/Installer/Folders */
            RegistryKey foldersKey = Registry.LocalMachine.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Installer\\Folders", true);

            if (foldersKey != null)
            {
                // The value names here are folder paths themselves, so the match is made on the
                // name and not the data.
                string[] valueNames = foldersKey.GetValueNames();
                // Names are taken as an array first, so adding and deleting values in the loop
                // does not disturb the iteration.
                foreach (string valueName in valueNames)
                {
                    // Get the value type
                    RegistryValueKind valueKind = foldersKey.GetValueKind(valueName);

                    // Matching ignores case, so "c:\old" also matches "C:\Old".
                    int index = valueName.IndexOf(prevServerPath, StringComparison.CurrentCultureIgnoreCase);
                    if (index == 0 && (valueName.Length == prevServerPath.Length || prevServerPath.EndsWith("\\") || valueName[prevServerPath.Length] == '\\'))
                    {
                        // New Key Capture server folder name
                        count++;
                        StringBuilder newValueNameBuilder = new StringBuilder(serverPath);
                        // Keeps what follows the first prevServerPath.Length characters; with
                        // "C:\Old" (6 chars) and "D:\New", "C:\Old\bin\" becomes "D:\New\bin\".
                        newValueNameBuilder.Append(valueName.Substring(prevServerPath.Length));
                        string newValueName = newValueNameBuilder.ToString();

                        // A registry value cannot be renamed, so the data is written under the new
                        // name and the old name is then removed.
                        object value = foldersKey.GetValue(valueName);

                        // Set new value
                        foldersKey.SetValue(newValueName, value, valueKind);

                        // Delete old value
                        foldersKey.DeleteValue(valueName);
                    }
                }
                foldersKey.Close();
            }

            /** HKEY_LOCAL_MACHINE/SOFTWARE/Microsoft/Window/Installer/UserData */
            RegistryKey userDataKey = Registry.LocalMachine.OpenSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Installer\\UserData", true);

            if (userDataKey != null)
            {
                // Each subkey here is one user's store; only its Components subkey is scanned.
                string[] userKeyNames = userDataKey.GetSubKeyNames();

                foreach (string userKeyName in userKeyNames)
                {
                    RegistryKey componentsKey = userDataKey.OpenSubKey(userKeyName + "\\Components", true);

                    if (componentsKey != null)
                    {
                        string[] componentNames = componentsKey.GetSubKeyNames();
                        foreach (string componentName in componentNames)
                        {
                            // Each component key holds values whose data is an installed path.
                            RegistryKey componentKey = componentsKey.OpenSubKey(componentName, true);

                            if (componentKey != null)
                            {
                                string[] valueNames = componentKey.GetValueNames();

                                foreach (string valueName in valueNames)
                                {
                                    // Get the value
                                    string value = componentKey.GetValue(valueName).ToString();
                                    // Empty data cannot hold the old path, so it is skipped.
                                    if (!string.IsNullOrEmpty(value))
                                    {
                                        // Get the value type
                                        RegistryValueKind valueKind = componentKey.GetValueKind(valueName);

                                        // Check if the value contains the previous server path 
                                        int index = value.IndexOf(prevServerPath, StringComparison.CurrentCultureIgnoreCase);
                                        if (index >= 0 && (index + prevServerPath.Length == value.Length || prevServerPath.EndsWith("\\") || value[index + prevServerPath.Length] == '\\'))
                                        {
                                            // Calculate the new key capture server path
                                            count++;
                                            StringBuilder newServerRegValue = new StringBuilder(value.Substring(0, index));
                                            newServerRegValue.Append(serverPath);
                                            // Same swap as for the folder names, keeping any leading
                                            // text; the value name stays and only its data changes.
                                            newServerRegValue.Append(value.Substring(index + prevServerPath.Length));
                                            string newValue = newServerRegValue.ToString();

                                            // Set new value
                                            componentKey.SetValue(valueName, newValue, valueKind);
                                        }
                                    }
                                }
                                componentKey.Close();
                            }
                        }
                        componentsKey.Close();
                    }
                }
                userDataKey.Close();
            }

            // A count of zero means no record referred to the old path.
            invalid = count <= 0;

            if(invalid)
            {
                // The message is printed only when the caller gave the previous path explicitly;
                // otherwise finding nothing stays silent.
                if(userSpecifiedPreviousPath)
                {
                    // errorMsg is used as a format string, and {0} receives prevServerPath.
                    Console.Error.WriteLine(errorMsg, prevServerPath);
                    Console.Error.WriteLine("");
                }
            }
        }
    }
}
