// Host side of part 006 (shared user interface): the administration module opens the Station
// Versions dialog by its ProgId; programs show the splash, about and help forms.
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Galtarix.AscentCapture.UserInterface;

namespace CaptureHost
{
    public static partial class Program
    {
        [Command("station-versions", "(Station Versions dialog of the administration module)")]
        static int StationVersions(string[] args)
        {
            Type oType = typeof(IStationVersionDlg).Assembly.GetTypes()
                .First(t => t.GetCustomAttribute<ProgIdAttribute>()?.Value == "ACUI.StationVersionDlg");
            IStationVersionDlg oDlg = (IStationVersionDlg)Activator.CreateInstance(oType);
            int nResult = oDlg.ShowStationVersions();
            Console.WriteLine("ShowStationVersions: " + (DialogResult)nResult);
            return 0;
        }

        [Command("splash", "[seconds] (splash form that closes by itself)")]
        static int Splash(string[] args)
        {
            SplashForm oSplash = new SplashForm();
            ISplashForm oControl = oSplash;
            oControl.AutoCloseDelay = (args.Length > 0 ? int.Parse(args[0]) : 3) * 1000;
            oControl.EnableAutoClose = true;
            oSplash.FormClosed += (s, e) => Application.ExitThread();
            oControl.Show();
            Application.Run();
            Console.WriteLine("Splash closed");
            return 0;
        }

        [Command("about", "helpId (about box of a program)")]
        static int About(string[] args)
        {
            using (AboutBoxForm oDlg = new AboutBoxForm(int.Parse(args[0])))
            {
                Console.WriteLine("About: " + oDlg.ShowDialog());
            }
            return 0;
        }
    }
}
