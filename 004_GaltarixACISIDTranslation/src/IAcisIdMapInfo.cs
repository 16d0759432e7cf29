using System.Runtime.InteropServices;

namespace Galtarix.ACIS.IDTranslation
{
    /// <summary>
    /// Interface for IAcisMapInfo. Provides public properties for an ACIS Map Info Object
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    [Guid("E1AC8941-F15A-47cf-A134-2D1CECDC64E3")]
    public interface IAcisIdMapInfo
    {
        /// <summary>
        /// Gets or sets the batch definition GUID
        /// </summary>
        string BatchDefGUID { get; set; }

        /// <summary>
        /// Gets or sets the table name
        /// </summary>
        string TableName { get; set; }

        /// <summary>
        /// Gets or sets the column name
        /// </summary>
        string ColumnName { get; set; }

        /// <summary>
        /// Gets or sets the original id
        /// </summary>
        int OriginalID { get; set; }

        /// <summary>
        /// Gets or sets the new id.
        /// </summary>
        int NewID { get; set; }
    }
}
