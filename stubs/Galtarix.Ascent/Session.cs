// Stand-in for the capture runtime's older API (the session a module logs in to and the batches,
// documents and pages it hands out). The session's batches are the file <ServerPath>/Ascent/Batches.xml:
// Batch (Id, Name, BatchClass, State Ready|InProgress|Complete|Error) with Document (DocumentClass,
// FormType, Converted) and Page (Image, relative to the file). Opening a batch marks it InProgress;
// closing it writes its new state back.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Microsoft.Win32;

namespace Galtarix.Ascent
{
    public enum BatchState { Ready, InProgress, Complete, Error }

    public interface IBatchClass { string Name { get; } }

    public interface IDocumentClass { string Name { get; } }

    public interface IFormType { string Name { get; } }

    public interface IBatch
    {
        string Name { get; }
        BatchClass BatchClass { get; }
        int TotalDocumentPageCount { get; }
        int DocumentCount { get; }
    }

    public interface IKCDocument
    {
        int Index { get; }
        DocumentClass DocumentClass { get; }
        FormType FormType { get; }
        int PageCount { get; }
    }

    public interface IPage { int DocumentIndex { get; } }

    public class BatchClass : IBatchClass
    {
        internal BatchClass(string name) { Name = name; }
        public string Name { get; }
    }

    public class DocumentClass : IDocumentClass
    {
        internal DocumentClass(string name) { Name = name; }
        public string Name { get; }
    }

    public class FormType : IFormType
    {
        internal FormType(string name) { Name = name; }
        public string Name { get; }
    }

    /// <summary>A module's login to the capture site.</summary>
    public class Session
    {
        private string m_strFile;
        private XDocument m_oBatches;
        private readonly List<Batch> m_oOpen = new List<Batch>();

        public string ModuleName { get; private set; }

        /// <summary>Logs the module in to the site that the product's registry key points at.</summary>
        public void Login(string moduleName)
        {
            using (var key = Registry.LocalMachine.OpenSubKey(@"Software\Galtarix Image Products\Ascent Capture\3.0"))
            {
                var server = key?.GetValue("ServerPath") as string;
                if (string.IsNullOrEmpty(server))
                    throw new InvalidOperationException("The capture site is not set up: ServerPath is not set.");
                m_strFile = Path.Combine(server, "Ascent", "Batches.xml");
            }
            m_oBatches = File.Exists(m_strFile) ? XDocument.Load(m_strFile) : new XDocument(new XElement("Batches"));
            ModuleName = moduleName;
        }

        /// <summary>Puts the batches still open back in the queue.</summary>
        public void Logout()
        {
            foreach (var batch in m_oOpen.ToList()) batch.Close(BatchState.Ready);
        }

        /// <summary>Opens the first batch that waits in the queue, or returns null.</summary>
        public Batch OpenNextBatch()
        {
            return Open(m_oBatches.Root.Elements("Batch").FirstOrDefault(IsReady));
        }

        /// <summary>Opens the batch of this id if it waits in the queue, else returns null.</summary>
        public Batch OpenBatch(int id)
        {
            return Open(m_oBatches.Root.Elements("Batch").FirstOrDefault(b => (int)b.Attribute("Id") == id && IsReady(b)));
        }

        private static bool IsReady(XElement batch)
        {
            return ((string)batch.Attribute("State") ?? "Ready") == "Ready";
        }

        private Batch Open(XElement element)
        {
            if (element == null) return null;
            element.SetAttributeValue("State", BatchState.InProgress);
            Save();
            var batch = new Batch(this, element, Path.GetDirectoryName(m_strFile));
            m_oOpen.Add(batch);
            return batch;
        }

        internal void Closed(Batch batch)
        {
            m_oOpen.Remove(batch);
            Save();
        }

        internal void Save()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(m_strFile));
            m_oBatches.Save(m_strFile);
        }
    }

    public class Batch : IBatch
    {
        private readonly Session m_oSession;
        private readonly XElement m_oElement;

        internal Batch(Session session, XElement element, string folder)
        {
            m_oSession = session;
            m_oElement = element;
            BatchClass = new BatchClass((string)element.Attribute("BatchClass") ?? string.Empty);
            Documents = element.Elements("Document").Select((d, i) => new KCDocument(this, d, i + 1, folder)).ToList();
        }

        public int Id => (int)m_oElement.Attribute("Id");
        public string Name => (string)m_oElement.Attribute("Name") ?? string.Empty;
        public BatchClass BatchClass { get; }
        public List<KCDocument> Documents { get; }
        public int DocumentCount => Documents.Count;
        public int TotalDocumentPageCount => Documents.Sum(d => d.PageCount);

        /// <summary>Closes the batch to the given state.</summary>
        public void Close(BatchState state)
        {
            m_oElement.SetAttributeValue("State", state);
            m_oSession.Closed(this);
        }

        internal void Save() { m_oSession.Save(); }
    }

    public class KCDocument : IKCDocument
    {
        private readonly Batch m_oBatch;
        private readonly XElement m_oElement;

        internal KCDocument(Batch batch, XElement element, int index, string folder)
        {
            m_oBatch = batch;
            m_oElement = element;
            Index = index;
            DocumentClass = new DocumentClass((string)element.Attribute("DocumentClass") ?? string.Empty);
            FormType = new FormType((string)element.Attribute("FormType") ?? string.Empty);
            Pages = element.Elements("Page").Select((p, i) => new Page(Path.Combine(folder, (string)p.Attribute("Image")), i + 1)).ToList();
        }

        public int Index { get; }
        public DocumentClass DocumentClass { get; }
        public FormType FormType { get; }
        public List<Page> Pages { get; }
        public int PageCount => Pages.Count;

        /// <summary>Whether the document's full text is made; kept with the batch.</summary>
        public bool Converted
        {
            get { return (bool?)m_oElement.Attribute("Converted") ?? false; }
            set { m_oElement.SetAttributeValue("Converted", value); m_oBatch.Save(); }
        }
    }

    public class Page : IPage
    {
        internal Page(string imageFile, int documentIndex) { ImageFile = imageFile; DocumentIndex = documentIndex; }

        public string ImageFile { get; }
        public int DocumentIndex { get; }

        /// <summary>The page's full text file: the image's name with .txt.</summary>
        public string TextFile => Path.ChangeExtension(ImageFile, ".txt");
    }
}
