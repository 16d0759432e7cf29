using System;
using System.Collections.Generic;
using Galtarix.IDorvolinVariables;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Galtarix.MacroInfo
{
	/// <summary>
	/// All instances share the static tables in MainModule, so clearing or adding through one
	/// instance changes what every other instance sees.
	/// </summary>
	public class MacroInfo : IMacroInfo
	{
		public void ClearExistingMacros()
		{
			MainModule.ClearMacros();
		}

		public void AddLocalizedMacro(int lStringResource, string strLocalizedName, int lFlags, int lType, string strUniversalName)
		{
			// MainModule.AddMacro uses Dictionary.Add, so a localized or universal name that is
			// already present throws ArgumentException, with the entry already partly registered.
			MainModule.AddMacro(lStringResource, strLocalizedName, lFlags, lType, strUniversalName);
		}

		public void Reset()
		{
			// Clearing first is required; AddMacros on its own would throw on the first name that
			// is already present.
			MainModule.ClearMacros();
			MainModule.AddMacros();
		}

		/// <summary>
		/// this does the format of the macro and what fields should be searched used by IMagefilter etc to validate a macro
		/// I need to search either the name or the Resource ID
		/// </summary>
		public SortedDictionary<string, IMacroEntry> EntryCollection => MainModule.macroEntryCollection;

		/// <summary>
		/// We are going to assume all clients can work in this way { and } this may be
		/// tried to be localized but it is more of a programmer constant character
		/// </summary>
		public string StartDelimiter => "{";

		public string EndDelimiter => "}";

		/// <summary>
		/// this doesn't really have to be a $ it is what they
		/// want to use to differentiate a batch field from
		/// other macros
		/// </summary>
		public string BatchFieldDelimiter => "$";

		/// <summary>
		/// This is the localized language that this client is using.
		/// This will be used to force the grid into the language of this
		/// client.
		/// </summary>
		public string LocalizationID
		{
			// The resource for ID_MACRO_BATCH_INDEX_ID is read in the current UI culture, not in
			// oSelectedLanguage, so this reports the language of the resources the thread will
			// load.
			get
			{
				// This way we are sure that we are not trying to look up a resource
				// that is not really there
				return Strings.UCase(My.Resources.Resources.ResourceManager.GetString("str" + Conversions.ToString(Resource.ID_MACRO_BATCH_INDEX_ID)));
			}
		}

		/// <summary>
		/// This is the universal english language that this client is using to
		/// work with the new and old clients.
		/// </summary>
		public bool IsUniversalLanguage
		{
			get
			{
				// The comparison is case-insensitive, so it compares with the English text of the
				// same resource. Any culture whose resource still holds the English text counts as
				// universal.
				if (Strings.StrComp(LocalizationID, Strings.UCase("Validation Operator's Station ID"), CompareMethod.Text) == 0)
				{
					// this is the english title by the way that is being used to name the 
					// batch field.
					return true;
				}
				else
				{
					return false;
				}
			}
		}

		/// <summary>
		/// This sub looks for the macros inside the text with the start and end
		/// delimiters and then translates any it finds and converts them.
		/// </summary>
		public bool TranslateToUniversal(ref string strText)
		{
			// just call the generic one
			return TranslateMacroWithDelimitersToUniversal(ref strText);
		}

		public bool TranslateToLocal(ref string strText)
		{
			// just call the generic one
			return TranslateMacroWithDelimitersToLocal(ref strText);
		}

		/// <summary>
		/// This takes the text and translates it to the universal english
		/// that all the macros should look like.
		/// </summary>
		public string TranslateMacroToUniversal(string strText)
		{
			// The lookup ignores case, so "batch id" and "BATCH ID" both map to "Batch ID". An
			// unknown name comes back unchanged, which lets batch and environment fields pass
			// through.
			if (MainModule.searchToUniversalName.ContainsKey(strText))
			{
				return MainModule.searchToUniversalName[strText];
			}
			else
			{
				return strText;
			}
		}

		public string TranslateMacroToLocal(string strText)
		{
			// Each universal name maps only to the name in the selected language; names from other
			// installed languages can be translated to universal but never back.
			if (MainModule.universalToSearchName.ContainsKey(strText))
			{
				return MainModule.universalToSearchName[strText];
			}
			else
			{
				return strText;
			}
		}

		/// <summary>
		/// InStr and Mid are one-based, and 0 means not found. Text outside braces is copied
		/// unchanged, and the return value is true once any brace pair has been processed, even if
		/// its name was not known. For "a{Batch ID}b" the loop copies "a", rewrites "{Batch ID}",
		/// then copies "b". A "{" with no later "}" makes the remainder be copied as it stands.
		/// </summary>
		public bool TranslateMacroWithDelimitersToUniversal(ref string strText)
		{
			bool bReturn;
			int n, nStart;
			string strReturn = string.Empty;

			bReturn = false;
			// With no "{" at all, strText is left untouched and false is returned.
			nStart = Strings.InStr(strText, StartDelimiter, CompareMethod.Binary);
			if (nStart != 0)
			{
				while (!string.IsNullOrEmpty(strText))
				{
					if (nStart != 1)
					{
						if (nStart == 0)
						{
							// copy to end of string and bail
							strReturn += strText;
							break;
						}
						else
						{
							// only copy the first part
							n = Strings.Len(strText);
							strReturn += Strings.Left(strText, nStart - 1);
							strText = Strings.Right(strText, n - (nStart - 1));
						}
					}

					nStart = Strings.InStr(strText, EndDelimiter, CompareMethod.Binary);
					if (nStart != 0)
					{
						// strip the delimiters off and translate it if appropriate
						// call the sub to the get text between the {} not including them
						string strTemp = Strings.Trim(Strings.Mid(strText, 2, nStart - 2));
						n = Strings.Len(strText);
						// copy left ignore others
						strReturn = strReturn + "{" + TranslateMacroToUniversal(strTemp) + "}";
						bReturn = true;
						// now trim off the second } if possible
						if (nStart >= n)
						{
							break;
						}
						else
						{
							// for those other characters past the }
							strText = Strings.Right(strText, n - nStart);
						}
					}
					else
					{
						// just add the other
						strReturn += strText;
						break;
					}

					nStart = Strings.InStr(strText, StartDelimiter, CompareMethod.Binary);
				}

				strText = strReturn;
			}

			return bReturn;
		}

		/// <summary>
		/// This mirrors TranslateMacroWithDelimitersToUniversal step for step; any change to the
		/// parsing belongs in both.
		/// </summary>
		public bool TranslateMacroWithDelimitersToLocal(ref string strText)
		{
			bool bReturn;
			int n, nStart;
			string strReturn = string.Empty;

			bReturn = false;
			nStart = Strings.InStr(strText, StartDelimiter, CompareMethod.Binary);
			if (nStart != 0)
			{
				while (!string.IsNullOrEmpty(strText))
				{
					if (nStart != 1)
					{
						if (nStart == 0)
						{
							// copy to end of string and bail
							strReturn += strText;
							break;
						}
						else
						{
							// only copy the first part
							n = Strings.Len(strText);
							strReturn += Strings.Left(strText, nStart - 1);
							strText = Strings.Right(strText, n - (nStart - 1));
						}
					}

					nStart = Strings.InStr(strText, EndDelimiter, CompareMethod.Binary);
					if (nStart != 0)
					{
						// strip the delimiters off and translate it if appropriate
						// call the sub to the get text between the {} not including them
						string strTemp = Strings.Trim(Strings.Mid(strText, 2, nStart - 2));
						n = Strings.Len(strText);
						// copy left ignore others
						strReturn = strReturn + "{" + TranslateMacroToLocal(strTemp) + "}";
						bReturn = true;
						// now trim off the second } if possible
						if (nStart >= n)
						{
							break;
						}
						else
						{
							// for those other characters past the }
							strText = Strings.Right(strText, n - nStart);
						}
					}
					else
					{
						// just add the other
						strReturn += strText;
						break;
					}

					nStart = Strings.InStr(strText, StartDelimiter, CompareMethod.Binary);
				}

				strText = strReturn;
			}

			return bReturn;
		}
	}
}
