using System;
using System.Reflection;
using System.Runtime.InteropServices;


// This class exposes a simple interface to register and unregister the .NET dlls
// for COM, using the framework's registration services.

namespace Galtarix.RENLETEC.ACRegAsm
{
    /// <summary>
    /// Guid of the ACRegAsm general interface.
    /// </summary>
    [Guid("62D3EFA1-4FCD-4101-9354-11DA436F6B64")]
    public interface IACRegAsm
    {
        /// <summary>
        /// Registers the assembly with .NET framework.
        /// </summary>
        /// <param name="strName">(in) The name of the assembly.</param>
        void RegisterAssembly(string strName);

        /// <summary>
        /// Unregisters the assembly from .NET framework.
        /// </summary>
        /// <param name="strAsmName">(in) The name of the assembly.</param>
        void UnRegisterAssembly(string strAsmName);

        /// <summary>
        /// Tells if the given assembly is managed API.
        /// </summary>
        /// <param name="strAsmName">(in) The name of the assembly.</param>
        /// <returns>(out) True if the assembly is managed API. False otherwise.</returns>
        bool IsManagedApi(string strAsmName);
    }

    /// <summary>
    /// Contains routines for the registration/unregistration of the .NET dlls.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("3261344B-90FB-4a5d-8309-1385E8712522"), ProgId("ACRegAsm.ACRegAsmWrapper")]
    public class ACRegAsmWrapper : IACRegAsm
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public ACRegAsmWrapper()
        {
        }

        /// <summary>
        /// Registers the assembly with .NET framework.
        /// </summary>
        /// <param name="strAsmName">(in) The path and file name for assembly.</param>
        public void RegisterAssembly(string strAsmName)
        {
            try
            {
                RegistrationServices rs = new RegistrationServices();
                // LoadFrom takes a path, not a display name. The assembly stays loaded in this
                // process, so the file remains in use until the process exits.
                Assembly asm = Assembly.LoadFrom(strAsmName);
                // SetCodeBase records the file's location in the registry, so COM can find the
                // assembly from its own folder without it being in the global assembly cache.
                rs.RegisterAssembly(asm, AssemblyRegistrationFlags.SetCodeBase);
            }
            catch (System.Exception e)
            {
                throw e;
            }
        }

        /// <summary>
        /// Unregisters the assembly from .NET framework.
        /// </summary>
        /// <param name="strAsmName">(in) The name of the assembly.</param>
        public void UnRegisterAssembly(string strAsmName)
        {
            try
            {
                RegistrationServices rs = new RegistrationServices();
                // The same file must be loaded so the entries written for its types can be found
                // and removed.
                Assembly asm = Assembly.LoadFrom(strAsmName);
                rs.UnregisterAssembly(asm);
            }
            catch (System.Exception e)
            {
                throw e;
            }
        }

        /// <summary>
        /// Tells if the given assembly is managed API.
        /// </summary>
        /// <param name="strAsmName">(in) The name of the assembly.</param>
        /// <returns>(out) True if the assembly is managed API. False otherwise.</returns>
        public bool IsManagedApi(string strAsmName)
        {
            // Stays false unless a matching reference is found.
            bool bIsManaged = false;
            try
            {
                Assembly asm = Assembly.LoadFrom(strAsmName);
                if (asm != null)
                {
                    AssemblyName[] referencedAssemblies = asm.GetReferencedAssemblies();
                    foreach (AssemblyName refAssemblyname in referencedAssemblies)
                    {
                        // Only the simple name is compared, ordinally and case-sensitively.
                        // Version and public key are ignored, so any build of either capture
                        // module counts.
                        if (("Galtarix.Capture.AdminModule".Equals(refAssemblyname.Name)) || ("Galtarix.Capture.CaptureModule".Equals(refAssemblyname.Name)))
                        {
                            bIsManaged = true;
                            break;
                        }
                    }
                }
            }
            catch
            {
            }
            // Any failure to load or inspect the file, such as a bad path, a native DLL or a wrong
            // target framework, ends here as false rather than an error.
            return bIsManaged;
        }
        
    }
    
}
