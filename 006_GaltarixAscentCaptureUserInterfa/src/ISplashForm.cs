using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.UserInterface
{
    // The ISplashForm interface describes the methods and properties the client uses to control the splash form.
    [ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("92EAD49C-B812-41bd-978F-E59D63B39FD6")]
    public interface ISplashForm
    {
        /// <summary>
        /// Hides the splash form when called through the dual COM interface.
        /// </summary>
        void Hide();
        void Show();

        /// <summary>
        /// Together with AutoCloseDelay, this lets COM clients control whether the splash closes by
        /// itself.
        /// </summary>
        bool EnableAutoClose { get; set; }
        int AutoCloseDelay { get; set; }
    }
}
