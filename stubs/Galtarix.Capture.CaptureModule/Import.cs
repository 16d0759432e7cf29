// Stand-in for the capture module's .NET automation API as an import program uses it: the login,
// the runtime session that creates batches of the site's published batch classes, and a batch's
// documents, loose pages and index fields; ImportFile adds image files as loose pages. In memory:
// CaptureSite holds the published batch classes (the host defines them) and the batches created.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace Galtarix.Capture.CaptureModule.InteropServices
{
    /// <summary>A published batch class: its batch fields and form types with their index fields.</summary>
    public class BatchClass
    {
        public BatchClass(string name, string[] batchFields, Dictionary<string, string[]> formTypes)
        {
            Name = name; BatchFields = batchFields; FormTypes = formTypes;
        }

        public string Name { get; }
        public string[] BatchFields { get; }
        /// <summary>Form type name and the index field names of its document class.</summary>
        public Dictionary<string, string[]> FormTypes { get; }
    }

    /// <summary>The capture site: its published batch classes and its batches.</summary>
    public static class CaptureSite
    {
        public static List<BatchClass> BatchClasses { get; } = new List<BatchClass>();
        public static List<Batch> Batches { get; } = new List<Batch>();
    }

    /// <summary>Logs in to the capture site.</summary>
    public class ImportLogin
    {
        /// <summary>User profiles are off on this site: every user may log in.</summary>
        public RuntimeSession Login(string userName, string password)
        {
            return new RuntimeSession(string.IsNullOrEmpty(userName) ? Environment.UserName : userName);
        }
    }

    /// <summary>A logged-in user's session.</summary>
    public class RuntimeSession
    {
        internal RuntimeSession(string userName) { UserName = userName; }

        public string UserName { get; }

        public BatchClass FindBatchClass(string name)
        {
            return CaptureSite.BatchClasses.FirstOrDefault(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>Creates an open batch of a published batch class; an empty name takes the date and time.</summary>
        public IBatch CreateBatch(string batchClassName, string name, string description, int priority)
        {
            BatchClass batchClass = FindBatchClass(batchClassName);
            if (batchClass == null) throw new ArgumentException("No published batch class " + batchClassName + ".");
            if (string.IsNullOrEmpty(name)) name = DateTime.Now.ToString("M/d/yyyy h:mm:ss tt");
            if (CaptureSite.Batches.Any(b => b.Name == name)) throw new ArgumentException("A batch " + name + " exists already.");
            Batch batch = new Batch(name) { BatchClass = batchClass, Description = description ?? string.Empty, Priority = priority, CreatedBy = UserName };
            CaptureSite.Batches.Add(batch);
            return batch;
        }
    }

    public partial interface IBatch
    {
        string BatchClassName { get; }
        string Description { get; }
        int Priority { get; }
        bool AutomaticSeparationAndFormID { get; set; }
        bool SingleDocProcessing { get; set; }
        int LoosePageCount { get; }
        int DocumentCount { get; }
        IPages LoosePages { get; }
        IDocuments Documents { get; }
        void SetBatchField(string name, string value);
        IDocument CreateDocument(string formTypeName);
        IPages ImportFile(string fileNames);
        void MovePage(IPage page, IDocument document);
        void DeletePage(IPage page);
        void DeleteDocument(IDocument document);
        /// <summary>Closes the batch, ready for the next module.</summary>
        void Close();
        /// <summary>Deletes the batch from the site.</summary>
        void Delete();
    }

    public partial interface IDocument
    {
        string FormTypeName { get; }
        int PageCount { get; }
        IPages Pages { get; }
        void SetIndexField(string name, string value);
    }

    public interface IPage
    {
        string ImportFileName { get; }
        int ImportOrderNumber { get; }
        string OriginalFileName { get; set; }
    }

    /// <summary>Pages, numbered from 1.</summary>
    public interface IPages : IEnumerable
    {
        int Count { get; }
        IPage this[int index] { get; }
    }

    /// <summary>Documents, numbered from 1.</summary>
    public interface IDocuments : IEnumerable
    {
        int Count { get; }
        IDocument this[int index] { get; }
    }

    public class Page : IPage
    {
        internal Page(string importFileName, int importOrderNumber)
        {
            ImportFileName = importFileName; ImportOrderNumber = importOrderNumber;
        }

        public string ImportFileName { get; }
        public int ImportOrderNumber { get; }
        public string OriginalFileName { get; set; } = string.Empty;
    }

    public class Pages : List<Page>, IPages
    {
        IPage IPages.this[int index] => this[index - 1];
    }

    public class Documents : List<Document>, IDocuments
    {
        IDocument IDocuments.this[int index] => this[index - 1];
    }

    public partial class Batch : IBatch
    {
        private readonly Pages m_oLoosePages = new Pages();
        private readonly Documents m_oDocuments = new Documents();

        public BatchClass BatchClass { get; internal set; }
        public string BatchClassName => BatchClass?.Name ?? string.Empty;
        public string Description { get; internal set; } = string.Empty;
        public int Priority { get; internal set; } = 5;
        public string CreatedBy { get; internal set; } = string.Empty;
        /// <summary>Open, Ready (closed) or Deleted.</summary>
        public string State { get; private set; } = "Open";
        public Dictionary<string, string> BatchFields { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public bool AutomaticSeparationAndFormID { get; set; }
        public bool SingleDocProcessing { get; set; }
        public int LoosePageCount => m_oLoosePages.Count;
        public int DocumentCount => m_oDocuments.Count;
        public IPages LoosePages => m_oLoosePages;
        public IDocuments Documents => m_oDocuments;

        public void SetBatchField(string name, string value)
        {
            if (BatchClass != null && !BatchClass.BatchFields.Contains(name, StringComparer.OrdinalIgnoreCase))
                throw new ArgumentException("The batch class " + BatchClassName + " has no batch field " + name + ".");
            BatchFields[name] = value;
        }

        public IDocument CreateDocument(string formTypeName)
        {
            if (BatchClass != null && !BatchClass.FormTypes.ContainsKey(formTypeName))
                throw new ArgumentException("The batch class " + BatchClassName + " has no form type " + formTypeName + ".");
            Document document = new Document { FormTypeName = formTypeName, Batch = this };
            m_oDocuments.Add(document);
            return document;
        }

        /// <summary>
        /// Imports the quoted file names ("a.tif""b.tif") as loose pages, one a frame of each image;
        /// each page's ImportOrderNumber is its file's place in the list, from 1.
        /// </summary>
        public IPages ImportFile(string fileNames)
        {
            Pages imported = new Pages();
            int order = 0;
            foreach (Match file in Regex.Matches(fileNames, "\"([^\"]+)\""))
            {
                string name = file.Groups[1].Value;
                if (!File.Exists(name)) throw new FileNotFoundException("The image file " + name + " cannot be found.", name);
                order++;
                for (int frame = 0; frame < FrameCount(name); frame++)
                {
                    imported.Add(new Page(name, order));
                }
            }
            m_oLoosePages.AddRange(imported);
            return imported;
        }

        public void MovePage(IPage page, IDocument document)
        {
            Remove(page);
            ((Document)document).PageList.Add((Page)page);
        }

        public void DeletePage(IPage page)
        {
            Remove(page);
        }

        public void DeleteDocument(IDocument document)
        {
            m_oDocuments.Remove((Document)document);
        }

        public void Close()
        {
            State = "Ready";
        }

        public void Delete()
        {
            State = "Deleted";
            CaptureSite.Batches.Remove(this);
        }

        private void Remove(IPage page)
        {
            if (!m_oLoosePages.Remove((Page)page))
            {
                foreach (Document document in m_oDocuments) document.PageList.Remove((Page)page);
            }
        }

        private static int FrameCount(string fileName)
        {
            try
            {
                using (Stream stream = File.OpenRead(fileName))
                using (Image image = Image.FromStream(stream))
                {
                    return image.GetFrameCount(FrameDimension.Page);
                }
            }
            catch (Exception)
            {
                return 1;
            }
        }
    }

    public partial class Document : IDocument
    {
        internal Pages PageList { get; } = new Pages();

        public Batch Batch { get; internal set; }
        public string FormTypeName { get; internal set; } = string.Empty;
        public Dictionary<string, string> IndexFields { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public int PageCount => PageList.Count;
        public IPages Pages => PageList;

        public void SetIndexField(string name, string value)
        {
            string[] fields;
            if (Batch?.BatchClass != null && Batch.BatchClass.FormTypes.TryGetValue(FormTypeName, out fields)
                && !fields.Contains(name, StringComparer.OrdinalIgnoreCase))
                throw new ArgumentException("The form type " + FormTypeName + " has no index field " + name + ".");
            IndexFields[name] = value;
        }
    }
}
