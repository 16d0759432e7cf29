/*
 * Turns a field's raw string into display or storage text chosen by the field's integer SQL type,
 * and raises formatting, pre-processing and post-processing events around that work.
 * DefaultFieldFormatting prefers the BatchField over the IndexField and reads Value and SqlType
 * from it. It then routes the value through a static Format helper. Each helper parses with the
 * current culture and rewrites the string only on success. The Raise methods wrap the field in an
 * args object and call handlers. The formatting and post-processing ones fall back to defaults
 * when no handler exists. The Override methods replace a handler list outright.
 */
using Galtarix.AscentCapture.Scripting;
using Galtarix.AscentCaptureModule;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Threading;

namespace Galtarix.AscentCapture.Scripting
{
    public partial class FieldScript
    {
        /// <summary>
        /// DefaultFieldFormatting casts the raw integer code to this enum. SqlChar, SqlVarChar, the
        /// unlisted 11 and any other code match no case there and leave the value untouched.
        /// </summary>
        private enum SqlType
        {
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
        /// A null delegate here means no subscribers. That makes the formatting and post-processing
        /// raisers use their defaults.
        /// </summary>
        private FormatFieldEventHandler FieldFormattingEvent;
		private PostFieldEventHandler FieldPostProcessingEvent;
		private PreFieldEventHandler FieldPreProcessingEvent;
		private FieldScript _defaultScript;


		private string cm_strInvalidDate = "IDS_Invalid_Date";
		private string cm_strInvalidLength = "IDS_Invalid_Length";
		private string cm_strInvalidNumber = "IDS_Invalid_Number";
		private string cm_strInvalidTime = "IDS_Invalid_Time";

        [Obfuscation(Exclude=true)]
        private ApplicationEnum      m_eApplication = ApplicationEnum.Validation;

        [Obfuscation(Exclude=true)]
        private string               m_strUserID = "";

        [Obfuscation(Exclude=true)]
        private string               m_strLocaleName = "";

        /// <summary>
        /// DefaultFieldFormatting reads this field only when m_oBatchField is null, so at least one
        /// of the two must be set before formatting is requested.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private IndexField           m_oIndexField;

        [Obfuscation(Exclude=true)]
        private BatchField           m_oBatchField;

        public FieldScript()
        {
        }

        // public

        public event FormatFieldEventHandler FieldFormatting
        {
            // Adds the handler without a lock. It combines into a new delegate and publishes it
            // only if the field still holds the value read. If not, it retries with the value
            // another thread wrote. Duplicate adds run the handler twice.
            add { FormatFieldEventHandler prev = FieldFormattingEvent; FormatFieldEventHandler group; do { group = prev; FormatFieldEventHandler trial  = (FormatFieldEventHandler) Delegate.Combine(group, value); prev = Interlocked.CompareExchange(ref FieldFormattingEvent, trial, group); } while (prev != group); }
            // Uses the same retry loop for removal. Only the last matching entry is removed, and
            // removing the final handler leaves null.
            remove { FormatFieldEventHandler prev = FieldFormattingEvent; FormatFieldEventHandler group; do { group = prev; FormatFieldEventHandler trial  = (FormatFieldEventHandler) Delegate.Remove(group, value); prev = Interlocked.CompareExchange(ref FieldFormattingEvent, trial, group); } while (prev != group); }
        }

		public event PostFieldEventHandler FieldPostProcessing
		{
			// Uses the same lock-free add and remove loop as FieldFormatting, for post-processing
			// handlers.
			add { PostFieldEventHandler prev = FieldPostProcessingEvent; PostFieldEventHandler group; do { group = prev; PostFieldEventHandler trial  = (PostFieldEventHandler) Delegate.Combine(group, value); prev = Interlocked.CompareExchange(ref FieldPostProcessingEvent, trial, group); } while (prev != group); }
			remove { PostFieldEventHandler prev = FieldPostProcessingEvent; PostFieldEventHandler group; do { group = prev; PostFieldEventHandler trial  = (PostFieldEventHandler) Delegate.Remove(group, value); prev = Interlocked.CompareExchange(ref FieldPostProcessingEvent, trial, group); } while (prev != group); }
		}
		
		public event PreFieldEventHandler FieldPreProcessing
		{
			// Uses the same lock-free add and remove loop, for pre-processing handlers.
			add { PreFieldEventHandler prev = FieldPreProcessingEvent; PreFieldEventHandler group; do { group = prev; PreFieldEventHandler trial  = (PreFieldEventHandler) Delegate.Combine(group, value); prev = Interlocked.CompareExchange(ref FieldPreProcessingEvent, trial, group); } while (prev != group); }
			remove { PreFieldEventHandler prev = FieldPreProcessingEvent; PreFieldEventHandler group; do { group = prev; PreFieldEventHandler trial  = (PreFieldEventHandler) Delegate.Remove(group, value); prev = Interlocked.CompareExchange(ref FieldPreProcessingEvent, trial, group); } while (prev != group); }
		}

        /// <summary>
        /// Application, UserID and LocaleName start as Validation, empty and empty, and have
        /// getters only.
        /// </summary>
        public ApplicationEnum Application
        {
            get
            {
                return m_eApplication;
            }
        }

        public string UserID
        {
            get
            {
                return m_strUserID;
            }
        }

        public string LocaleName
        {
            get
            {
                return m_strLocaleName;
            }
        }

        /// <summary>
        /// Returns the stored reference as is. DefaultFieldFormatting treats a non-null BatchField
        /// as the one to use.
        /// </summary>
        public IndexField IndexField
        {
            get
            {
                return m_oIndexField;
            }
        }

        public BatchField BatchField
        {
            get
            {
                return m_oBatchField;
            }
        }

        /// <summary>
        /// The helpers' bool results are ignored, so a value that fails to parse or fails the
        /// precision check comes back exactly as stored. Example: a Numeric field with precision 5
        /// and scale 2 holding 123.4 passes and, under comma grouping and point decimals, returns
        /// 123.40. A value of 1234.5 has four integer digits, more than 5 minus 2, and is returned
        /// unchanged.
        /// </summary>
        public string DefaultFieldFormatting()
        {
            string strFormattedValue;

            int nSqlType;

            if (m_oBatchField != null)
            {
                strFormattedValue = m_oBatchField.Value;
                nSqlType = m_oBatchField.SqlType;
            }
            else
            {
                strFormattedValue = m_oIndexField.Value;
                nSqlType = m_oIndexField.SqlType;
            }

            // The cast does not validate the code; unknown values simply fall through every case.
            switch ((SqlType)nSqlType)
            {
                case SqlType.SqlDate:
                    FormatDate(ref strFormattedValue);
                    break;

                case SqlType.SqlDecimal:
                case SqlType.SqlNumeric:
                    // Precision and scale come from the same field that supplied the value and
                    // type, so all inputs share one source.
                    if (m_oBatchField != null)
                    { 
                        FormatDecimal(ref strFormattedValue, m_oBatchField.NumericPrecision, m_oBatchField.NumericScale);
                    }
                    else
                    {
                        FormatDecimal(ref strFormattedValue, m_oIndexField.NumericPrecision, m_oIndexField.NumericScale);
                    }
                    break;

                case SqlType.SqlDouble:
                case SqlType.SqlFloat:
                    FormatDouble(ref strFormattedValue);
                    break;

                case SqlType.SqlInteger:
                    FormatInteger(ref strFormattedValue);
                    break;

                case SqlType.SqlReal:
                    FormatReal(ref strFormattedValue);
                    break;

                case SqlType.SqlSmallInteger:
                    FormatSmallInteger(ref strFormattedValue);
                    break;

                case SqlType.SqlTime:
                    FormatTime(ref strFormattedValue);
                    break;
            }
			
			return strFormattedValue;
        }

        // private static

        [Obfuscation(Exclude = true)]
        private static bool FormatDecimal(ref string strValue, int nPrecision, int nScale)
        {
            // FormatDecimal parses with the current culture and checks digit counts against
            // precision and scale. It then renders with group separators and exactly nScale
            // decimals. strValue changes only when both parse and check succeed. Example: 9876.5
            // with precision 8 and scale 3 passes (4 ≤ 5, 1 ≤ 3) and becomes 9,876.500 under comma
            // grouping.
            bool bResult = false;

            decimal rDecimalPlaceHolder;

            if (decimal.TryParse(strValue, out rDecimalPlaceHolder))
            {
                bResult = VerifyPrecisionAndScale(rDecimalPlaceHolder, nPrecision, nScale);

                if (bResult)
                {
                    // With nScale 0 rounding is skipped; the check has already rejected any
                    // fractional digits in that case.
                    if (nScale > 0)
                    {
                        rDecimalPlaceHolder = Math.Round(rDecimalPlaceHolder, nScale);
                    }

                    NumberFormatInfo oNumberFormatInfo = GetNumberFormatInfo(nScale);

                    strValue = rDecimalPlaceHolder.ToString("N", oNumberFormatInfo);
                }
            }

            return bResult;
        }

        /// <summary>
        /// Round-trips through double to normalize the text with default ToString and no grouping.
        /// Under comma grouping, 1,000.50 parses to 1000.5 and is written as 1000.5. Text that does
        /// not parse is left as is and false is returned.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private static bool FormatDouble(ref string strValue)
        {
            bool bResult = false;

            double dDoublePlaceHolder;

            if (double.TryParse(strValue, out dDoublePlaceHolder))
            {
                strValue = dDoublePlaceHolder.ToString();

                bResult = true;
            }

            return bResult;
        }

        /// <summary>
        /// Same as FormatDouble but through float. The value is held at single precision and can
        /// lose digits beyond about seven significant figures before being written back.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private static bool FormatReal(ref string strValue)
        {
            bool bResult = false;

            float fRealPlaceHolder;

            if (float.TryParse(strValue, out fRealPlaceHolder))
            {
                strValue = fRealPlaceHolder.ToString();

                bResult = true;
            }

            return bResult;
        }

        /// <summary>
        /// Accepts what int.TryParse takes by default: optional sign and surrounding spaces, no
        /// group separators, and the int range. On success it writes group separators and no
        /// decimals, so 1234567 becomes 1,234,567 under comma grouping. The input 1,234 fails to
        /// parse and stays as typed.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private static bool FormatInteger(ref string strValue)
        {
            bool bResult = false;

            int nIntegerPlaceHolder;

            if (int.TryParse(strValue, out nIntegerPlaceHolder))
            {
                NumberFormatInfo oNumberFormatInfo = GetNumberFormatInfo(0);

                strValue = nIntegerPlaceHolder.ToString("N", oNumberFormatInfo);

                bResult = true;
            }

            return bResult;
        }

        /// <summary>
        /// Same as FormatInteger but limited to -32768 through 32767; 40000 fails and is kept
        /// unchanged.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private static bool FormatSmallInteger(ref string strValue)
        {
            bool bResult = false;

            short shortPlaceHolder;

            if (short.TryParse(strValue, out shortPlaceHolder))
            {
                NumberFormatInfo oNumberFormatInfo = GetNumberFormatInfo(0);
                
                strValue = shortPlaceHolder.ToString("N", oNumberFormatInfo);
                
                bResult = true;
            }

            return bResult;
        }

        /// <summary>
        /// Parses any text the current culture reads as a date and rewrites it in the culture's
        /// short date pattern. Any time of day is dropped.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private static bool FormatDate(ref string strValue)
        {
            bool bResult = false;

            DateTime dateTime;

            if (DateTime.TryParse(strValue, out dateTime))
            {
                strValue = dateTime.ToShortDateString();

                bResult = true;
            }

            return bResult;
        }

        /// <summary>
        /// Keeps only the time of day, in the culture's long time pattern. Text holding just a time
        /// parses with the current date, which is then discarded.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private static bool FormatTime(ref string strValue)
        {
            bool bResult = false;

            DateTime dateTime;

            if (DateTime.TryParse(strValue, out dateTime))
            {
                strValue = dateTime.ToLongTimeString();

                bResult = true;
            }

            return bResult;
        }

        /// <summary>
        /// Applies the same parse and precision check as FormatDecimal, but with no rounding step.
        /// The F format writes no group separators and pads to nScale decimals. Example: 1234.5
        /// with precision 7 and scale 2 passes (4 ≤ 5, 1 ≤ 2) and becomes 1234.50.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private static bool ValidateDecimal(ref string strValue, int nPrecision, int nScale)
        {
            bool bResult = false;

            decimal rDecimalPlaceHolder;

            if (decimal.TryParse(strValue, out rDecimalPlaceHolder))
            {
                bResult = VerifyPrecisionAndScale(rDecimalPlaceHolder, nPrecision, nScale);

                if (bResult)
                {
                    NumberFormatInfo oNumberFormatInfo = GetNumberFormatInfo(nScale);

                    strValue = rDecimalPlaceHolder.ToString("F", oNumberFormatInfo);
                }
            }

            return bResult;
        }

        /// <summary>
        /// Parses and rewrites with default ToString, the same rewrite FormatDouble applies.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private static bool ValidateDouble(ref string strValue)
        {
            bool bResult = false;

            double dDoublePlaceHolder;

            if (double.TryParse(strValue, out dDoublePlaceHolder))
            {
                strValue = dDoublePlaceHolder.ToString();

                bResult = true;
            }

            return bResult;
        }

        /// <summary>
        /// Parses and rewrites through float, the same rewrite FormatReal applies, with the same
        /// single-precision limit.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private static bool ValidateReal(ref string strValue)
        {
            bool bResult = false;

            float fRealPlaceHolder;

            if (float.TryParse(strValue, out fRealPlaceHolder))
            {
                strValue = fRealPlaceHolder.ToString();

                bResult = true;
            }

            return bResult;
        }

        /// <summary>
        /// Unlike FormatInteger, writes the plain number without grouping. Leading zeros, a plus
        /// sign and surrounding spaces vanish, so " +007 " becomes 7.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private static bool ValidateInteger(ref string strValue)
        {
            bool bResult = false;

            int nIntegerPlaceHolder;

            if (int.TryParse(strValue, out nIntegerPlaceHolder))
            {
                strValue = nIntegerPlaceHolder.ToString();

                bResult = true;
            }

            return bResult;
        }

        /// <summary>
        /// Plain counterpart for the short range: 32767 passes, while 32768 fails and leaves
        /// strValue unchanged.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private static bool ValidateSmallInteger(ref string strValue)
        {
            bool bResult = false;

            short shortPlaceHolder;

            if (short.TryParse(strValue, out shortPlaceHolder))
            {
                strValue = shortPlaceHolder.ToString();

                bResult = true;
            }

            return bResult;
        }

        /// <summary>
        /// Delegates to FormatDate, so the stored form is the culture's short date pattern.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private static bool ValidateDate(ref string strValue)
        {
            return FormatDate(ref strValue);
        }

        /// <summary>
        /// Writes a fixed 24-hour hour-minute-second pattern instead of the culture's long time
        /// pattern. For example, 2:05 PM becomes 14:05:00 where the culture's time separator, which
        /// the colons stand for, is a colon.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private static bool ValidateTime(ref string strValue)
        {
            bool bResult = false;

            DateTime dtTimePlaceHolder;

            if (DateTime.TryParse(strValue, out dtTimePlaceHolder))
            {
                strValue = dtTimePlaceHolder.ToString("HH:mm:ss");

                bResult = true;
            }

            return bResult;
        }

        /// <summary>
        /// Only compares the length and never rewrites strValue. Length counts UTF-16 code units,
        /// nMaxLength 0 admits only the empty string, and strValue must not be null.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private static bool ValidateVarChar(ref string strValue, int nMaxLength)
        {
            return (strValue.Length <= nMaxLength);
        }

        /// <summary>
        /// Builds a fresh culture from the current culture's identifier. Setting
        /// NumberDecimalDigits then changes this writable copy rather than the shared
        /// current-culture settings. The N and F formats use that digit count because callers give
        /// no precision.
        /// </summary>
        private static NumberFormatInfo GetNumberFormatInfo(int nDecimalDigits)
        {
            CultureInfo oCultureInfo = new CultureInfo(CultureInfo.CurrentCulture.LCID);
            NumberFormatInfo oNumberFormatInfo = oCultureInfo.NumberFormat;

            oNumberFormatInfo.NumberDecimalDigits = nDecimalDigits;

            return oNumberFormatInfo;
        }

        /// <summary>
        /// Renders the absolute value in the current culture and splits it at the decimal
        /// separator. The left part may have at most nPrecision minus nScale characters, and the
        /// right part at most nScale. Example with precision 5 and scale 2: -12.345 becomes 12.345,
        /// with parts 12 and 345. The 2 ≤ 3 test holds, but 3 &gt; 2 fails.
        /// </summary>
        private static bool VerifyPrecisionAndScale(decimal nValue, int nPrecision, int nScale)
        {
            string sCurrentDecimalSeperator = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator;

            // A decimal keeps the scale it was parsed with, so trailing zeros count: 1.500 has
            // three fractional digits and fails scale 2. A value below one keeps its leading zero,
            // which counts as one integer digit.
            string strValue = Math.Abs(nValue).ToString();

            string[] Digits = strValue.Split(new String[] { sCurrentDecimalSeperator }, StringSplitOptions.RemoveEmptyEntries);

            int iDigitCnt = Digits[0].Length;
            // Text without a decimal separator gives a single part and zero fractional digits.
            int iDecPlCnt = (Digits.Length == 1) ? 0 : Digits[1].Length;

            return ((iDigitCnt <= (nPrecision - nScale)) && (!(iDecPlCnt > nScale)));
        }

        // Private instance

        [Obfuscation(Exclude = true)]
        private void RaiseFieldFormattingEvent(FormatFieldEventArgs oFormatFieldEventArgs)
        {
            // With no subscribers, the default formatting becomes the args' DisplayValue.
            if (FieldFormattingEvent != null)
            {
                // With handlers present the default is not applied. DisplayValue keeps whatever
                // the caller put in the args unless a handler changes it. A handler that wants the
                // default text can call DefaultFieldFormatting itself.
                FieldFormattingEvent(this, oFormatFieldEventArgs);
            }
            else
            {
                oFormatFieldEventArgs.DisplayValue = DefaultFieldFormatting();
            }
        }

        /// <summary>
        /// Chooses the args constructor by runtime type. A BatchField uses its own overload, and
        /// anything else is cast to IndexField. A null argument therefore reaches the IndexField
        /// overload as null, and any other type throws InvalidCastException. Without handlers,
        /// DefaultFieldPostProcessing runs instead. The args are returned either way.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private PostFieldEventArgs RaiseFieldPostProcessingEvent(object oIndexField, string strEnteredValue)
        {
            PostFieldEventArgs oPostEventArgs;

            if (oIndexField != null && oIndexField is BatchField)
            {
                oPostEventArgs = new PostFieldEventArgs((BatchField)oIndexField, strEnteredValue);
            }
            else
            {
                oPostEventArgs = new PostFieldEventArgs((IndexField)oIndexField, strEnteredValue);
            }

            if (FieldPostProcessingEvent != null)
            {
                FieldPostProcessingEvent(this, oPostEventArgs);
            }
            else
            {
                DefaultFieldPostProcessing();
            }

            return oPostEventArgs;
        }

        /// <summary>
        /// Uses the same type dispatch as the post-processing raiser, but with no fallback. Without
        /// handlers the returned args keep SkipMode at NoSkip, because that enum field starts at 0.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private PreFieldEventArgs RaiseFieldPreProcessingEvent(object oIndexField)
        {
            PreFieldEventArgs oPreEventArgs;

            if (oIndexField != null && oIndexField is BatchField)
            {
                oPreEventArgs = new PreFieldEventArgs((BatchField)oIndexField);
            }
            else
            {
                oPreEventArgs = new PreFieldEventArgs((IndexField)oIndexField);
            }

            if (FieldPreProcessingEvent != null)
            {
                FieldPreProcessingEvent(this, oPreEventArgs);
            }

            return oPreEventArgs;
        }

        /// <summary>
        /// Assigns rather than combines, so every handler added through FieldFormatting is replaced
        /// by the given delegate. Null clears the list and brings back the default formatting. This
        /// plain write does not go through the compare-and-swap loop the event accessors use.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private void OverrideFieldFormattingEventHandler (FormatFieldEventHandler oFormatFieldEventHandler)
        {
            FieldFormattingEvent = oFormatFieldEventHandler;
        }

        /// <summary>
        /// Replaces all post-processing handlers. Passing null makes RaiseFieldPostProcessingEvent
        /// call DefaultFieldPostProcessing again.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private void OverrideFieldPostProcessingEventHandler(PostFieldEventHandler oPostFieldEventHandler)
        {
            FieldPostProcessingEvent = oPostFieldEventHandler;
        }

        /// <summary>
        /// Replaces all pre-processing handlers. Null leaves raised args at SkipMode NoSkip.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private void OverrideFieldPreProcessingEventHandler(PreFieldEventHandler oPreFieldEventHandler)
        {
            FieldPreProcessingEvent = oPreFieldEventHandler;
        }
    }

    /// <summary>
    /// Both constructors store the field in one object-typed slot, so either field kind fits.
    /// DisplayValue starts as the caller's text, and handlers overwrite it.
    /// </summary>
    public sealed class FormatFieldEventArgs
    {
        private object m_oIndexField;
        private string m_strDisplayValue;

        public FormatFieldEventArgs(IndexField oIndexField, string strDisplayValue)
        {
            m_oIndexField = oIndexField;
            m_strDisplayValue = strDisplayValue;
        }

        public FormatFieldEventArgs(BatchField oBatchField, string strDisplayValue)
        {
            m_oIndexField = oBatchField;
            m_strDisplayValue = strDisplayValue;
        }

        public string DisplayValue
        {
            get { return m_strDisplayValue; }
            set { m_strDisplayValue = value; }
        }
    }

    /// <summary>
    /// SkipMode is the only value a handler can change, and it starts at NoSkip.
    /// </summary>
    public sealed class PreFieldEventArgs
    {
        private object m_oIndexField;
        private SkipModeEnum m_eSkipMode;

        public PreFieldEventArgs(IndexField oIndexField)
        {
            m_oIndexField = oIndexField;
        }

        public PreFieldEventArgs(BatchField oIndexField)
        {
            m_oIndexField = oIndexField;
        }

        public enum SkipModeEnum
        {
            NoSkip = 0,
            SaveAndSkipDocumentOrFolder = 1,
            SaveAndSkipField = 2
        };

        public SkipModeEnum SkipMode
        {
            get
            {
                return m_eSkipMode;
            }
            set
            {
                m_eSkipMode = value;
            }
        }
    }

    public sealed partial class PostFieldEventArgs
    {
        /// <summary>
        /// The field is stored as object so either field kind fits, as in the other field args
        /// classes.
        /// </summary>
        private object m_oIndexField;
        private string m_strPreviousValue;

        /// <summary>
        /// Read-only property over m_strPreviousValue with no setter.
        /// </summary>
        public string PreviousValue
        {
            get 
            {
                return m_strPreviousValue;
            }
        }
    }
}
