/*
 * Exposes to COM, through a dual interface, one call that shows the station version dialog and
 * returns its result.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.UserInterface
{
    [ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("18096ED8-6BBE-4754-876E-633006628215")]
    public interface IStationVersionDlg
    {
        int ShowStationVersions();
    }
}
