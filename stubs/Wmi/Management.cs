// Stand-in for System.Management (WMI's client classes): paths, scopes, objects, classes, queries
// over the repository of Repository.cs. Only the members the parts call.
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text.RegularExpressions;

namespace System.Management
{
	public enum ManagementStatus
	{
		Failed = -2147217407,
		NotFound = -2147217406,
		InvalidNamespace = -2147217394,
		InvalidClass = -2147217392,
		InvalidObjectPath = -2147217350,
	}

	public class ManagementException : SystemException
	{
		/// <summary>
		/// System.Management has no public constructor that takes a status; this stub lets the
		/// caller set ErrorCode directly.
		/// </summary>
		public ManagementException(ManagementStatus eStatus, string strMessage) : base(strMessage)
		{
			ErrorCode = eStatus;
		}

		public ManagementStatus ErrorCode { get; }
	}

	/// <summary>"[\\server\]namespace:Class[.Key=Value,...]" or "Class=@" ...</summary>
	public class ManagementPath
	{
		public ManagementPath() : this(null)
		{
		}

		public ManagementPath(string strPath)
		{
			Path = strPath;
		}

		public string Server { get; set; } = ".";
		public string NamespacePath { get; set; } = string.Empty;
		public string ClassName { get; set; } = string.Empty;
		/// <summary>The key values of an instance path (empty for a class path).</summary>
		public Dictionary<string, string> Keys { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

		/// <summary>
		/// Keys is not a member of System.Management's ManagementPath. Here IsClass and IsInstance
		/// depend only on it and on ClassName.
		/// </summary>
		public bool IsClass { get { return ClassName.Length > 0 && Keys.Count == 0; } }
		public bool IsInstance { get { return Keys.Count > 0; } }

		public string RelativePath
		{
			get
			{
				if (Keys.Count == 0)
					return ClassName;
				return ClassName + "." + string.Join(",", Keys.Select(o => o.Key + "=" + o.Value));
			}
		}

		public string Path
		{
			get
			{
				string strRelative = RelativePath;
				if (NamespacePath.Length == 0)
					return strRelative;
				return "\\\\" + Server + "\\" + NamespacePath + (strRelative.Length > 0 ? ":" + strRelative : string.Empty);
			}
			set
			{
				Keys.Clear();
				NamespacePath = ClassName = string.Empty;
				string strPath = (value ?? string.Empty).Trim();
				Match oServer = Regex.Match(strPath, @"^\\\\([^\\]+)\\(.*)$");
				if (oServer.Success)
				{
					Server = oServer.Groups[1].Value;
					strPath = oServer.Groups[2].Value;
				}
				int nColon = strPath.IndexOf(':');
				if (nColon >= 0)
				{
					NamespacePath = strPath.Substring(0, nColon);
					strPath = strPath.Substring(nColon + 1);
				}
				else if (oServer.Success)
				{
					NamespacePath = strPath;
					return;
				}
				int nDot = strPath.IndexOf('.');
				// A singleton path such as Foo=@ becomes a plain class path here, because the
				// trailing = and @ are trimmed. This stub has no IsSingleton or SetAsSingleton,
				// unlike System.Management.
				ClassName = nDot < 0 ? strPath.TrimEnd('=', '@') : strPath.Substring(0, nDot);
				if (nDot >= 0)
				{
					foreach (Match oKey in Regex.Matches(strPath.Substring(nDot + 1), @"\s*(\w+)\s*=\s*(""(?:[^""\\]|\\.)*""|'[^']*'|[^,]+)"))
						Keys[oKey.Groups[1].Value] = Unquote(oKey.Groups[2].Value.Trim());
				}
			}
		}

		internal static string Unquote(string strValue)
		{
			if (strValue.Length >= 2 && (strValue[0] == '"' || strValue[0] == '\''))
				return Regex.Unescape(strValue.Substring(1, strValue.Length - 2));
			return strValue;
		}

		public override string ToString()
		{
			return Path;
		}
	}

	public class ManagementScope
	{
		public ManagementScope() : this(@"root\cimv2")
		{
		}

		public ManagementScope(string strPath)
		{
			Path = new ManagementPath();
			Path.NamespacePath = strPath;
		}

		public ManagementPath Path { get; set; }

		public bool IsConnected { get; private set; }

		public void Connect()
		{
			Repository.RequireNamespace(Path.NamespacePath);
			IsConnected = true;
		}
	}

	/// <summary>
	/// ObjectGetOptions and PutOptions hold no settings in this stub, and the methods that take
	/// them ignore them. System.Management's versions carry a timeout, a context and flags.
	/// </summary>
	public class ObjectGetOptions
	{
	}

	public class PutOptions
	{
	}

	public class EnumerationOptions
	{
		public bool EnsureLocatable { get; set; }
	}

	public class ObjectQuery
	{
		public string QueryString { get; set; }
	}

	/// <summary>SELECT [properties] FROM Class [WHERE Name = Value AND ...] (equality conditions only).</summary>
	public class SelectQuery : ObjectQuery
	{
		/// <summary>
		/// The selected properties are ignored, so QueryString is always select * and each found
		/// object carries every property. System.Management builds the property list into the
		/// query.
		/// </summary>
		public SelectQuery(string strClassName, string strCondition, string[] oSelectedProperties)
		{
			ClassName = strClassName;
			Condition = strCondition;
			QueryString = "select * from " + strClassName + (string.IsNullOrEmpty(strCondition) ? string.Empty : " where " + strCondition);
		}

		public string ClassName { get; set; }
		public string Condition { get; set; }

		/// <summary>
		/// Only name = value terms joined by and are understood, and each value is compared to the
		/// unquoted text with a case-sensitive match. Real WQL, run by WMI, also has other
		/// operators and compares strings without regard to case.
		/// </summary>
		internal bool Matches(ManagementBaseObject oObject)
		{
			if (string.IsNullOrEmpty(Condition))
				return true;
			foreach (string strTerm in Regex.Split(Condition, @"\s+and\s+", RegexOptions.IgnoreCase))
			{
				Match oTerm = Regex.Match(strTerm.Trim(), @"^(\w+)\s*=\s*(.+)$");
				if (!oTerm.Success)
					throw new ManagementException(ManagementStatus.Failed, "Invalid query: " + Condition);
				if (Repository.Format(oObject[oTerm.Groups[1].Value]) != ManagementPath.Unquote(oTerm.Groups[2].Value.Trim()))
					return false;
			}
			return true;
		}
	}

	/// <summary>A class or instance of the repository with its property values.</summary>
	public class ManagementBaseObject : Component
	{
		internal Dictionary<string, object> m_oValues = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
		internal Dictionary<string, string> m_oSchema;
		internal string[] m_oKeys = new string[0];
		internal string m_strClassName;
		internal ManagementPath m_oPath = new ManagementPath();

		public ManagementPath ClassPath
		{
			get { return new ManagementPath(m_oPath.NamespacePath + ":" + m_strClassName); }
		}

		public object this[string strPropertyName]
		{
			get { return GetPropertyValue(strPropertyName); }
			set { SetPropertyValue(strPropertyName, value); }
		}

		/// <summary>Reads the object from the repository on first use (a ManagementObject binds late).</summary>
		internal virtual void Bind()
		{
		}

		public object GetPropertyValue(string strPropertyName)
		{
			if (!strPropertyName.StartsWith("__") || m_oPath.IsInstance)
				Bind();
			switch (strPropertyName.ToUpperInvariant())
			{
				case "__CLASS": return m_strClassName;
				case "__DYNASTY": return m_strClassName;
				// There is no class inheritance in this stub. __SUPERCLASS is always null,
				// __DERIVATION is empty, and __DYNASTY is the class itself.
				case "__SUPERCLASS": return null;
				case "__DERIVATION": return new string[0];
				case "__GENUS": return m_oPath.IsInstance ? 2 : 1;
				case "__NAMESPACE": return m_oPath.NamespacePath;
				case "__SERVER": return Environment.MachineName;
				case "__RELPATH": return m_oPath.RelativePath;
				case "__PATH": return m_oPath.Path;
				case "__PROPERTY_COUNT": return m_oSchema == null ? m_oValues.Count : m_oSchema.Count;
			}
			// An object without a schema, such as a Win32_Service one, answers null for an unknown
			// property. System.Management throws a ManagementException (NotFound) instead.
			if (m_oSchema != null && !m_oSchema.ContainsKey(strPropertyName))
				throw new ManagementException(ManagementStatus.NotFound, "Not found: property " + strPropertyName);
			object oValue;
			return m_oValues.TryGetValue(strPropertyName, out oValue) ? oValue : null;
		}

		public void SetPropertyValue(string strPropertyName, object oValue)
		{
			Bind();
			if (m_oSchema != null && !m_oSchema.ContainsKey(strPropertyName))
				throw new ManagementException(ManagementStatus.NotFound, "Not found: property " + strPropertyName);
			m_oValues[strPropertyName] = oValue;
		}
	}

	public class ManagementObject : ManagementBaseObject
	{
		private ManagementScope m_oScope;
		internal bool m_bBound;

		public ManagementObject()
		{
		}

		public ManagementObject(string strPath) : this(null, new ManagementPath(strPath), null)
		{
		}

		public ManagementObject(string strScope, string strPath, ObjectGetOptions oOptions)
			: this(new ManagementScope(strScope), new ManagementPath(strPath), oOptions)
		{
		}

		public ManagementObject(ManagementScope oScope, ManagementPath oPath, ObjectGetOptions oOptions)
		{
			m_oScope = oScope;
			Path = oPath ?? new ManagementPath();
		}

		public ManagementScope Scope
		{
			get { return m_oScope; }
			set { m_oScope = value; m_bBound = false; }
		}

		public ManagementPath Path
		{
			get { return m_oPath; }
			set
			{
				m_oPath = new ManagementPath(value.Path);
				if (m_oPath.NamespacePath.Length == 0)
					m_oPath.NamespacePath = (m_oScope ?? new ManagementScope()).Path.NamespacePath;
				m_strClassName = m_oPath.ClassName;
				m_bBound = false;
			}
		}

		/// <summary>Reads the object from the repository (or the Win32_Service provider).</summary>
		public void Get()
		{
			m_oValues.Clear();
			if (string.Equals(m_strClassName, "Win32_Service", StringComparison.OrdinalIgnoreCase))
			{
				string strName;
				Dictionary<string, object> oService = m_oPath.Keys.TryGetValue("Name", out strName) ? Repository.GetService(strName) : null;
				if (oService == null)
					throw new ManagementException(ManagementStatus.NotFound, "Not found: " + m_oPath.Path);
				m_oValues = oService;
				m_bBound = true;
				return;
			}
			Repository.RequireNamespace(m_oPath.NamespacePath);
			m_oSchema = Repository.GetClass(m_oPath.NamespacePath, m_oPath.ClassName, out m_strClassName, out m_oKeys);
			if (m_oSchema == null)
				throw new ManagementException(ManagementStatus.InvalidClass, "Invalid class " + m_oPath.ClassName);
			if (m_oPath.IsInstance)
			{
				Dictionary<string, string> oStored = Repository.GetInstance(m_oPath.NamespacePath, m_strClassName, InstanceName(m_oPath.Keys));
				if (oStored == null)
					throw new ManagementException(ManagementStatus.NotFound, "Not found: " + m_oPath.Path);
				foreach (KeyValuePair<string, string> oValue in oStored)
					if (m_oSchema.ContainsKey(oValue.Key))
						m_oValues[oValue.Key] = Repository.Parse(oValue.Value, m_oSchema[oValue.Key]);
			}
			m_bBound = true;
		}

		private string InstanceName(IDictionary<string, string> oKeyValues)
		{
			return Repository.InstanceName(m_oKeys, strKey => oKeyValues.ContainsKey(strKey)
				? Repository.Parse(oKeyValues[strKey], m_oSchema[strKey]) : null);
		}

		internal override void Bind()
		{
			if (!m_bBound)
				Get();
		}

		/// <summary>Writes the instance to the repository under its key values.</summary>
		public ManagementPath Put()
		{
			if (m_oSchema == null)
				throw new ManagementException(ManagementStatus.InvalidClass, "Invalid class " + m_strClassName);
			foreach (string strKey in m_oKeys)
				if (!m_oValues.ContainsKey(strKey) || m_oValues[strKey] == null)
					throw new ManagementException(ManagementStatus.InvalidObjectPath, "The key " + strKey + " has no value.");
			Repository.PutInstance(m_oPath.NamespacePath, m_strClassName, Repository.InstanceName(m_oKeys, strKey => m_oValues[strKey]),
				m_oSchema.Keys.ToDictionary(strName => strName, strName => m_oValues.ContainsKey(strName) ? m_oValues[strName] : null));
			m_oPath.ClassName = m_strClassName;
			m_oPath.Keys.Clear();
			foreach (string strKey in m_oKeys)
				m_oPath.Keys[strKey] = m_oValues[strKey] is string ? "\"" + m_oValues[strKey] + "\"" : Repository.Format(m_oValues[strKey]);
			return m_oPath;
		}

		public ManagementPath Put(PutOptions oOptions)
		{
			return Put();
		}

		/// <summary>Deletes the instance (or, for __NAMESPACE.Name='x', the namespace and all in it).</summary>
		public void Delete()
		{
			if (string.Equals(m_oPath.ClassName, "__NAMESPACE", StringComparison.OrdinalIgnoreCase))
			{
				Repository.DeleteNamespace(m_oPath.NamespacePath, m_oPath.Keys["Name"]);
				return;
			}
			Bind();
			if (!Repository.DeleteInstance(m_oPath.NamespacePath, m_strClassName, InstanceName(m_oPath.Keys)))
				throw new ManagementException(ManagementStatus.NotFound, "Not found: " + m_oPath.Path);
		}
	}

	public class ManagementClass : ManagementObject
	{
		public ManagementClass(ManagementScope oScope, ManagementPath oPath, ObjectGetOptions oOptions)
			: base(oScope, oPath, oOptions)
		{
		}

		public ManagementObject CreateInstance()
		{
			Get();
			ManagementObject oInstance = new ManagementObject(Scope, new ManagementPath(Path.NamespacePath + ":" + m_strClassName), null);
			oInstance.m_oSchema = m_oSchema;
			oInstance.m_oKeys = m_oKeys;
			oInstance.m_strClassName = m_strClassName;
			oInstance.m_bBound = true;
			return oInstance;
		}

		public ManagementObjectCollection GetInstances()
		{
			return GetInstances(null);
		}

		/// <summary>
		/// The options are ignored. Every instance is read from the repository during this call,
		/// not as the collection is enumerated.
		/// </summary>
		public ManagementObjectCollection GetInstances(EnumerationOptions oOptions)
		{
			Get();
			List<ManagementBaseObject> oInstances = new List<ManagementBaseObject>();
			foreach (string strInstance in Repository.GetInstanceNames(Path.NamespacePath, m_strClassName))
			{
				Dictionary<string, string> oStored = Repository.GetInstance(Path.NamespacePath, m_strClassName, strInstance);
				ManagementObject oInstance = CreateInstance();
				foreach (KeyValuePair<string, string> oValue in oStored)
					if (m_oSchema.ContainsKey(oValue.Key))
						oInstance.m_oValues[oValue.Key] = Repository.Parse(oValue.Value, m_oSchema[oValue.Key]);
				foreach (string strKey in m_oKeys)
					oInstance.m_oPath.Keys[strKey] = oStored[strKey];
				oInstances.Add(oInstance);
			}
			return new ManagementObjectCollection(oInstances);
		}
	}

	public class ManagementObjectCollection : ICollection, IDisposable
	{
		private readonly List<ManagementBaseObject> m_oObjects;

		internal ManagementObjectCollection(List<ManagementBaseObject> oObjects)
		{
			m_oObjects = oObjects;
		}

		public int Count { get { return m_oObjects.Count; } }
		public bool IsSynchronized { get { return false; } }
		public object SyncRoot { get { return this; } }

		public void CopyTo(Array oArray, int nIndex)
		{
			((ICollection)m_oObjects).CopyTo(oArray, nIndex);
		}

		public ManagementObjectEnumerator GetEnumerator()
		{
			return new ManagementObjectEnumerator(m_oObjects);
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}

		/// <summary>
		/// This does nothing here, whereas System.Management's collection releases the underlying
		/// WMI objects.
		/// </summary>
		public void Dispose()
		{
		}

		public class ManagementObjectEnumerator : IEnumerator, IDisposable
		{
			private readonly List<ManagementBaseObject> m_oObjects;
			private int m_nIndex = -1;

			internal ManagementObjectEnumerator(List<ManagementBaseObject> oObjects)
			{
				m_oObjects = oObjects;
			}

			public ManagementBaseObject Current { get { return m_oObjects[m_nIndex]; } }
			object IEnumerator.Current { get { return Current; } }

			public bool MoveNext()
			{
				return ++m_nIndex < m_oObjects.Count;
			}

			public void Reset()
			{
				m_nIndex = -1;
			}

			public void Dispose()
			{
			}
		}
	}

	public class ManagementObjectSearcher : Component
	{
		private readonly ManagementScope m_oScope;
		private readonly SelectQuery m_oQuery;

		public ManagementObjectSearcher(ManagementScope oScope, ObjectQuery oQuery)
		{
			m_oScope = oScope;
			// Only a SelectQuery works. Any other ObjectQuery fails this cast with
			// InvalidCastException, while System.Management accepts any query text.
			m_oQuery = (SelectQuery)oQuery;
		}

		public EnumerationOptions Options { get; set; }

		public ManagementObjectCollection Get()
		{
			ManagementPath oPath = new ManagementPath(m_oScope.Path.NamespacePath + ":" + m_oQuery.ClassName);
			List<ManagementBaseObject> oFound = new List<ManagementBaseObject>();
			foreach (ManagementBaseObject oObject in new ManagementClass(m_oScope, oPath, null).GetInstances(Options))
				if (m_oQuery.Matches(oObject))
					oFound.Add(oObject);
			return new ManagementObjectCollection(oFound);
		}
	}

	public static class ManagementDateTimeConverter
	{
		public static string ToDmtfDateTime(DateTime dtValue)
		{
			TimeSpan oOffset = TimeZoneInfo.Local.GetUtcOffset(dtValue);
			return dtValue.ToString("yyyyMMddHHmmss.ffffff") + (oOffset < TimeSpan.Zero ? "-" : "+") + ((int)Math.Abs(oOffset.TotalMinutes)).ToString("000");
		}
	}
}
