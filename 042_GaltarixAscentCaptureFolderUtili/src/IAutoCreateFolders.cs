/*
 * Defines a COM-callable contract taking an IKdoDatabase, returning a bool result, with a separate
 * error-message property.
 */
using System;
using System.Data.SqlClient;
using Galtarix.IKdoLib;
using System.Runtime.InteropServices;
using Galtarix.RENLETEC.Log;
using Galtarix.CaptureDataObjects;

namespace Galtarix.AscentCapture.FolderUtility {
    /// <summary>
    /// The fixed Guid keeps the interface identity stable for COM clients, and InterfaceIsDual
    /// allows both vtable and IDispatch calls.
    /// </summary>
    [Guid("8D581222-2527-4ed2-B01C-3ED3398C5FD1"), ComVisible(true), InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)]
    public interface IAutoCreateFolders {
        bool AutoFolder(IKdoDatabase oKdoDatabase);
        string ErrorMessage { get; }
        void Dispose();
    }
}
