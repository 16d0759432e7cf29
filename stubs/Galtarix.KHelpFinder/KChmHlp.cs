// Stand-in for the help viewer Galtarix.KHelpFinder that the capture engine provides (a COM
// server opening a module's compiled help at a topic). It has no help files to open: it prints
// each request, and reads the service pack from the product's registry key.
using System;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace Galtarix.KHelpFinder
{
    public interface IKChmHlp
    {
        /// <summary>Opens the help that belongs to the module at strModulePath at topic nHelpId.</summary>
        void ShowHelp(string strModulePath, int nHelpId);
        string ServicePack { get; }
    }

    [ComImport, Guid("5E2B0D8A-7C1F-4E55-9A3B-2B9C4D1E6F10"), CoClass(typeof(KChmHlpClass))]
    public interface KChmHlp : IKChmHlp
    {
    }

    [ClassInterface(ClassInterfaceType.None)]
    public class KChmHlpClass : KChmHlp, IKChmHlp
    {
        const string cm_strProductKey = @"Software\Galtarix Image Products\Ascent Capture\3.0";

        public void ShowHelp(string strModulePath, int nHelpId)
        {
            Console.WriteLine("Help: {0} topic {1}", strModulePath, nHelpId);
        }

        public string ServicePack
        {
            get
            {
                using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(cm_strProductKey))
                {
                    return oKey == null ? "" : Convert.ToString(oKey.GetValue("ServicePack", ""));
                }
            }
        }
    }
}
