/*
 * COM-visible wrappers over the SDK's data element. The dual interface exposes the same name,
 * attribute and child lookups, and the class forwards each call to the element it wraps, wrapping
 * any child it returns so COM callers stay in this interface.
 */
using System.Runtime.InteropServices;

namespace Galtarix.Capture.DBLiteOptCom
{
    /// <summary>
    /// A data element as COM callers see it.
    /// </summary>
    [ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("9D6F2C41-5A3E-4B8D-8E2F-6C1A0B7D3E51")]
    public interface IACDataElement
    {
        string ElementName { get; }

        /// <summary>
        /// Gives the indexer the property name AttributeValue instead of the default Item.
        /// </summary>
        [System.Runtime.CompilerServices.IndexerName("AttributeValue")]
        string this[string strAttributeName] { get; set; }

        IACDataElement FindChildElementByName(string strName);

        IACDataElement FindChildElementByAttribute(string strElementName, string strAttributeName, string strAttributeValue);
    }

    /// <summary>
    /// Wraps an SDK data element; each child found is wrapped in turn.
    /// </summary>
    [ComVisible(true), ClassInterface(ClassInterfaceType.None), Guid("9D6F2C42-5A3E-4B8D-8E2F-6C1A0B7D3E51")]
    public class ACDataElement : IACDataElement
    {
        private readonly Galtarix.Capture.SDK.Data.IACDataElement m_oDataElement;

        public ACDataElement(Galtarix.Capture.SDK.Data.IACDataElement oDataElement)
        {
            m_oDataElement = oDataElement;
        }

        public string ElementName => m_oDataElement.ElementName;

        public string this[string strAttributeName]
        {
            get => m_oDataElement[strAttributeName];
            // Writes go straight through to the wrapped element, so they show up in the SDK tree.
            set => m_oDataElement[strAttributeName] = value;
        }

        public IACDataElement FindChildElementByName(string strName)
        {
            return Wrap(m_oDataElement.FindChildElementByName(strName));
        }

        public IACDataElement FindChildElementByAttribute(string strElementName, string strAttributeName, string strAttributeValue)
        {
            return Wrap(m_oDataElement.FindChildElementByAttribute(strElementName, strAttributeName, strAttributeValue));
        }

        /// <summary>
        /// No match stays null rather than becoming a wrapper around null. Each found child gets a
        /// new wrapper, so two lookups of one child give two wrapper objects over the same element.
        /// </summary>
        private static IACDataElement Wrap(Galtarix.Capture.SDK.Data.IACDataElement oChild)
        {
            return oChild == null ? null : new ACDataElement(oChild);
        }
    }
}
