// Host side of part 011 (batch filter): a host window embeds BatchFilterControl, hands it the
// status, queue, batch field and batch class lists and the stored criteria, answers its events
// and keeps the user's stored filter profiles; the upgrade wizard converts the previous
// version's batch class filters with BatchFilterUpgrade.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using Galtarix.BatchFilter;

namespace CaptureHost
{
    /// <summary>The host window around the control: prints each event and answers it as the host does.</summary>
    public class BatchFilterHost
    {
        public static readonly int[] StatusKeys = { 1, 2, 4, 8 };
        public static readonly string[] StatusNames = { "Ready", "In Progress", "Suspended", "Error" };
        public static readonly int[] QueueKeys = { 1, 2, 3, 4 };
        public static readonly string[] QueueNames = { "Scan", "Recognition Server", "Validation", "Export" };

        public readonly Form Window = new Form { Text = "Batch Filter", Width = 660, Height = 340 };
        public readonly BatchFilterControl Control = new BatchFilterControl();
        public readonly IBatchFilterControl Face;
        public string Criteria = "";
        public string CurrentProfile = "";
        readonly Dictionary<string, string[]> m_oFieldValues = new Dictionary<string, string[]>();
        readonly string m_strStore, m_strUser;
        readonly List<KeyValuePair<string, string>> m_oProfiles = new List<KeyValuePair<string, string>>();

        /// <param name="fields">batch fields as Name or Name=value|value</param>
        /// <param name="store">the file holding the user's profiles; null when profiles are off</param>
        public BatchFilterHost(string xml, string[] classes, string[] fields, string store, string user)
        {
            Face = Control;
            m_strStore = store;
            m_strUser = user;
            foreach (var f in fields)
            {
                var parts = f.Split('=');
                m_oFieldValues[parts[0]] = parts.Length > 1 ? parts[1].Split('|') : new string[0];
            }
            Control.Dock = DockStyle.Fill;
            Window.Controls.Add(Control);
            Window.Show();

            Control.ApplyButtonClicked += () => { Print("ApplyButtonClicked"); Criteria = Face.GetFilterCriteriaXML(); };
            Control.OKButtonClicked += () => { Print("OKButtonClicked"); Criteria = Face.GetFilterCriteriaXML(); Window.Close(); };
            Control.CancelButtonClicked += () => { Print("CancelButtonClicked"); Window.Close(); };
            Control.HelpButtonClicked += id => Print("HelpButtonClicked " + id);
            Control.FilterChanged += () => Print("FilterChanged");
            Control.GetBatchFieldValues += name =>
            {
                Print("GetBatchFieldValues " + name);
                Face.SetBatchFieldValues(m_oFieldValues.TryGetValue(name, out var values) ? values : new string[0]);
            };
            Control.SaveFilterProfile += SaveProfile;
            Control.GetFilterProfile += name => { Print("GetFilterProfile " + name); Face.Initialize(Find(name), true, true); };
            Control.DeleteFilterProfile += DeleteProfile;
            Control.SetCurrentFilterID += name => { Print("SetCurrentFilterID " + name); CurrentProfile = name; };
            Control.ClearCurrentFilterProfile += () => { Print("ClearCurrentFilterProfile"); CurrentProfile = ""; };

            Face.SetFisrtLoading(true);
            Face.SetEnableBatchFilterProfiles(store != null);
            Face.SetStatusItems(StatusKeys, StatusNames);
            Face.SetQueueItems(QueueKeys, QueueNames);
            Face.SetBatchFieldNameItems(m_oFieldValues.Keys.ToArray());
            Face.SetBatchClassNameItems(classes);
            // The list is handed over also when profiles are off: until it is, Apply stays off.
            if (store != null)
                LoadStore();
            Face.SetBatchFilterColl(m_oProfiles.Select(p => p.Key).ToArray());
            Face.Initialize(xml, true, true);
            if (Face.GetErrorLoadingCriteria())
                Print("ErrorLoadingCriteria");
            Face.SetFisrtLoading(false);
        }

        static void Print(string line) => Console.WriteLine(line);

        string Find(string name) => m_oProfiles.FirstOrDefault(p => p.Key == name).Value ?? "";

        void SaveProfile(string name)
        {
            Print("SaveFilterProfile " + name);
            if (name == "")
                return;
            m_oProfiles.RemoveAll(p => p.Key == name);
            m_oProfiles.Add(new KeyValuePair<string, string>(name, Face.GetFilterCriteriaXML()));
            WriteStore();
            CurrentProfile = name;
            Face.SetBatchFilterColl(m_oProfiles.Select(p => p.Key).ToArray());
            Face.SetCurrentFilterProfile(m_strUser, name);
        }

        void DeleteProfile(string name)
        {
            Print("DeleteFilterProfile " + name);
            m_oProfiles.RemoveAll(p => p.Key == name);
            WriteStore();
            Face.SetBatchFilterColl(m_oProfiles.Select(p => p.Key).ToArray());
            // A deleted current profile is passed on once, so the control drops its criteria.
            Face.SetCurrentFilterProfile(m_strUser, CurrentProfile);
            if (CurrentProfile == name)
                CurrentProfile = "";
        }

        void LoadStore()
        {
            if (!File.Exists(m_strStore))
                return;
            var doc = new XmlDocument();
            doc.Load(m_strStore);
            foreach (XmlElement e in doc.DocumentElement.ChildNodes.OfType<XmlElement>())
                m_oProfiles.Add(new KeyValuePair<string, string>(e.GetAttribute("Name"), e.InnerText));
        }

        void WriteStore()
        {
            var doc = new XmlDocument();
            doc.AppendChild(doc.CreateElement("BatchFilterProfiles"));
            foreach (var p in m_oProfiles)
            {
                var e = doc.CreateElement("Profile");
                e.SetAttribute("Name", p.Key);
                e.InnerText = p.Value;
                doc.DocumentElement.AppendChild(e);
            }
            doc.Save(m_strStore);
        }
    }

    public static partial class Program
    {
        static int RunBatchFilter(string[] args, string store, string user)
        {
            string Option(string name, string fallback)
            {
                int i = Array.IndexOf(args, name);
                return i >= 0 && i + 1 < args.Length ? args[i + 1] : fallback;
            }
            string xmlFile = Option("--xml", null);
            var host = new BatchFilterHost(xmlFile == null ? "" : File.ReadAllText(xmlFile),
                Option("--classes", "Invoices,Orders").Split(','), Option("--fields", "Region=North|South,Amount").Split(','), store, user);
            int seconds = int.Parse(Option("--seconds", "0"));
            if (seconds > 0)
            {
                var timer = new Timer { Interval = seconds * 1000 };
                timer.Tick += (s, e) => host.Window.Close();
                timer.Start();
            }
            string shown = "", state = "";
            host.Window.FormClosing += (s, e) =>
            {
                shown = host.Face.GetFilterCriteriaXML();
                state = "FilteringEnabled: " + host.Face.GetFilteringEnabled() + ", OnBatchFields: " + host.Face.GetFilteringOnBatchFields();
            };
            host.Window.FormClosed += (s, e) => Application.ExitThread();
            Application.Run();
            Console.WriteLine("Accepted criteria: " + host.Criteria);
            Console.WriteLine("Criteria shown at close: " + shown);
            Console.WriteLine(state);
            if (store != null)
                Console.WriteLine("CurrentProfile: " + host.CurrentProfile);
            return 0;
        }

        [Command("batchfilter-edit", "[--xml criteria.xml] [--classes A,B] [--fields Name=v|v,Name] [--seconds N] (011a: batch filter control in a host window)")]
        static int BatchFilterEdit(string[] args) => RunBatchFilter(args, null, null);

        [Command("batchfilter-profiles", "<store.xml> <user> [batchfilter-edit options] (011b: with the user's stored filter profiles)")]
        static int BatchFilterProfiles(string[] args) => RunBatchFilter(args.Skip(2).ToArray(), args[0], args[1]);

        [Command("batchfilter-upgrade", "<user>:<batch class>:<process id> ... (011c: previous version's batch class filters to filter XML)")]
        static int BatchFilterUpgradeRows(string[] args)
        {
            var rows = args.Select(a => a.Split(':')).Select(p => new BatchClassFilterRow(p[0], p[1], int.Parse(p[2]))).ToList();
            foreach (BatchFilterRow row in new BatchFilterUpgrade().GetBatchFilters(rows))
                Console.WriteLine(row.UserID + " " + row.ProcessID + ": " + row.FilterXmlString);
            return 0;
        }
    }
}
