namespace Galtarix.Capture.SDK.Data
{
    /// <summary>
    /// An element of the setup or runtime data tree: named attributes and named child elements.
    /// </summary>
    public interface IACDataElement
    {
        /// <summary>
        /// The element's name
        /// </summary>
        string ElementName { get; }

        /// <summary>
        /// Controls the value of the named attribute (a zero length string if it has none)
        /// </summary>
        [System.Runtime.CompilerServices.IndexerName("AttributeValue")]
        string this[string strAttributeName] { get; set; }

        /// <summary>
        /// Returns the first child element of that name, or null
        /// </summary>
        IACDataElement FindChildElementByName(string strName);

        /// <summary>
        /// Returns the first child element of that name whose attribute has that value, or null
        /// </summary>
        IACDataElement FindChildElementByAttribute(string strElementName, string strAttributeName, string strAttributeValue);
    }
}
