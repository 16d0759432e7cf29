// CaptureHost sub-commands of the unattended XML import (007, 015) and the service-manager stand-in.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Galtarix.Capture.CaptureModule.InteropServices;
using ServiceControlManager;

namespace CaptureHost
{
    public static partial class Program
    {
        /// <summary>
        /// The capture site publishes the batch class; 007's processor, as 015 runs it behind its
        /// licence check, imports the batch descriptions of the polling folder.
        /// </summary>
        [Command("xml-import", "<poll dir> <out dir> <BatchClass>[:<batch field>,...] [<FormType>[:<index field>,...]]... (007a)")]
        static int XmlImport(string[] args)
        {
            if (args.Length < 3) { Console.WriteLine("usage: xml-import <poll dir> <out dir> <BatchClass>[:fields] [<FormType>[:fields]]..."); return 2; }
            Func<string, string[]> fields = spec => spec.Contains(":") ? spec.Substring(spec.IndexOf(':') + 1).Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries) : new string[0];
            Func<string, string> name = spec => spec.Split(':')[0];
            CaptureSite.BatchClasses.Add(new BatchClass(name(args[2]), fields(args[2]), args.Skip(3).ToDictionary(name, fields)));

            string outDir = Directory.CreateDirectory(args[1]).FullName;
            using (var processor = new ACXMLAIS.clsXMLFileProcessor
            {
                PollDirectory = Path.GetFullPath(args[0]), ControlDirectory = Path.Combine(outDir, "Control"),
                SuccessDirectory = Path.Combine(outDir, "Success"), ErrorDirectory = Path.Combine(outDir, "Errors")
            })
            {
                ACXMLAIS.LogTraceListener.LogFileName = Path.Combine(outDir, "ACXMLAI.log");
                processor.DisplayMessage += (string message, ref bool cancel) => Console.WriteLine(message);
                while (processor.DoProcessFiles()) { }
            }
            foreach (Batch batch in CaptureSite.Batches)
            {
                Console.WriteLine("Batch {0} ({1}) {2}, priority {3}, fields {4}", batch.Name, batch.BatchClassName, batch.State, batch.Priority,
                    string.Join(", ", batch.BatchFields.Select(f => f.Key + "=" + f.Value)));
                foreach (Document document in batch.Documents)
                    Console.WriteLine("  Document {0} [{1}]: {2}", document.FormTypeName,
                        string.Join(", ", document.IndexFields.Select(f => f.Key + "=" + f.Value)), Pages(document.Pages));
                Console.WriteLine("  Loose pages: {0}", Pages(batch.LoosePages));
            }
            foreach (string folder in new[] { "Success", "Errors" })
                foreach (string file in Directory.GetFiles(Path.Combine(outDir, folder)))
                    Console.WriteLine("{0}: {1}", folder, Path.GetFileName(file));
            return 0;
        }

        static string Pages(IPages pages)
        {
            return string.Join(", ", pages.Cast<IPage>().Select(p => Path.GetFileName(p.ImportFileName)));
        }

        /// <summary>The services installed in the service-manager stand-in.</summary>
        [Command("services", "(service-manager stand-in: name, start type, status, image path)")]
        static int Services(string[] args)
        {
            foreach (var service in ServiceController.GetServices())
                Console.WriteLine("{0} | {1} | {2} | {3}", service.ServiceName, service.StartType, service.Status, service.ImagePath);
            return 0;
        }

        /// <summary>Starts or stops a service of the service-manager stand-in and waits for it.</summary>
        [Command("service", "start|stop <service name> (service-manager stand-in)")]
        static int Service(string[] args)
        {
            if (args.Length < 2) { Console.WriteLine("usage: service start|stop <service name>"); return 2; }
            using (var service = new ServiceController(args[1]))
            {
                if (args[0] == "start") service.Start(); else service.Stop();
                if (args[0] == "stop") service.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(60));
                Console.WriteLine("{0}: {1}", service.ServiceName, service.Status);
            }
            return 0;
        }
    }
}
