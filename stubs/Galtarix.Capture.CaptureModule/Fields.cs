// Stand-in for the capture module's .NET automation API: the index and batch fields that the
// runtime host (validation, verification, recognition) hands to scripts. In memory only.
namespace Galtarix.Capture.CaptureModule.InteropServices
{
    /// <summary>An index field of a document or folder.</summary>
    public interface IIndexField
    {
        string Value { get; set; }
        int SqlType { get; }
        int NumericPrecision { get; }
        int NumericScale { get; }
        int Length { get; }
    }

    /// <summary>A batch field.</summary>
    public interface IBatchField
    {
        string Value { get; set; }
        int SqlType { get; }
        int NumericPrecision { get; }
        int NumericScale { get; }
        int Length { get; }
    }

    /// <summary>The host's index field: a named value with its column's SQL type code, precision, scale and length.</summary>
    public class IndexField : IIndexField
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

    /// <summary>The host's batch field, the same shape as an index field.</summary>
    public class BatchField : IBatchField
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
}
