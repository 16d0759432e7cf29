using System;
using System.Globalization;
using System.IO;
using System.Threading;
using Microsoft.Win32;

namespace Galtarix.RENLETEC.Configuration
{
	/// <summary>
	/// The suite's settings as seen through an instance.
	/// </summary>
	public interface IAscentInfo
	{
		string ServerPath { get; }
		string LocalPath { get; }
		string CultureInfoName { get; }
		string[] AvailableLanguages();
		object GetRegistrySetting(string strSetting, object oDefaultValue, bool bCurrentUserKey);
	}

	/// <summary>
	/// Reads the suite's settings from HKLM\Software\Galtarix Image Products\Ascent Capture\3.0
	/// (per-user settings from HKCU\Software\Galtarix Image Products\Ascent Capture).
	/// </summary>
	public class AscentInfo : IAscentInfo
	{
		private const string cm_strACHKCU = @"Software\Galtarix Image Products\Ascent Capture";
		private const string cm_strACHKLM = @"Software\Galtarix Image Products\Ascent Capture\3.0";
		private const string cm_strServerPath = "ServerPath";
		private const string cm_strLocalPath = "LocalPath";
		private const string cm_strExePath = "ExePath";
		private const string cm_strStationID = "StationID";
		private const string cm_strLanguageKey = "CIName";
		private const string cm_strPreviousLanguageKey = "PreviousLanguage";
		private const string cm_strLanguagesKey = "Languages";
		private const string cm_strDefaultCultureInfoName = "en";

		/// <summary>
		/// The instance of the suite this process serves (1 is the default instance).
		/// </summary>
		public static int InstanceID { get; set; } = 1;

		/// <summary>The HKLM key path of the suite's settings.</summary>
		public static string AscentHKLM
		{
			get { return cm_strACHKLM; }
		}

		public static string ServerPath
		{
			get { return (string)GetRegistrySetting(cm_strServerPath, string.Empty, false); }
		}

		public static string LocalPath
		{
			get { return (string)GetRegistrySetting(cm_strLocalPath, string.Empty, false); }
		}

		public static string ExePath
		{
			get { return (string)GetRegistrySetting(cm_strExePath, string.Empty, false); }
		}

		/// <summary>The station's name: the StationID setting, else the machine name.</summary>
		public static string StationIDRaw
		{
			get
			{
				string strStationID = Convert.ToString(GetRegistrySetting(cm_strStationID, string.Empty, false));
				return string.IsNullOrEmpty(strStationID) ? Environment.MachineName : strStationID;
			}
		}

		/// <summary>The station's name, with the instance number for instances above 1.</summary>
		public static string StationID
		{
			get { return InstanceID > 1 ? StationIDRaw + "-" + InstanceID : StationIDRaw; }
		}

		public static object GetRegistrySetting(string strSetting, object oDefaultValue = null, bool bCurrentUserKey = false)
		{
			return GetSubKeyValue(null, strSetting, oDefaultValue, bCurrentUserKey);
		}

		public static void SetRegistrySetting(string strSetting, object oValue, bool bCurrentUserKey)
		{
			SetSubKeyValue(null, strSetting, oValue, bCurrentUserKey);
		}

		public static object GetSubKeyValue(string strSubKey, string strValueName, bool bCurrentUserKey)
		{
			return GetSubKeyValue(strSubKey, strValueName, null, bCurrentUserKey);
		}

		private static object GetSubKeyValue(string strSubKey, string strValueName, object oDefaultValue, bool bCurrentUserKey)
		{
			object oRetValue = oDefaultValue;
			using (RegistryKey rkSubKey = OpenAscentSubKey(strSubKey, bCurrentUserKey, false))
			{
				if (rkSubKey != null)
				{
					oRetValue = rkSubKey.GetValue(strValueName, oDefaultValue);
				}
			}
			return oRetValue;
		}

		public static void SetSubKeyValue(string strSubKey, string strValueName, object oValue, bool bCurrentUserKey)
		{
			using (RegistryKey rkSubKey = OpenAscentSubKey(strSubKey, bCurrentUserKey, true))
			{
				rkSubKey.SetValue(strValueName, oValue);
			}
		}

		/// <summary>
		/// The language entries listed under the Languages subkey of the HKLM key, each an XML
		/// element such as &lt;Language id="de"/&gt;.
		/// </summary>
		string[] IAscentInfo.AvailableLanguages()
		{
			using (RegistryKey rkSubKey = OpenAscentSubKey(cm_strLanguagesKey, false, false))
			{
				if (rkSubKey == null)
				{
					return new string[0];
				}
				string[] astrNames = rkSubKey.GetValueNames();
				string[] astrLanguages = new string[astrNames.Length];
				for (int i = 0; i < astrNames.Length; i++)
				{
					astrLanguages[i] = Convert.ToString(rkSubKey.GetValue(astrNames[i]));
				}
				return astrLanguages;
			}
		}

		/// <summary>
		/// Sets only CurrentUICulture. An empty name, or one CultureInfo rejects, leaves the
		/// thread's culture unchanged.
		/// </summary>
		public static void SetThreadUILanguage(Thread oThread)
		{
			string strLanguage = GetCultureInfoName();
			try
			{
				if (!string.IsNullOrEmpty(strLanguage))
				{
					oThread.CurrentUICulture = new CultureInfo(strLanguage);
				}
			}
			catch (ArgumentException)
			{
			}
		}

		/// <summary>
		/// Lookup order: CIName in HKCU, then CIName in HKLM, then PreviousLanguage in HKLM. Any
		/// name other than "en" needs a matching folder under ExePath, or the UI language of the
		/// system is tried instead, from specific to neutral, down to "en".
		/// </summary>
		public static string GetCultureInfoName()
		{
			string strCultureInfoName = Convert.ToString(GetRegistrySetting(cm_strLanguageKey, string.Empty, true));
			if (string.IsNullOrEmpty(strCultureInfoName))
			{
				strCultureInfoName = Convert.ToString(GetRegistrySetting(cm_strLanguageKey, string.Empty, false));
			}
			if (string.IsNullOrEmpty(strCultureInfoName))
			{
				strCultureInfoName = Convert.ToString(GetRegistrySetting(cm_strPreviousLanguageKey, string.Empty, false));
			}
			if (cm_strDefaultCultureInfoName.Equals(strCultureInfoName, StringComparison.OrdinalIgnoreCase))
			{
				return strCultureInfoName;
			}
			if (string.IsNullOrEmpty(strCultureInfoName) || !Directory.Exists(Path.Combine(ExePath, strCultureInfoName)))
			{
				CultureInfo oCultureInfo = CultureInfo.CurrentUICulture;
				strCultureInfoName = cm_strDefaultCultureInfoName;
				while (!string.IsNullOrEmpty(oCultureInfo.Name))
				{
					if (cm_strDefaultCultureInfoName.Equals(oCultureInfo.Name, StringComparison.OrdinalIgnoreCase)
						|| Directory.Exists(Path.Combine(ExePath, oCultureInfo.Name)))
					{
						strCultureInfoName = oCultureInfo.Name;
						break;
					}
					oCultureInfo = oCultureInfo.Parent;
				}
			}
			return strCultureInfoName;
		}

		private static RegistryKey OpenAscentSubKey(string strSubKey, bool bCurrentUserKey, bool bWriteable)
		{
			string strRoot = bCurrentUserKey ? cm_strACHKCU : cm_strACHKLM;
			string strKey = string.IsNullOrEmpty(strSubKey) ? strRoot : strRoot + "\\" + strSubKey.Trim('\\', ' ');
			RegistryKey oHive = bCurrentUserKey ? Registry.CurrentUser : Registry.LocalMachine;
			RegistryKey rkSubKey = oHive.OpenSubKey(strKey, bWriteable);
			if (bWriteable && rkSubKey == null)
			{
				rkSubKey = oHive.CreateSubKey(strKey);
			}
			return rkSubKey;
		}

		string IAscentInfo.ServerPath { get { return ServerPath; } }
		string IAscentInfo.LocalPath { get { return LocalPath; } }
		string IAscentInfo.CultureInfoName { get { return GetCultureInfoName(); } }
		object IAscentInfo.GetRegistrySetting(string strSetting, object oDefaultValue, bool bCurrentUserKey)
		{
			return GetRegistrySetting(strSetting, oDefaultValue, bCurrentUserKey);
		}
	}

	/// <summary>
	/// The colour theme of the suite's windows: ThemeID in HKCU, the form background of a
	/// theme (0x00BBGGRR) under Themes\&lt;id&gt; in HKLM.
	/// </summary>
	public static class ThemeInfo
	{
		private const string cm_strThemeID = "ThemeID";
		private const string cm_strThemesKey = "Themes";
		private const string cm_strFormBackground = "FormBackground";
		private const int cm_nDefaultThemeID = 1;

		public static int GetThemeID()
		{
			return Convert.ToInt32(AscentInfo.GetRegistrySetting(cm_strThemeID, cm_nDefaultThemeID, true));
		}

		public static int GetFormBackground(int nThemeID)
		{
			object oValue = AscentInfo.GetSubKeyValue(cm_strThemesKey + "\\" + nThemeID, cm_strFormBackground, false);
			if (oValue == null)
			{
				System.Drawing.Color oColor = System.Drawing.SystemColors.Control;
				return oColor.R | (oColor.G << 8) | (oColor.B << 16);
			}
			return Convert.ToInt32(oValue);
		}
	}
}
