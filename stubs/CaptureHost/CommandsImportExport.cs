// Host side of parts 024 and 029 (import and export of batch classes): the administration
// module creates 029's Work by its ProgId (the type name), hands it the admin database and the
// folders, selects batch classes and runs the transfer, with or without the progress window.
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Galtarix.AscentCapture.ImportExport;
using Galtarix.AscentCapture.ImportExportCom;
using Galtarix.IKdoLib;

namespace CaptureHost
{
    public static partial class Program
    {
        static IWork NewImportExport(string[] args, out KdoDatabase database)
        {
            IWork work = (IWork)Activator.CreateInstance(Type.GetType("Galtarix.AscentCapture.ImportExportCom.Work, Galtarix.AscentCapture.ImportExportCom", true));
            database = new KdoDatabaseClass();
            database.Open();
            work.SetDatabase(database);
            work.ShowProgressDialog = Array.IndexOf(args, "--progress") >= 0;
            if (work.ShowProgressDialog) PressOkWhenDone();
            return work;
        }

        /// <summary>
        /// The user at the progress window: once a step is over (its button reads Ok), prints the
        /// window's messages and presses Ok, which hides the window.
        /// </summary>
        static void PressOkWhenDone()
        {
            var timer = new Timer { Interval = 500 };
            timer.Tick += (s, e) =>
            {
                foreach (Form form in Application.OpenForms)
                    if (form is frmMain dialog && dialog.Visible && dialog.btnCancel.Text == "&Ok")
                    {
                        Console.Write(dialog.txtMsg.Text);
                        dialog.ClearScreen();
                        dialog.btnCancel.PerformClick();
                        return;
                    }
            };
            timer.Start();
        }

        static string NewFolder()
        {
            string folder = Path.Combine(Path.GetTempPath(), "impexp-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }

        [Command("impexp-export", "<package.cab> [--progress] class... (024a: export batch classes to a package)")]
        static int ImpExpExport(string[] args)
        {
            IWork work = NewImportExport(args, out KdoDatabase database);
            work.Title = "Export";
            work.SourceDirectory = work.ServerPath;
            work.DestinationDirectory = NewFolder();
            work.CreateDestinationDirectory();
            work.ImportExportBatchClassData = true;
            for (int i = 1; i < args.Length; i++)
                if (args[i] != "--progress") work.Add(args[i]);
            work.Transfer(Path.GetFullPath(args[0]));
            Console.WriteLine("exported " + work.Count + " batch classes to " + args[0]);
            work.Dispose();
            database.Close();
            return 0;
        }

        [Command("impexp-list", "<package.cab> (024b, c: unpack a package, tell its kind, list its batch classes)")]
        static int ImpExpList(string[] args)
        {
            IWork work = NewImportExport(args, out KdoDatabase database);
            work.SourceDirectory = NewFolder();
            work.Unpack(Path.GetFullPath(args[0]));
            Console.WriteLine(string.IsNullOrEmpty(work.SourceFile) ? "XML package" : "old admin database " + work.SourceFile);
            work.PopFromSrc();
            for (int i = 0; i < work.Count; i++)
                Console.WriteLine("  " + work[i]);
            work.Dispose();
            database.Close();
            return 0;
        }

        [Command("impexp-import", "<package.cab> CreateNewIfNotExist|DuplicateIfExist|UpdateIfExist [--progress] [class...] (024d, e, g: import batch classes)")]
        static int ImpExpImport(string[] args)
        {
            IWork work = NewImportExport(args, out KdoDatabase database);
            work.Title = "Import";
            work.SourceDirectory = NewFolder();
            work.DestinationDirectory = work.ServerPath;
            work.Unpack(Path.GetFullPath(args[0]));
            work.PopFromSrc();
            string[] classes = args.Skip(2).Where(a => a != "--progress").ToArray();
            if (classes.Length > 0)
            {
                work.RemoveAll();
                foreach (string name in classes) work.Add(name);
            }
            work.TransferMode = (TransferMode)Enum.Parse(typeof(TransferMode), args[1]);
            work.ImportExportBatchClassData = true;
            work.ImportExportUserProfile = true;
            work.ImportExportKCNSProfile = true;
            work.Transfer(null);
            for (int i = 0; i < work.Count; i++)
                Console.WriteLine("  " + work[i] + " -> batch class ID " + work.GetNewBatchDefIDFromOldName(work[i]));
            work.Dispose();
            database.Close();
            return 0;
        }

        [Command("impexp-export-published", "<published batch class ID> <folder> (024f: export a batch's published class to <folder>/<ID>.xml)")]
        static int ImpExpExportPublished(string[] args)
        {
            IWork work = NewImportExport(args, out KdoDatabase database);
            work.SourceDirectory = work.ServerPath;
            work.DestinationDirectory = args[1];
            work.DestFile = Path.Combine(Path.GetFullPath(args[1]), args[0] + ".xml");
            work.XmlExportBatchClass(0, int.Parse(args[0]));
            Console.WriteLine(File.ReadAllText(work.DestFile));
            work.Dispose();
            database.Close();
            return 0;
        }
    }
}
