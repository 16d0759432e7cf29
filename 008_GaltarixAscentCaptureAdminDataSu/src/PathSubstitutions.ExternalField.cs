/*
 * Passes changed values to a field plug-in assembly. The assembly's path is read from the
 * registry, and the assembly is loaded at run time.
 */
using System;
using System.Collections;
using System.Linq;
using System.Reflection;
using Galtarix.SharePoint.ConnectorInterface.Validation;
using Microsoft.Win32;

namespace Galtarix.AscentCapture.AdminDataSubstitution
{
    public partial class PathSubstitutions
    {
        /// <summary>
        /// Hands the changed values (old value to new value) to the registered field plug-in, which
        /// substitutes them in the fields that ExternalField_SubstitutableValues parsed.
        /// </summary>
        private bool ExternalField_DoSubstitution(ref Hashtable oDataCol)
        {
            RegistryKey oRegistryKey = Registry.LocalMachine.OpenSubKey("Software\\Galtarix Image Products\\Validation Plugins\\SharePoint", false);
            // The key is opened read-only and closed right after the path is read.
            String strExternalFileAssembly = (String)oRegistryKey.GetValue("Assembly");

            oRegistryKey.Close();

            if (strExternalFileAssembly == null)
            {
                // No registered assembly means no substitution, which is reported as false.
                return false;
            }

            Assembly assembly = Assembly.LoadFrom(strExternalFileAssembly);
            // The first type in the assembly that implements IFieldFactory is used. First throws
            // if there is none.
            Type pluginType = assembly.GetTypes()
                    .First(p => typeof(IFieldFactory).IsAssignableFrom(p));

            IFieldFactory fieldFactory = Activator.CreateInstance(pluginType) as IFieldFactory;
            if (fieldFactory == null)
            {
                return false;
            }

            // The plug-in's result is returned as it is. Both tables are passed by reference, so
            // the plug-in may replace them.
            return fieldFactory.DoSubstitution(ref oDataCol, ref m_oExternalFieldCol);
        }
    }
}
