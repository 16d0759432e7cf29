// Stand-in for InstSvc, the capture service host's own installer program that the service
// installers start as "<ExePath>/InstSvc /k <service key> [/s] [/n] [/d]". It writes its
// command line to <LocalPath>/InstSvc.log and to the console, so a run shows what it was asked to do.
using System;
using System.IO;
using Microsoft.Win32;

static class Program
{
    static int Main(string[] args)
    {
        string line = "InstSvc " + string.Join(" ", args);
        Console.WriteLine(line);
        using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Galtarix Image Products\Ascent Capture\3.0"))
        {
            string localPath = key == null ? null : key.GetValue("LocalPath") as string;
            if (!string.IsNullOrEmpty(localPath))
                File.AppendAllText(Path.Combine(localPath, "InstSvc.log"), line + Environment.NewLine);
        }
        return 0;
    }
}
