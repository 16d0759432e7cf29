using System;

namespace Galtarix.AscentCapture.NetScripting
{
    /// <summary>
    /// DESCRIPTION: This class is the class involved in automatic binding of index fields to script variables
    /// </summary>
    [AttributeUsage(AttributeTargets.Field)]
    public sealed class IndexFieldVariableAttribute : Attribute
    {
        /// <summary>
        /// Always replaced by the constructor argument, so a null name stays null.
        /// </summary>
        private string m_strFieldName = "";

        // constructor
        public IndexFieldVariableAttribute(string strFieldName)
        {
            // The name is kept exactly as written on the field, with no trimming or case change.
            m_strFieldName = strFieldName;
        }

        // read property to return the field
        public string Name
        {
            get
            {
                return m_strFieldName;
            }
        }
    }
}
