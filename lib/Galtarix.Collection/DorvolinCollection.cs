// The product's keyed collection that the automation APIs hand out and take: items in the order
// added, each with an optional key.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Galtarix.Collection
{
    public interface IDorvolinCollection : IEnumerable
    {
        int Count { get; }
        object this[object vIndex] { get; }
        void Add(object vItem, object vKey);
    }

    public class DorvolinCollection : IDorvolinCollection
    {
        private readonly ArrayList m_oItems = new ArrayList();
        private readonly Dictionary<string, object> m_oKeys = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public int Count
        {
            get { return m_oItems.Count; }
        }

        /// <summary>A string index is a key; a number is the item's 1-based position.</summary>
        public object this[object vIndex]
        {
            get
            {
                if (vIndex is string)
                    return m_oKeys[(string)vIndex];
                return m_oItems[Convert.ToInt32(vIndex) - 1];
            }
        }

        /// <summary>A key that is missing (Missing.Value or null) adds the item without one; a key given twice throws.</summary>
        public void Add(object vItem, object vKey)
        {
            string strKey = vKey as string;
            if (strKey != null)
                m_oKeys.Add(strKey, vItem);
            m_oItems.Add(vItem);
        }

        /// <summary>The enumerator can be Reset and walked again.</summary>
        public IEnumerator GetEnumerator()
        {
            return m_oItems.GetEnumerator();
        }
    }
}
