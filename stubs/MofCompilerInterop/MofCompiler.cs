// Stand-in for the interop of the WMI MOF compiler (IMofCompiler, its coclass MofCompiler and
// WBEM_COMPILE_STATUS_INFO): CompileBuffer compiles MOF text into the WMI stand-in's repository.
// It knows the statements the suite's MOF uses: #pragma namespace, instance of __Namespace and
// class declarations with qualified properties; other pragmas are skipped.
using System;
using System.Collections.Generic;
using System.Management;
using System.Text;
using System.Text.RegularExpressions;

namespace Galtarix.Capture.WmiProvider.MofCompilerInterop
{
	public struct WBEM_COMPILE_STATUS_INFO
	{
		public int lPhaseError;
		public int hRes;
		public int ObjectNum;
		public int FirstLine;
		public int LastLine;
		public uint dwOutFlags;
	}

	public interface IMofCompiler
	{
		void CompileBuffer(int BuffSize, byte[] pBuffer, string ServerAndNamespace, string User, string Authority,
			string Password, int lOptionFlags, int lClassFlags, int lInstanceFlags, ref WBEM_COMPILE_STATUS_INFO pInfo);
	}

	public class MofCompiler : IMofCompiler
	{
		// WBEM_E_INVALID_SYNTAX
		private const int SyntaxError = unchecked((int)0x80041017);

		/// <summary>
		/// Comments, class qualifiers, superclasses, arrays and property defaults match none of
		/// these patterns, so MOF that uses them stops here with a syntax error, whereas the WMI
		/// MOF compiler accepts them.
		/// </summary>
		private static readonly Regex s_oStatement = new Regex(
			@"\G\s*(?:#pragma\s+namespace\s*\(\s*""(?<ns>(?:[^""\\]|\\.)*)""\s*\)" +
			@"|#pragma\s+\w+" +
			@"|instance\s+of\s+(?<instanceOf>\w+)\s*\{(?<body>[^}]*)\}\s*;" +
			@"|class\s+(?<class>\w+)\s*\{(?<body>[^}]*)\}\s*;)", RegexOptions.Singleline);

		private static readonly Regex s_oProperty = new Regex(
			@"\G\s*(?:\[(?<qualifiers>[^\]]*)\])?\s*(?<type>\w+)\s+(?<name>\w+)\s*;", RegexOptions.Singleline);

		private static readonly Regex s_oAssignment = new Regex(
			@"\G\s*(?<name>\w+)\s*=\s*""(?<value>(?:[^""\\]|\\.)*)""\s*;", RegexOptions.Singleline);

		/// <summary>
		/// User, Authority, Password and the option, class and instance flags are ignored here,
		/// whereas the WMI MOF compiler uses them to connect and to decide how definitions are
		/// stored; for example, its check-only option writes nothing.
		/// </summary>
		public void CompileBuffer(int BuffSize, byte[] pBuffer, string ServerAndNamespace, string User, string Authority,
			string Password, int lOptionFlags, int lClassFlags, int lInstanceFlags, ref WBEM_COMPILE_STATUS_INFO pInfo)
		{
			string strMof = Encoding.ASCII.GetString(pBuffer, 0, BuffSize);
			string strNamespace = string.IsNullOrEmpty(ServerAndNamespace) ? @"root\default" : ServerAndNamespace;
			pInfo = new WBEM_COMPILE_STATUS_INFO();
			int nPos = 0;
			try
			{
				while (strMof.Substring(nPos).Trim().Length > 0)
				{
					Match oMatch = s_oStatement.Match(strMof, nPos);
					if (!oMatch.Success)
						throw new FormatException("MOF syntax error at " + nPos);
					pInfo.ObjectNum++;
					if (oMatch.Groups["ns"].Success)
						strNamespace = new ManagementPath(Regex.Unescape(oMatch.Groups["ns"].Value)).NamespacePath;
					else if (oMatch.Groups["instanceOf"].Success)
						CreateInstance(strNamespace, oMatch.Groups["instanceOf"].Value, oMatch.Groups["body"].Value);
					else if (oMatch.Groups["class"].Success)
						DefineClass(strNamespace, oMatch.Groups["class"].Value, oMatch.Groups["body"].Value);
					nPos = oMatch.Index + oMatch.Length;
				}
			}
			catch (Exception)
			{
				pInfo.lPhaseError = 1;
				pInfo.hRes = SyntaxError;
				pInfo.FirstLine = pInfo.LastLine = strMof.Substring(0, nPos).Split('\n').Length;
			}
		}

		private static void CreateInstance(string strNamespace, string strClass, string strBody)
		{
			if (!string.Equals(strClass, "__Namespace", StringComparison.OrdinalIgnoreCase))
				throw new NotSupportedException("Only __Namespace instances are compiled: " + strClass);
			Match oName = s_oAssignment.Match(strBody.Trim());
			if (!oName.Success || !string.Equals(oName.Groups["name"].Value, "Name", StringComparison.OrdinalIgnoreCase))
				throw new FormatException("__Namespace without Name");
			Repository.CreateNamespace(strNamespace, Regex.Unescape(oName.Groups["value"].Value));
		}

		private static void DefineClass(string strNamespace, string strClass, string strBody)
		{
			List<KeyValuePair<string, string>> oProperties = new List<KeyValuePair<string, string>>();
			List<string> oKeys = new List<string>();
			int nPos = 0;
			while (strBody.Substring(nPos).Trim().Length > 0)
			{
				Match oProperty = s_oProperty.Match(strBody, nPos);
				if (!oProperty.Success)
					throw new FormatException("Property syntax error in class " + strClass);
				string strName = oProperty.Groups["name"].Value;
				oProperties.Add(new KeyValuePair<string, string>(strName, oProperty.Groups["type"].Value));
				if (Regex.IsMatch(oProperty.Groups["qualifiers"].Value, @"\bkey\b", RegexOptions.IgnoreCase))
					oKeys.Add(strName);
				nPos = oProperty.Index + oProperty.Length;
			}
			Repository.DefineClass(strNamespace, strClass, oProperties, oKeys);
		}
	}
}
