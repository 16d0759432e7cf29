// Stand-in for System.Runtime.InteropServices.RegistrationServices, which Mono does not implement
// (NotImplementedException). It sits in 005's namespace, so 005's unchanged calls bind to it, and
// writes or removes the ProgId and CLSID entries of each COM-visible public class in the registry
// (Mono keeps it in files).
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace Galtarix.RENLETEC.ACRegAsm
{
    /// <summary>
    /// RegisterAssembly writes a ProgId key, plus a CLSID key with an mscoree InprocServer32, for
    /// each exported, concrete, non-generic, COM-visible class with a public parameterless
    /// constructor. Unlike the .NET Framework class, it writes no ThreadingModel, per-version
    /// subkey or Implemented Categories, and calls no ComRegisterFunction methods.
    /// </summary>
    public class RegistrationServices
    {
        public bool RegisterAssembly(Assembly assembly, AssemblyRegistrationFlags flags)
        {
            var types = ComTypes(assembly);
            foreach (var type in types)
            {
                string clsid = "{" + type.GUID.ToString().ToUpperInvariant() + "}";
                string progId = ProgId(type);
                using (var key = Registry.ClassesRoot.CreateSubKey(progId))
                {
                    key.SetValue("", type.FullName);
                    using (var sub = key.CreateSubKey("CLSID")) sub.SetValue("", clsid);
                }
                using (var key = Registry.ClassesRoot.CreateSubKey(@"CLSID\" + clsid))
                {
                    key.SetValue("", type.FullName);
                    using (var sub = key.CreateSubKey("ProgId")) sub.SetValue("", progId);
                    using (var server = key.CreateSubKey("InprocServer32"))
                    {
                        server.SetValue("", "mscoree.dll");
                        server.SetValue("Class", type.FullName);
                        server.SetValue("Assembly", assembly.FullName);
                        server.SetValue("RuntimeVersion", assembly.ImageRuntimeVersion);
                        if ((flags & AssemblyRegistrationFlags.SetCodeBase) != 0)
                            server.SetValue("CodeBase", assembly.CodeBase);
                    }
                }
            }
            return types.Length > 0;
        }

        public bool UnregisterAssembly(Assembly assembly)
        {
            var types = ComTypes(assembly);
            foreach (var type in types)
            {
                Registry.ClassesRoot.DeleteSubKeyTree(ProgId(type), false);
                Registry.ClassesRoot.DeleteSubKeyTree(@"CLSID\{" + type.GUID.ToString().ToUpperInvariant() + "}", false);
            }
            return types.Length > 0;
        }

        static string ProgId(Type type)
        {
            var attribute = type.GetCustomAttribute<ProgIdAttribute>();
            return attribute != null ? attribute.Value : type.FullName;
        }

        static Type[] ComTypes(Assembly assembly)
        {
            var assemblyVisible = assembly.GetCustomAttribute<ComVisibleAttribute>()?.Value ?? true;
            return assembly.GetExportedTypes()
                .Where(t => t.IsClass && !t.IsAbstract && !t.ContainsGenericParameters && t.GetConstructor(Type.EmptyTypes) != null)
                .Where(t => t.GetCustomAttribute<ComVisibleAttribute>()?.Value ?? assemblyVisible)
                .ToArray();
        }
    }
}
