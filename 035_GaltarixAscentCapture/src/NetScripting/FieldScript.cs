using System;
using System.Reflection;
using System.Resources;
using System.Globalization;
using System.Threading;
using Galtarix.Capture.CaptureModule.InteropServices;
using Galtarix.AscentCapture.Scripting;

namespace Galtarix.AscentCapture.NetScripting
{
	/// <summary>
	/// Default .Net managed validation field script.
	/// </summary>
	public partial class FieldScript
	{
		/// <summary>
		/// sql types for field values.
		/// </summary>
		private enum SqlType
		{
			/// <summary>
			/// The numbers follow the SQL type codes returned by the field's SqlType property; 11
			/// has no entry, and types not listed here get no formatting or validation.
			/// </summary>
			SqlChar = 1,
			SqlNumeric = 2,
			SqlDecimal = 3,
			SqlInteger = 4,
			SqlSmallInteger = 5,
			SqlFloat = 6,
			SqlReal = 7,
			SqlDouble = 8,
			SqlDate = 9,
			SqlTime = 10,
			SqlVarChar = 12
		}

		/// <summary>
		/// invalid date error message.
		/// </summary>
		private string cm_strInvalidDate = "IDS_Invalid_Date";

		/// <summary>
		/// invalid length error message.
		/// </summary>
		private string cm_strInvalidLength = "IDS_Invalid_Length";

		/// <summary>
		/// invalid number error message.
		/// </summary>
		private string cm_strInvalidNumber = "IDS_Invalid_Number";

		/// <summary>
		/// invalid time error message.
		/// </summary>
		private string cm_strInvalidTime = "IDS_Invalid_Time";

		/// <summary>
		/// Get initialized with Document Validation application enum only.
		/// </summary>
		[Obfuscation(Exclude = true)]
		private ApplicationEnum m_eApplication = ApplicationEnum.Validation;

		/// <summary>
		/// User ID set from Ascent Capture, can be blank.
		/// </summary>
		[Obfuscation(Exclude = true)]
		private String m_strUserID = "";

		/// <summary>
		/// Locale name, such as en-us or fr-fr. set from Ascent Capture.
		/// </summary>
		[Obfuscation(Exclude = true)]
		private String m_strLocaleName = "";

		/// <summary>
		/// index field
		/// </summary>
		[Obfuscation(Exclude = true)]
		private IIndexField m_oIndexField;

		/// <summary>
		/// batch field
		/// </summary>
		[Obfuscation(Exclude = true)]
		private IBatchField m_oBatchField;

		/// <summary>
		/// Field formatting event.
		/// </summary>
		public event FormatFieldEventHandler FieldFormatting;

		/// <summary>
		/// Field post processing event.
		/// </summary>
		public event PostFieldEventHandler FieldPostProcessing;

		/// <summary>
		/// Field pre processing event.
		/// </summary>
		public event PreFieldEventHandler FieldPreProcessing;

		/// <summary>
		/// default field script.
		/// </summary>
		private FieldScript _defaultScript = null;

		/// <summary>
		/// Application where the script is running.
		/// </summary>
		public ApplicationEnum Application
		{
			get { return m_eApplication; }
		}

		/// <summary>
		/// Ascent Capture User ID, could be empty.
		/// </summary>
		public String UserID
		{
			get { return m_strUserID; }
		}

		/// <summary>
		/// Thread culture name
		/// </summary>
		public String LocaleName
		{
			get { return m_strLocaleName; }
		}

		/// <summary>
		/// Gets the index field.
		/// </summary>
		public IIndexField IndexField
		{
			get { return m_oIndexField; }
		}

		/// <summary>
		/// Gets the batch field.
		/// </summary>
		public IBatchField BatchField
		{
			get { return m_oBatchField; }
		}

		/// <summary>
		/// Default field formatting.
		/// </summary>
		public string DefaultFieldFormatting()
		{
			string strValue;
			int nType;

			// The batch field takes priority; the index field is used only when no batch field is
			// set, so one of the two must be non-null.
			if (m_oBatchField != null)
			{
				strValue = m_oBatchField.Value;
				nType = m_oBatchField.SqlType;
			}
			else
			{
				strValue = m_oIndexField.Value;
				nType = m_oIndexField.SqlType;
			}

			// The formatted string is returned and not written back to the field; types not listed
			// pass through unchanged, and failed parses keep the raw text.
			switch (nType)
			{
				case (int)SqlType.SqlDate:
					// specific processing depending on field value SQL type.
					FormatDate(ref strValue);
					break;
				// Numeric and decimal share one path that uses the field's precision and scale.
				case (int)SqlType.SqlNumeric:
				case (int)SqlType.SqlDecimal:
					if (m_oBatchField != null)
					{
						FormatDecimal(ref strValue, m_oBatchField.NumericPrecision, m_oBatchField.NumericScale);
					}
					else
					{
						FormatDecimal(ref strValue, m_oIndexField.NumericPrecision, m_oIndexField.NumericScale);
					}
					break;
				case (int)SqlType.SqlDouble:
				case (int)SqlType.SqlFloat:
					FormatDouble(ref strValue);
					break;
				case (int)SqlType.SqlInteger:
					FormatInteger(ref strValue);
					break;
				case (int)SqlType.SqlReal:
					FormatReal(ref strValue);
					break;
				case (int)SqlType.SqlSmallInteger:
					FormatSmallInteger(ref strValue);
					break;
				case (int)SqlType.SqlTime:
					// specific processing depending on field value SQL type.
					FormatTime(ref strValue);
					break;
			}

			return strValue;
		}

		/// <summary>
		/// Default field post processing.
		/// </summary>
		public void DefaultFieldPostProcessing()
		{
			// When a default script is set, work is delegated to it and this instance's own checks
			// are skipped.
			if (_defaultScript != null)
			{
				if (m_oBatchField != null)
				{
					_defaultScript.RaiseFieldPostProcessingEvent(m_oBatchField, m_oBatchField.Value);
				}
				else
				{
					_defaultScript.RaiseFieldPostProcessingEvent(m_oIndexField, m_oIndexField.Value);
				}
			}
			else
			{
				// Error texts are localized through the resource manager, with the message keys
				// held in the cm_str fields.
				ResourceManager oResourceManager = ScriptInterfaceRes.ResourceManager;
				string strValue, strInvalidData;
				// Stays 0 for non-text types; only char and varchar read the field length.
				int nMaxLength = 0;
				int nType;

				if (m_oBatchField != null)
				{
					strValue = m_oBatchField.Value;
					nType = m_oBatchField.SqlType;
					if ((nType == (int)SqlType.SqlChar) || (nType == (int)SqlType.SqlVarChar))
					{
						nMaxLength = m_oBatchField.Length;
					}
				}
				else
				{
					strValue = m_oIndexField.Value;
					nType = m_oIndexField.SqlType;
					if ((nType == (int)SqlType.SqlChar) || (nType == (int)SqlType.SqlVarChar))
					{
						nMaxLength = m_oIndexField.Length;
					}
				}

				switch (nType)
				{
					case (int)SqlType.SqlChar:
					case (int)SqlType.SqlVarChar:
						{
							// specific processing depending on field value SQL type.
							if (!ValidateVarChar(ref strValue, nMaxLength))
							{
								// The length resource holds a format placeholder filled with the
								// maximum length, for example 10 for a ten-character field.
								String strUnformattedValue = oResourceManager.GetString(cm_strInvalidLength);
								String strErrorstring = String.Format(strUnformattedValue, nMaxLength);
								// The throw happens before the write-back below, so a rejected
								// value leaves the field untouched.
								throw new ValidationErrorException(strErrorstring);
							}
						}
						break;
					case (int)SqlType.SqlDate:
						{
							// specific processing depending on field value SQL type.
							if (!ValidateDate(ref strValue))
							{
								throw new ValidationErrorException(oResourceManager.GetString(cm_strInvalidDate));
							}
						}
						break;
					case (int)SqlType.SqlNumeric:
					case (int)SqlType.SqlDecimal:
						{
							bool IsValid;
							if (m_oBatchField != null)
							{
								IsValid = ValidateDecimal(ref strValue, m_oBatchField.NumericPrecision, m_oBatchField.NumericScale);
							}
							else
							{
								IsValid = ValidateDecimal(ref strValue, m_oIndexField.NumericPrecision, m_oIndexField.NumericScale);
							}
							if (!IsValid)
							{
								throw new ValidationErrorException(oResourceManager.GetString(cm_strInvalidNumber));
							}
						}
						break;
					case (int)SqlType.SqlFloat:
					case (int)SqlType.SqlDouble:
						{
							// specific processing depending on field value SQL type.
							if (!ValidateDouble(ref strValue))
							{
								throw new ValidationErrorException(oResourceManager.GetString(cm_strInvalidNumber));
							}
						}
						break;
					case (int)SqlType.SqlInteger:
						{
							// specific processing depending on field value SQL type.
							if (!ValidateInteger(ref strValue))
							{
								throw new ValidationErrorException(oResourceManager.GetString(cm_strInvalidNumber));
							}
						}
						break;
					case (int)SqlType.SqlReal:
						{
							// specific processing depending on field value SQL type.
							if (!ValidateReal(ref strValue))
							{
								throw new ValidationErrorException(oResourceManager.GetString(cm_strInvalidNumber));
							}
						}
						break;
					case (int)SqlType.SqlSmallInteger:
						{
							// specific processing depending on field value SQL type.
							if (!ValidateSmallInteger(ref strValue))
							{
								throw new ValidationErrorException(oResourceManager.GetString(cm_strInvalidNumber));
							}
						}
						break;
					case (int)SqlType.SqlTime:
						{
							// specific processing depending on field value SQL type.
							if (!ValidateTime(ref strValue))
							{
								throw new ValidationErrorException(oResourceManager.GetString(cm_strInvalidTime));
							}
						}
						break;
				}

				// The normalized value is written back only after every check passed; for char and
				// varchar it is the unchanged input.
				if (m_oBatchField != null)
				{
					m_oBatchField.Value = strValue;
				}
				else
				{
					m_oIndexField.Value = strValue;
				}
			}
		}

		/// <summary>
		/// format a decimal.
		/// </summary>
		/// <param name="strValue">Value.</param>
		/// <param name="nPrecision">Precision.</param>
		/// <param name="nScale">Scale.</param>
		/// <returns>True if formating is successful.</returns>
		[Obfuscation(Exclude = true)]
		private static bool FormatDecimal(ref string strValue, int nPrecision, int nScale)
		{
			// Returns false and leaves strValue unchanged when parsing or the precision and scale
			// check fails.
			bool bFormatted = false;
			decimal decValue;
			// try to parse decimal
			if (Decimal.TryParse(strValue, out decValue))
			{
				bFormatted = VerifyPrecisionAndScale(decValue, nPrecision, nScale);
				if (bFormatted)
				{
					// With scale 0 no rounding is applied; the N format with zero decimal digits
					// then rounds for display.
					if (nScale > 0)
					{
						decValue = Math.Round(decValue, nScale);
					}
					NumberFormatInfo oNumberFormatInfo = GetNumberFormatInfo(nScale);
					// N adds group separators, for example 1234.5 with scale 2 shows as 1,234.50
					// under en-US.
					strValue = decValue.ToString("N", oNumberFormatInfo);
				}
			}
			return bFormatted;
		}

		/// <summary>
		/// format a double.
		/// </summary>
		/// <param name="strValue">Value.</param>
		/// <returns>True if formating is successful.</returns>
		[Obfuscation(Exclude = true)]
		private static bool FormatDouble(ref string strValue)
		{
			bool bFormatted = false;
			double dValue;
			// try to parse double
			if (Double.TryParse(strValue, out dValue))
			{
				// Re-emits the number in the current culture's default format, for example 1.50
				// becomes 1.5.
				strValue = dValue.ToString();
				bFormatted = true;
			}
			return bFormatted;
		}

		/// <summary>
		/// format a float.
		/// </summary>
		/// <param name="strValue">Value.</param>
		/// <returns>True if formating is successful.</returns>
		[Obfuscation(Exclude = true)]
		private static bool FormatReal(ref string strValue)
		{
			bool bFormatted = false;
			float fValue;
			// try to parse float
			if (Single.TryParse(strValue, out fValue))
			{
				// A float holds about 7 significant digits, so longer inputs come back rounded.
				strValue = fValue.ToString();
				bFormatted = true;
			}
			return bFormatted;
		}

		/// <summary>
		/// format a integer.
		/// </summary>
		/// <param name="strValue">Value.</param>
		/// <returns>True if formating is successful.</returns>
		[Obfuscation(Exclude = true)]
		private static bool FormatInteger(ref string strValue)
		{
			// Int32.TryParse rejects values outside the int range and group separators, so those
			// fail and keep their text.
			bool bFormatted = false;
			int nValue;
			// try to parse int
			if (Int32.TryParse(strValue, out nValue))
			{
				NumberFormatInfo oNumberFormatInfo = GetNumberFormatInfo(0);
				// Zero decimal digits, so 1234 shows as 1,234 under en-US.
				strValue = nValue.ToString("N", oNumberFormatInfo);
				bFormatted = true;
			}
			return bFormatted;
		}

		/// <summary>
		/// format a small integer.
		/// </summary>
		/// <param name="strValue">Value.</param>
		/// <returns>True if formating is successful.</returns>
		[Obfuscation(Exclude = true)]
		private static bool FormatSmallInteger(ref string strValue)
		{
			bool bFormatted = false;
			short sValue;
			// try to parse small int
			if (Int16.TryParse(strValue, out sValue))
			{
				NumberFormatInfo oNumberFormatInfo = GetNumberFormatInfo(0);
				strValue = sValue.ToString("N", oNumberFormatInfo);
				bFormatted = true;
			}
			return bFormatted;
		}

		/// <summary>
		/// format a date.
		/// </summary>
		/// <param name="strValue">Value.</param>
		/// <returns>True if formating is successful.</returns>
		[Obfuscation(Exclude = true)]
		private static bool FormatDate(ref string strValue)
		{
			bool bFormatted = false;
			DateTime tValue;
			// try to parse date using local settings
			if (DateTime.TryParse(strValue, out tValue))
			{
				// short date format
				strValue = tValue.ToShortDateString();
				bFormatted = true;
			}
			return bFormatted;
		}

		/// <summary>
		/// format a time.
		/// </summary>
		/// <param name="strValue">Value.</param>
		/// <returns>True if formating is successful.</returns>
		[Obfuscation(Exclude = true)]
		private static bool FormatTime(ref string strValue)
		{
			bool bFormatted = false;
			DateTime tValue;
			// try to parse time using local settings
			if (DateTime.TryParse(strValue, out tValue))
			{
				// long time format
				strValue = tValue.ToLongTimeString();
				bFormatted = true;
			}
			return bFormatted;
		}

		/// <summary>
		/// validate a decimal.
		/// </summary>
		/// <param name="strValue">Value.</param>
		/// <param name="nPrecision">Precision.</param>
		/// <param name="nScale">Scale.</param>
		/// <returns>True if valid.</returns>
		[Obfuscation(Exclude = true)]
		private static bool ValidateDecimal(ref string strValue, int nPrecision, int nScale)
		{
			bool bValid = false;
			decimal decValue;
			// try to parse decimal
			if (Decimal.TryParse(strValue, out decValue))
			{
				// Parse success alone is not enough; the digit count must also fit the column's
				// precision and scale.
				bValid = VerifyPrecisionAndScale(decValue, nPrecision, nScale);
				if (bValid)
				{
					NumberFormatInfo oNumberFormatInfo = GetNumberFormatInfo(nScale);
					// F omits group separators, so the stored value is plain, for example 1234.50
					// for scale 2.
					strValue = decValue.ToString("F", oNumberFormatInfo);
				}
			}
			return bValid;
		}

		/// <summary>
		/// validate a double.
		/// </summary>
		/// <param name="strValue">Field value.</param>
		/// <returns>True if valid.</returns>
		[Obfuscation(Exclude = true)]
		private static bool ValidateDouble(ref string strValue)
		{
			bool bValid = false;
			double dValue;
			// try to parse double
			if (Double.TryParse(strValue, out dValue))
			{
				strValue = dValue.ToString();
				bValid = true;
			}
			return bValid;
		}

		/// <summary>
		/// validate a float.
		/// </summary>
		/// <param name="strValue">Field value.</param>
		/// <returns>True if valid.</returns>
		[Obfuscation(Exclude = true)]
		private static bool ValidateReal(ref string strValue)
		{
			bool bValid = false;
			float fValue;
			// try to parse float
			if (Single.TryParse(strValue, out fValue))
			{
				strValue = fValue.ToString();
				bValid = true;
			}
			return bValid;
		}

		/// <summary>
		/// validate an integer.
		/// </summary>
		/// <param name="strValue">Field value.</param>
		/// <returns>True if valid.</returns>
		[Obfuscation(Exclude = true)]
		private static bool ValidateInteger(ref string strValue)
		{
			bool bValid = false;
			int nValue;
			// try to parse int
			if (Int32.TryParse(strValue, out nValue))
			{
				// Stored without group separators, unlike the formatted display string.
				strValue = nValue.ToString();
				bValid = true;
			}
			return bValid;
		}

		/// <summary>
		/// validate a small integer.
		/// </summary>
		/// <param name="strValue">Field value.</param>
		/// <returns>True if valid.</returns>
		[Obfuscation(Exclude = true)]
		private static bool ValidateSmallInteger(ref string strValue)
		{
			bool bValid = false;
			short sValue;
			// try to parse small int
			if (Int16.TryParse(strValue, out sValue))
			{
				strValue = sValue.ToString();
				bValid = true;
			}
			return bValid;
		}

		/// <summary>
		/// Validate a date.
		/// </summary>
		/// <param name="strValue">Value.</param>
		/// <returns>True if valid.</returns>
		[Obfuscation(Exclude = true)]
		private static bool ValidateDate(ref string strValue)
		{
			// Validation and formatting share the same logic, so the stored date uses the
			// culture's short date format.
			return FormatDate(ref strValue);
		}

		/// <summary>
		/// Validate a time.
		/// </summary>
		/// <param name="strValue">Value.</param>
		/// <returns>True if valid.</returns>
		[Obfuscation(Exclude = true)]
		private static bool ValidateTime(ref string strValue)
		{
			bool bValid = false;
			DateTime tValue;
			// try to parse time using local settings
			if (DateTime.TryParse(strValue, out tValue))
			{
				// long time format
				strValue = tValue.ToString("HH:mm:ss");
				bValid = true;
			}
			return bValid;
		}

		/// <summary>
		/// Validate a varchar.
		/// </summary>
		/// <param name="strValue">Value.</param>
		/// <returns>True if varchar is valid.</returns>
		[Obfuscation(Exclude = true)]
		private static bool ValidateVarChar(ref string strValue, int nMaxLength)
		{
			// Only the length is checked; an empty string always passes.
			bool bValid = true;
			// strValue must be non-null here or Length throws.
			if (strValue.Length > nMaxLength)
			{
				bValid = false;
			}
			return bValid;
		}

		/// <summary>
		/// Get number format information.
		/// </summary>
		/// <param name="nDecimalDigits">Scale.</param>
		/// <returns>Number format information.</returns>
		private static NumberFormatInfo GetNumberFormatInfo(int nDecimalDigits)
		{
			// A fresh culture from the LCID is used because the current culture's NumberFormat may
			// be read-only and setting digits on it would throw.
			CultureInfo oCultureInfo = new CultureInfo(CultureInfo.CurrentCulture.LCID);
			NumberFormatInfo oNumberFormatInfo = oCultureInfo.NumberFormat;
			oNumberFormatInfo.NumberDecimalDigits = nDecimalDigits;
			return oNumberFormatInfo;
		}

		/// <summary>
		/// Verify if value format is compliant with precision and scale.
		/// </summary>
		/// <param name="nValue">Value.</param>
		/// <param name="nPrecision">Precision.</param>
		/// <param name="nScale">Scale.</param>
		/// <returns>True if value format is compliant with precision and scale.</returns>
		private static bool VerifyPrecisionAndScale(decimal nValue, int nPrecision, int nScale)
		{
			// Uses the current culture's separator, matching how ToString below renders the
			// decimal.
			string strDecimalSep = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator;
			// Abs removes the minus sign so it is not counted as an integral digit.
			string[] strSplit = System.Math.Abs(nValue).ToString().Split(new string[] { strDecimalSep }, StringSplitOptions.RemoveEmptyEntries);
			// Example: 123.45 with precision 5 and scale 2 gives integral length 3 and scale
			// length 2, which passes.
			int nIntegralPartLength = strSplit[0].Length;
			// Trailing zeros in the decimal count, so 1.50 has scale length 2.
			int nScaleLength = (strSplit.Length == 1) ? 0 : strSplit[1].Length;
			return (nIntegralPartLength <= (nPrecision - nScale)) && (nScaleLength <= nScale);
		}


		/// <summary>
		/// Raise the field formating event.
		/// </summary>
		/// <param name="oFormatFieldEventArgs">Format field event arguments.</param>
		[Obfuscation(Exclude = true)]
		private void RaiseFieldFormattingEvent(FormatFieldEventArgs oFormatFieldEventArgs)
		{
			// A registered handler fully replaces default formatting, which is not run.
			if (FieldFormatting != null)
			{
				FieldFormatting(this, oFormatFieldEventArgs);
			}
			else
			{
				// With no handler the default formatting becomes the args' DisplayValue.
				oFormatFieldEventArgs.DisplayValue = DefaultFieldFormatting();
			}
		}

		/// <summary>
		/// Raise the field post processing event.
		/// </summary>
		/// <param name="oIndexField">Index Field.</param>
		/// <param name="strEnteredValue">Entered value.</param>
		/// <returns>Post field event arguments.</returns>
		[Obfuscation(Exclude = true)]
		private PostFieldEventArgs RaiseFieldPostProcessingEvent(object oIndexField, string strEnteredValue)
		{
			PostFieldEventArgs oPostFieldEventArgs = null;

			// The concrete BatchField type decides the branch; any other object, including null,
			// is cast to IIndexField.
			if (oIndexField != null && oIndexField is BatchField)
			{
				oPostFieldEventArgs = new PostFieldEventArgs((IBatchField)oIndexField, strEnteredValue);
			}
			else
			{
				// The args constructor writes strEnteredValue into the field before any handler
				// runs.
				oPostFieldEventArgs = new PostFieldEventArgs((IIndexField)oIndexField, strEnteredValue);
			}

			if (FieldPostProcessing != null)
			{
				FieldPostProcessing(this, oPostFieldEventArgs);
			}
			else
			{
				// Defaults run only with no subscriber and may throw ValidationErrorException to
				// reject the value.
				DefaultFieldPostProcessing();
			}
			return oPostFieldEventArgs;
		}

		/// <summary>
		/// Raise the field pre processing event.
		/// </summary>
		/// <param name="oIndexField">Index Field.</param>
		/// <returns>Pre field event arguments.</returns>
		[Obfuscation(Exclude = true)]
		private PreFieldEventArgs RaiseFieldPreProcessingEvent(object oIndexField)
		{
			PreFieldEventArgs oPreFieldEventArgs = null;
			if (oIndexField != null && oIndexField is BatchField)
			{
				oPreFieldEventArgs = new PreFieldEventArgs((IBatchField)oIndexField);
			}
			else
			{
				oPreFieldEventArgs = new PreFieldEventArgs((IIndexField)oIndexField);
			}

			// With no handler, SkipMode stays at its default, NoSkip.
			if (FieldPreProcessing != null)
			{
				FieldPreProcessing(this, oPreFieldEventArgs);
			}
			return oPreFieldEventArgs;
		}

        /// <summary>
        /// Override the field formatting event handler.
        /// </summary>
        /// <param name="oFormatFieldEventHandler">Format field event handler.</param>
        [Obfuscation(Exclude = true)]
        private void OverrideFieldFormattingEventHandler(FormatFieldEventHandler oFormatFieldEventHandler)
		{
			// Assignment replaces every existing subscriber rather than adding one.
			FieldFormatting = oFormatFieldEventHandler;
		}

        /// <summary>
        /// Override the field post processing event handler.
        /// </summary>
        /// <param name="oPostFieldEventHandler">Post field event handler.</param>
        [Obfuscation(Exclude = true)]
        private void OverrideFieldPostProcessingEventHandler(PostFieldEventHandler oPostFieldEventHandler)
		{
			// Replaces all post-processing subscribers, so DefaultFieldPostProcessing runs only if
			// null is passed.
			FieldPostProcessing = oPostFieldEventHandler;
		}

        /// <summary>
        /// Override the field pre processing event handler.
        /// </summary>
        /// <param name="oPreFieldEventHandler">Pre field event handler.</param>
        [Obfuscation(Exclude = true)]
        private void OverrideFieldPreProcessingEventHandler(PreFieldEventHandler oPreFieldEventHandler)
		{
			// Passing null removes all pre-processing handlers.
			FieldPreProcessing = oPreFieldEventHandler;
		}
	}

}
