// Stand-in for the WMI service's repository (CIM database) behind System.Management: the parts
// that use WMI reference this assembly in place of the framework's System.Management, which
// does nothing under Mono. Namespaces are registry keys under HKLM\SOFTWARE\WmiStandIn (root\...
// nested as on Windows), a class is a subkey "class.<Name>" holding its properties' CIM types and
// keys, an instance a subkey of its class named by its key values, holding its property values.
// Mono keeps the registry in files, so every process sees the same repository.
// Win32_Service (root\cimv2) is provided from the service-manager stand-in's services.
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Microsoft.Win32;

namespace System.Management
{
	internal static class Repository
	{
		private const string RootKey = @"SOFTWARE\WmiStandIn";
		private const string ClassPrefix = "class.";
		private const string KeysValue = "__KEYS";
		private const string ClassValue = "__CLASS";

		private static string NamespaceKey(string strNamespace)
		{
			return RootKey + "\\" + strNamespace.Trim('\\');
		}

		public static bool NamespaceExists(string strNamespace)
		{
			if (string.Equals(strNamespace.Trim('\\'), "root", StringComparison.OrdinalIgnoreCase))
				return true;
			using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(NamespaceKey(strNamespace)))
				return oKey != null;
		}

		public static void CreateNamespace(string strParent, string strName)
		{
			RequireNamespace(strParent);
			Registry.LocalMachine.CreateSubKey(NamespaceKey(strParent + "\\" + strName)).Close();
		}

		public static void DeleteNamespace(string strParent, string strName)
		{
			if (!NamespaceExists(strParent + "\\" + strName))
				throw new ManagementException(ManagementStatus.NotFound, "Not found: namespace " + strParent + "\\" + strName);
			Registry.LocalMachine.DeleteSubKeyTree(NamespaceKey(strParent + "\\" + strName));
		}

		public static void RequireNamespace(string strNamespace)
		{
			if (!NamespaceExists(strNamespace))
				throw new ManagementException(ManagementStatus.InvalidNamespace, "Invalid namespace " + strNamespace);
		}

		/// <summary>Defines (or redefines) a class: its properties' CIM types in order, and its keys.</summary>
		public static void DefineClass(string strNamespace, string strClass, IList<KeyValuePair<string, string>> oProperties, IList<string> oKeys)
		{
			RequireNamespace(strNamespace);
			using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(ClassKey(strNamespace, strClass)))
			{
				foreach (string strName in oKey.GetValueNames())
					oKey.DeleteValue(strName);
				oKey.SetValue(ClassValue, strClass);
				oKey.SetValue(KeysValue, oKeys.ToArray());
				foreach (KeyValuePair<string, string> oProperty in oProperties)
					oKey.SetValue(oProperty.Key, oProperty.Value);
			}
		}

		private static string ClassKey(string strNamespace, string strClass)
		{
			return NamespaceKey(strNamespace) + "\\" + ClassPrefix + strClass;
		}

		/// <summary>The class's schema: property name to CIM type (keys listed in oKeys), or null.</summary>
		public static Dictionary<string, string> GetClass(string strNamespace, string strClass, out string strClassName, out string[] oKeys)
		{
			strClassName = strClass;
			oKeys = new string[0];
			if (!NamespaceExists(strNamespace))
				return null;
			using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(ClassKey(strNamespace, strClass)))
			{
				if (oKey == null)
					return null;
				strClassName = (string)oKey.GetValue(ClassValue, strClass);
				oKeys = (string[])oKey.GetValue(KeysValue, new string[0]);
				Dictionary<string, string> oSchema = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
				foreach (string strName in oKey.GetValueNames())
					if (!strName.StartsWith("__"))
						oSchema[strName] = (string)oKey.GetValue(strName);
				return oSchema;
			}
		}

		/// <summary>The name of an instance's subkey: its key values in the class's key order.</summary>
		public static string InstanceName(string[] oKeys, Func<string, object> oValueOf)
		{
			return string.Join(",", oKeys.Select(strKey => strKey + "=" + Format(oValueOf(strKey))));
		}

		public static Dictionary<string, string> GetInstance(string strNamespace, string strClass, string strInstance)
		{
			using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(ClassKey(strNamespace, strClass) + "\\" + strInstance))
			{
				if (oKey == null)
					return null;
				return oKey.GetValueNames().ToDictionary(strName => strName, strName => (string)oKey.GetValue(strName), StringComparer.OrdinalIgnoreCase);
			}
		}

		public static List<string> GetInstanceNames(string strNamespace, string strClass)
		{
			using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(ClassKey(strNamespace, strClass)))
				return oKey == null ? new List<string>() : oKey.GetSubKeyNames().ToList();
		}

		public static void PutInstance(string strNamespace, string strClass, string strInstance, IDictionary<string, object> oValues)
		{
			using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(ClassKey(strNamespace, strClass) + "\\" + strInstance))
			{
				foreach (KeyValuePair<string, object> oValue in oValues)
				{
					if (oValue.Value == null)
						oKey.DeleteValue(oValue.Key, false);
					else
						oKey.SetValue(oValue.Key, Format(oValue.Value));
				}
			}
		}

		public static bool DeleteInstance(string strNamespace, string strClass, string strInstance)
		{
			using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(ClassKey(strNamespace, strClass), true))
			{
				if (oKey == null)
					return false;
				using (RegistryKey oInstance = oKey.OpenSubKey(strInstance))
					if (oInstance == null)
						return false;
				oKey.DeleteSubKeyTree(strInstance);
				return true;
			}
		}

		public static string Format(object oValue)
		{
			if (oValue is DateTime)
				return ManagementDateTimeConverter.ToDmtfDateTime((DateTime)oValue);
			return Convert.ToString(oValue, CultureInfo.InvariantCulture);
		}

		/// <summary>A stored value as its CIM type's .NET type.</summary>
		public static object Parse(string strValue, string strCimType)
		{
			if (strValue == null)
				return null;
			switch (strCimType.ToLowerInvariant())
			{
				case "uint32": return uint.Parse(strValue, CultureInfo.InvariantCulture);
				case "sint32": return int.Parse(strValue, CultureInfo.InvariantCulture);
				case "uint16": return ushort.Parse(strValue, CultureInfo.InvariantCulture);
				case "sint16": return short.Parse(strValue, CultureInfo.InvariantCulture);
				case "uint64": return ulong.Parse(strValue, CultureInfo.InvariantCulture);
				case "sint64": return long.Parse(strValue, CultureInfo.InvariantCulture);
				case "uint8": return byte.Parse(strValue, CultureInfo.InvariantCulture);
				case "boolean": return bool.Parse(strValue);
				case "real32": return float.Parse(strValue, CultureInfo.InvariantCulture);
				case "real64": return double.Parse(strValue, CultureInfo.InvariantCulture);
				default: return strValue;
			}
		}

		/// <summary>Win32_Service: the properties of an installed service of the service-manager stand-in.</summary>
		public static Dictionary<string, object> GetService(string strName)
		{
			if (!ServiceControlManager.ServiceRegistry.IsInstalled(strName))
				return null;
			// One registry handle at a time: under Mono, closing a key's handle empties the other open ones.
			object oProcessId;
			using (RegistryKey oKey = ServiceControlManager.ServiceRegistry.OpenService(strName))
				oProcessId = oKey.GetValue("ProcessId", 0);
			using (ServiceControlManager.ServiceController oService = new ServiceControlManager.ServiceController(strName))
			{
				bool bRunning = oService.Status == System.ServiceProcess.ServiceControllerStatus.Running;
				return new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
				{
					{ "Name", oService.ServiceName },
					{ "DisplayName", oService.DisplayName },
					{ "PathName", oService.ImagePath },
					{ "ProcessId", bRunning ? Convert.ToUInt32(oProcessId) : 0u },
					{ "StartMode", oService.StartType == System.ServiceProcess.ServiceStartMode.Automatic ? "Auto" : oService.StartType.ToString() },
					{ "State", bRunning ? "Running" : "Stopped" },
					{ "Started", bRunning },
				};
			}
		}
	}
}
