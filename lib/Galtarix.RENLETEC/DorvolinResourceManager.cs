using System;
using System.Globalization;
using System.Reflection;
using System.Resources;
using System.Runtime.CompilerServices;

namespace Galtarix.RENLETEC.Error
{
	/// <summary>
	/// A resource manager over the calling assembly's embedded "&lt;base name&gt;.resources".
	/// GetString(int) reads the string whose key is the number itself ("100").
	/// </summary>
	public class DorvolinResourceManager : ResourceManager
	{
		/// <summary>The text that stands for {ProductName} in the suite's strings.</summary>
		private const string ProductName = "Ascent Capture";
		private const string cm_strProductNameToken = "{ProductName}";

		[MethodImpl(MethodImplOptions.NoInlining)]
		public DorvolinResourceManager(string strBaseName)
			: base(strBaseName, FindAssembly(strBaseName, Assembly.GetCallingAssembly()))
		{
		}

		/// <summary>
		/// The calling assembly when it holds the resource, else the first loaded assembly that does.
		/// </summary>
		private static Assembly FindAssembly(string strBaseName, Assembly oCaller)
		{
			string strResource = strBaseName + ".resources";
			if (Array.IndexOf(oCaller.GetManifestResourceNames(), strResource) >= 0)
			{
				return oCaller;
			}
			foreach (Assembly oAssembly in AppDomain.CurrentDomain.GetAssemblies())
			{
				try
				{
					if (Array.IndexOf(oAssembly.GetManifestResourceNames(), strResource) >= 0)
					{
						return oAssembly;
					}
				}
				catch (NotSupportedException)
				{
				}
			}
			return oCaller;
		}

		public string GetString(int nID)
		{
			return GetString(nID.ToString(CultureInfo.InvariantCulture));
		}

		public string GetFormattedString(int nID, params object[] aParams)
		{
			return string.Format(GetString(nID), aParams);
		}

		public static object[] GetObjArray(params object[] aParams)
		{
			return aParams;
		}

		/// <summary>Puts the product's name in place of {ProductName}.</summary>
		public static string ReplaceProductTokens(string strText)
		{
			if (string.IsNullOrEmpty(strText))
			{
				return strText;
			}
			return strText.Replace(cm_strProductNameToken, ProductName);
		}
	}
}
