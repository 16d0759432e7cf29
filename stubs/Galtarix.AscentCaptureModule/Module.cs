// Stand-in for the capture module's older object model wrappers: the batch, document, folder and
// field objects that the runtime host hands to scripts of the older scripting set. In memory only.
namespace Galtarix.AscentCaptureModule
{
    /// <summary>An index field: a named value with its column's SQL type code, precision, scale and length.</summary>
    public class IndexField
    {
        public IndexField(string name, int sqlType, string value, int precision = 0, int scale = 0, int length = 0)
        {
            Name = name; SqlType = sqlType; Value = value; NumericPrecision = precision; NumericScale = scale; Length = length;
        }

        public string Name { get; }
        public string Value { get; set; }
        public int SqlType { get; }
        public int NumericPrecision { get; }
        public int NumericScale { get; }
        public int Length { get; }
    }

    /// <summary>A batch field, the same shape as an index field.</summary>
    public class BatchField
    {
        public BatchField(string name, int sqlType, string value, int precision = 0, int scale = 0, int length = 0)
        {
            Name = name; SqlType = sqlType; Value = value; NumericPrecision = precision; NumericScale = scale; Length = length;
        }

        public string Name { get; }
        public string Value { get; set; }
        public int SqlType { get; }
        public int NumericPrecision { get; }
        public int NumericScale { get; }
        public int Length { get; }
    }

    public class Batch
    {
        public Batch(string name) { Name = name; }

        public string Name { get; }
    }

    public class Document
    {
    }

    public class Folder
    {
    }
}
