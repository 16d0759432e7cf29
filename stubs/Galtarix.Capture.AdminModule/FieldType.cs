// Stand-in for the administration module's .NET automation API: the field type of a capture
// definition, as the script project generator reads it. In memory only.
namespace Galtarix.Capture.AdminModule.InteropServices
{
    public interface IFieldType
    {
        string Name { get; }
    }

    /// <summary>A field type of the administration database.</summary>
    public class FieldType : IFieldType
    {
        public FieldType(string name) { Name = name; }

        public string Name { get; }
    }
}
