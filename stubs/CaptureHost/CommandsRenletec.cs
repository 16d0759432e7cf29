// Host sub-commands for parts 001 (ACConfiguration), 010 (Installation) and 026 (MacroInfo):
// each creates the part's class as the host would, calls it and prints what came back.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Galtarix.ACConfiguration;
using Galtarix.IDorvolinVariables;
using Galtarix.Installation;

namespace CaptureHost
{
    public static partial class Program
    {
        // Key handed to ACConfigUtil by its callers (009, 013).
        const string cm_strConfigUtilInit = "SECRET_INIT_PLACEHOLDER";

        [Command("acconfig-read", "[serverPath]  print <ServerPath>/Config/ACConfig.xml")]
        static int AcConfigRead(string[] args)
        {
            IACConfig oConfig = new ACConfig();
            oConfig.Initialize(args.Length > 0 ? args[0] : "", "");
            Console.WriteLine(oConfig.Read());
            Console.WriteLine("changed: " + oConfig.IsChanged());
            return 0;
        }

        [Command("acconfig-write", "<xmlFile> [serverPath]  write the file's XML as ACConfig.xml")]
        static int AcConfigWrite(string[] args)
        {
            IACConfig oConfig = new ACConfig();
            oConfig.Initialize(args.Length > 1 ? args[1] : "", "");
            oConfig.PreWrite();
            oConfig.Write(File.ReadAllText(args[0]));
            Console.WriteLine("written: " + oConfig.FileDateTime().ToString("s"));
            Console.WriteLine("changed: " + oConfig.IsChanged());
            return 0;
        }

        [Command("acconfig-encrypt", "<text>  encrypt with ACConfigUtil")]
        static int AcConfigEncrypt(string[] args)
        {
            IACConfigUtil oUtil = new ACConfigUtil();
            Console.WriteLine(oUtil.ACUtil(1, cm_strConfigUtilInit, args[0]));
            return 0;
        }

        [Command("acconfig-decrypt", "<text>  decrypt with ACConfigUtil")]
        static int AcConfigDecrypt(string[] args)
        {
            IACConfigUtil oUtil = new ACConfigUtil();
            Console.WriteLine(oUtil.ACUtil(0, cm_strConfigUtilInit, args[0]));
            return 0;
        }

        [Command("launch", "[--progress] <program> [arguments]  run a program through AppLauncher")]
        static int Launch(string[] args)
        {
            bool bProgress = args.Length > 0 && args[0] == "--progress";
            int nFirst = bProgress ? 1 : 0;
            string strArgs = string.Join(" ", args.Skip(nFirst + 1).Select(a => a.Contains(" ") ? "\"" + a + "\"" : a));
            using (AppLauncher oLauncher = new AppLauncher())
            {
                oLauncher.Message = "Running " + args[nFirst];
                int nExitCode = oLauncher.Execute(args[nFirst], strArgs, true, bProgress, ProcessWindowStyle.Normal);
                Console.WriteLine("exit code: " + nExitCode);
            }
            return 0;
        }

        [Command("macros", "list the macro catalogue")]
        static int Macros(string[] args)
        {
            IMacroInfo oInfo = new Galtarix.MacroInfo.MacroInfo();
            foreach (IMacroEntry oEntry in oInfo.EntryCollection.Values)
                Console.WriteLine("{0}\t{1}\t{2}\t{3}", oEntry.Id, oEntry.DisplayName, oEntry.Flags, oEntry.SqlType);
            Console.WriteLine("language: " + oInfo.LocalizationID + (oInfo.IsUniversalLanguage ? " (universal)" : ""));
            return 0;
        }

        [Command("macro-translate", "--universal|--local <text>  translate the macros in a text")]
        static int MacroTranslate(string[] args)
        {
            IMacroInfo oInfo = new Galtarix.MacroInfo.MacroInfo();
            string strText = args[1];
            bool bFound = args[0] == "--local" ? oInfo.TranslateToLocal(ref strText) : oInfo.TranslateToUniversal(ref strText);
            Console.WriteLine(strText);
            return bFound ? 0 : 1;
        }
    }
}
