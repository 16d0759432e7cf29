// Stand-in for the capture module's .NET automation API: the batch, document and folder objects
// that the runtime host hands to scripts. In memory only; members are added as callers need them.
namespace Galtarix.Capture.CaptureModule.InteropServices
{
    public partial interface IBatch
    {
        string Name { get; }
    }

    public partial interface IDocument
    {
    }

    public interface IFolder
    {
    }

    /// <summary>An open batch.</summary>
    public partial class Batch : IBatch
    {
        public Batch(string name) { Name = name; }

        public string Name { get; }
    }

    /// <summary>A document of a batch.</summary>
    public partial class Document : IDocument
    {
    }

    /// <summary>A folder of a batch.</summary>
    public class Folder : IFolder
    {
    }
}
