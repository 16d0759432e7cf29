using System;
using System.Diagnostics;
using System.Reflection;

namespace Galtarix.Shared.RunTime
{
    /// <summary>
    /// The file version of a module, as the suite's programs report it.
    /// </summary>
    public static class ModuleVersion
    {
        public static string Of(Assembly oAssembly)
        {
            var strVersion = FileVersionInfo.GetVersionInfo(oAssembly.Location).FileVersion;
            return string.IsNullOrEmpty(strVersion) ? oAssembly.GetName().Version.ToString() : strVersion;
        }
    }
}
