/*
 * An in-memory node of the workflow data tree. Attributes live in a case-insensitive dictionary
 * and children in a list kept in the order AddChild created them. Both Find methods return the
 * first child in that order that matches, or null.
 */
using System;
using System.Collections.Generic;
using Galtarix.Capture.SDK.Data;

namespace Galtarix.Capture.ACWFLib
{
    /// <summary>
    /// An element of the setup or runtime data that the engine builds from the database.
    /// </summary>
    internal class ACDataElement : IACDataElement
    {
        private readonly Dictionary<string, string> m_oAttributes = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private readonly List<ACDataElement> m_oChildren = new List<ACDataElement>();

        internal ACDataElement(string strName)
        {
            ElementName = strName;
        }

        public string ElementName { get; }

        public string this[string strAttributeName]
        {
            // Reading a missing attribute gives an empty string, and the setter stores null as one
            // too, so the indexer never returns null.
            get => m_oAttributes.TryGetValue(strAttributeName, out string strValue) ? strValue : "";
            set => m_oAttributes[strAttributeName] = value ?? "";
        }

        internal ACDataElement AddChild(string strName)
        {
            ACDataElement oChild = new ACDataElement(strName);
            m_oChildren.Add(oChild);
            return oChild;
        }

        public IACDataElement FindChildElementByName(string strName)
        {
            return m_oChildren.Find(o => string.Equals(o.ElementName, strName, StringComparison.OrdinalIgnoreCase));
        }

        public IACDataElement FindChildElementByAttribute(string strElementName, string strAttributeName, string strAttributeValue)
        {
            // Element and attribute names compare without case, but the value compares exactly. A
            // child lacking the attribute matches a sought value of "" but never null.
            return m_oChildren.Find(o => string.Equals(o.ElementName, strElementName, StringComparison.OrdinalIgnoreCase) && o[strAttributeName] == strAttributeValue);
        }
    }
}
