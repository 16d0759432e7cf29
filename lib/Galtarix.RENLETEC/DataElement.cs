using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using System.Xml;

namespace Galtarix.RENLETEC.Xml
{
	/// <summary>
	/// An element of an XML document. A new DataElement holds no element (IsNull) until
	/// SetXmlString loads a document, whose root it then stands for. Names of child elements may
	/// be paths ("a/b").
	/// </summary>
	public class DataElement
	{
		private XmlElement m_oElement;

		public DataElement()
		{
		}

		private DataElement(XmlElement oElement)
		{
			m_oElement = oElement;
		}

		public bool IsNull()
		{
			return m_oElement == null;
		}

		public void SetXmlString(string strXml)
		{
			XmlDocument oDocument = new XmlDocument();
			oDocument.XmlResolver = null;
			oDocument.LoadXml(strXml);
			m_oElement = oDocument.DocumentElement;
		}

		/// <summary>The whole document this element belongs to, indented when bFormatted.</summary>
		public string GetXmlString(bool bFormatted = true)
		{
			StringBuilder oBuilder = new StringBuilder();
			XmlWriterSettings oSettings = new XmlWriterSettings();
			oSettings.OmitXmlDeclaration = true;
			oSettings.Indent = bFormatted;
			using (XmlWriter oWriter = XmlWriter.Create(oBuilder, oSettings))
			{
				m_oElement.OwnerDocument.DocumentElement.WriteTo(oWriter);
			}
			return oBuilder.ToString();
		}

		public string ElementText
		{
			get { return m_oElement.InnerText; }
			set { m_oElement.InnerText = value; }
		}

		/// <summary>The first child element at the path, or null when there is none.</summary>
		public DataElement FindChildElementByName(string strPath)
		{
			XmlElement oElement = Find(strPath);
			return oElement == null ? null : new DataElement(oElement);
		}

		/// <summary>The first child element at the path; IsNull when there is none.</summary>
		public DataElement FindSingleChildElementByName(string strPath)
		{
			return new DataElement(Find(strPath));
		}

		/// <summary>Every child element at the path, in document order.</summary>
		public List<DataElement> FindAllChildElementsByName(string strPath)
		{
			List<DataElement> oList = new List<DataElement>();
			if (m_oElement != null)
			{
				foreach (XmlNode oNode in m_oElement.SelectNodes(strPath))
				{
					if (oNode is XmlElement)
					{
						oList.Add(new DataElement((XmlElement)oNode));
					}
				}
			}
			return oList;
		}

		/// <summary>The first child element of that name whose attribute has the value, or null.</summary>
		public DataElement FindChildElementByAttribute(string strName, string strAttribute, string strValue)
		{
			foreach (DataElement oChild in FindAllChildElementsByName(strName))
			{
				if (oChild.m_oElement.GetAttribute(strAttribute) == strValue)
				{
					return oChild;
				}
			}
			return null;
		}

		/// <summary>Adds a new child element (the last name of a path, under elements found or made).</summary>
		public DataElement CreateChildElement(string strPath)
		{
			XmlElement oParent = m_oElement;
			string[] astrNames = strPath.Split('/');
			for (int i = 0; i < astrNames.Length - 1; i++)
			{
				XmlElement oNext = oParent[astrNames[i]];
				if (oNext == null)
				{
					oNext = (XmlElement)oParent.AppendChild(oParent.OwnerDocument.CreateElement(astrNames[i]));
				}
				oParent = oNext;
			}
			XmlElement oChild = oParent.OwnerDocument.CreateElement(astrNames[astrNames.Length - 1]);
			oParent.AppendChild(oChild);
			return new DataElement(oChild);
		}

		/// <summary>Removes this element from its document.</summary>
		public void Delete()
		{
			if (m_oElement != null && m_oElement.ParentNode != null)
			{
				m_oElement.ParentNode.RemoveChild(m_oElement);
			}
		}

		public string GetStringAttribute(string strName, string strDefault = "")
		{
			XmlAttribute oAttribute = m_oElement.GetAttributeNode(strName);
			return oAttribute == null ? strDefault : oAttribute.Value;
		}

		public void SetStringAttribute(string strName, string strValue)
		{
			m_oElement.SetAttribute(strName, strValue);
		}

		public long GetLongAttribute(string strName, long nDefault)
		{
			long nValue;
			return long.TryParse(GetStringAttribute(strName, null), NumberStyles.Integer, CultureInfo.InvariantCulture, out nValue) ? nValue : nDefault;
		}

		public int GetIntAttribute(string strName, int nDefault)
		{
			int nValue;
			return int.TryParse(GetStringAttribute(strName, null), NumberStyles.Integer, CultureInfo.InvariantCulture, out nValue) ? nValue : nDefault;
		}

		/// <summary>"1"/"0" or "true"/"false" (any case); anything else gives the default.</summary>
		public bool GetBooleanAttribute(string strName, bool bDefault)
		{
			string strValue = GetStringAttribute(strName, null);
			bool bValue;
			long nValue;
			if (bool.TryParse(strValue, out bValue))
			{
				return bValue;
			}
			if (long.TryParse(strValue, NumberStyles.Integer, CultureInfo.InvariantCulture, out nValue))
			{
				return nValue != 0;
			}
			return bDefault;
		}

		private XmlElement Find(string strPath)
		{
			return m_oElement == null ? null : m_oElement.SelectSingleNode(strPath) as XmlElement;
		}
	}
}
