// Stand-in for the reporting service behind Galtarix.Reporting.Integration: what the service would
// receive is appended to an XML journal, <ServerPath>/Logs/Reporting.xml, one element per call.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Microsoft.Win32;

namespace Galtarix.Reporting.Integration
{
    public static class Journal
    {
        static readonly object Sync = new object();

        /// <summary>The journal file of the site that the product's registry key points at.</summary>
        public static string Path
        {
            get
            {
                using (var key = Registry.LocalMachine.OpenSubKey(@"Software\Galtarix Image Products\Ascent Capture\3.0"))
                {
                    var server = key?.GetValue("ServerPath") as string;
                    if (string.IsNullOrEmpty(server))
                        throw new InvalidOperationException("The reporting service has no site: ServerPath is not set.");
                    return System.IO.Path.Combine(server, "Logs", "Reporting.xml");
                }
            }
        }

        /// <summary>Reads the journal back: the root element holding every reported call in order.</summary>
        public static XElement Read()
        {
            var path = Path;
            lock (Sync)
                return File.Exists(path) ? XDocument.Load(path).Root : new XElement("Reporting");
        }

        internal static void Write(IEnumerable<XElement> entries)
        {
            var path = Path;
            lock (Sync)
            {
                Directory.CreateDirectory(System.IO.Path.GetDirectoryName(path));
                var doc = File.Exists(path) ? XDocument.Load(path) : new XDocument(new XElement("Reporting"));
                var time = DateTime.Now.ToString("s");
                foreach (var e in entries)
                {
                    e.SetAttributeValue("Time", time);
                    doc.Root.Add(e);
                }
                doc.Save(path);
            }
        }

        internal static void Write(params XElement[] entries) => Write((IEnumerable<XElement>)entries);

        /// <summary>Attributes from name/value pairs; a null value is left out.</summary>
        internal static IEnumerable<XAttribute> Attributes(params string[] nameValues)
        {
            for (var i = 0; i + 1 < nameValues.Length; i += 2)
                if (nameValues[i + 1] != null)
                    yield return new XAttribute(nameValues[i], nameValues[i + 1]);
        }

        internal static IEnumerable<XElement> Pages(List<string> pageIds) =>
            (pageIds ?? new List<string>()).Select(p => new XElement("Page", Attributes("Id", p)));
    }
}
