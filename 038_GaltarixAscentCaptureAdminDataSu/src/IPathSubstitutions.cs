/*
 * Declares the COM contract, with a fixed GUID and IUnknown-based binding, through which COM
 * clients run and query path substitutions for a batch definition.
 */
using System;
using Galtarix.IKdoLib;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.AdminDataSubstitutionCom
{
    [Guid("86D9AD4A-02CD-4421-86F5-3E2F4CCA0A26")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IPathSubstitutions
    {
        void DoSubstitutions(IKdoDatabase database, int batchDefId);
        string Substitution(string value, string defaultValue);
        string XmlSubstitution(string value);
        /// <summary>
        /// Write-only: COM clients can set this flag but cannot read it back.
        /// </summary>
        bool ValidatePath { set; }
        bool HasSubstitution();
    }
}
