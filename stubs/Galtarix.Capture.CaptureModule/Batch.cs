// Stand-in for the capture module's .NET automation API: the batch, document and folder objects
// that the runtime host hands to scripts. In memory only; members are added as callers need them.
using System.Collections.Generic;

namespace Galtarix.Capture.CaptureModule.InteropServices
{
    public interface IBatch
    {
        string Name { get; }
    }

    public interface IDocument
    {
    }

    public interface IFolder
    {
    }

    /// <summary>An open batch.</summary>
    public class Batch : IBatch
    {
        public Batch(string name) { Name = name; }

        public string Name { get; }
    }

    /// <summary>A document of a batch with its index fields.</summary>
    public class Document : IDocument
    {
        public List<IndexField> IndexFieldList { get; } = new List<IndexField>();
    }

    /// <summary>A folder of a batch with its index fields.</summary>
    public class Folder : IFolder
    {
        public List<IndexField> IndexFieldList { get; } = new List<IndexField>();
    }
}
