/*
 * Validates the bound field's value by its SQL type and writes the normalized value back, or hands
 * the whole job to _defaultScript when one is set. The field is read once at the start and written
 * once at the end. Both times the batch field is used if set, else the index field. A value that
 * fails its check raises ValidationErrorException with a message from ScriptInterfaceRes, and the
 * field is left unchanged.
 */
using Galtarix.AscentCaptureModule;
using System;
using System.Resources;

namespace Galtarix.AscentCapture.Scripting
{
    public partial class FieldScript
    {
        /// <summary>
        /// Default field post processing, as the NetScripting set has it: validates the bound
        /// field's value by its SQL type, throws ValidationErrorException when it does not fit and
        /// else writes the normalized value back. BatchField is preferred when set.
        /// </summary>
        public void DefaultFieldPostProcessing()
        {
            // When a default script is set, it alone raises the post processing event with the
            // field and its current value, and none of the checks below run.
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
                return;
            }

            // Error texts are resource keys, turned into messages only when a check fails.
            ResourceManager oResourceManager = ScriptInterfaceRes.ResourceManager;
            string strValue;
            int nSqlType, nPrecision, nScale, nMaxLength;

            // Value, type, precision, scale and length all come from the same field, so the checks
            // never mix batch and index field data.
            if (m_oBatchField != null)
            {
                strValue = m_oBatchField.Value;
                nSqlType = m_oBatchField.SqlType;
                nPrecision = m_oBatchField.NumericPrecision;
                nScale = m_oBatchField.NumericScale;
                nMaxLength = m_oBatchField.Length;
            }
            else
            {
                strValue = m_oIndexField.Value;
                nSqlType = m_oIndexField.SqlType;
                nPrecision = m_oIndexField.NumericPrecision;
                nScale = m_oIndexField.NumericScale;
                nMaxLength = m_oIndexField.Length;
            }

            bool bValid = true;
            // The invalid-number key is the default because every numeric case shares it; only the
            // date and time cases replace it.
            string strError = cm_strInvalidNumber;

            // An SQL type with no case here leaves bValid true, so its value is written back as
            // read.
            switch ((SqlType)nSqlType)
            {
                case SqlType.SqlChar:
                case SqlType.SqlVarChar:
                    if (!ValidateVarChar(ref strValue, nMaxLength))
                    {
                        // Char and varchar throw at once with their own message, formatted with
                        // the maximum length, rather than going through bValid and strError.
                        throw new ValidationErrorException(String.Format(oResourceManager.GetString(cm_strInvalidLength), nMaxLength));
                    }
                    break;

                case SqlType.SqlDate:
                    bValid = ValidateDate(ref strValue);
                    strError = cm_strInvalidDate;
                    break;

                case SqlType.SqlNumeric:
                case SqlType.SqlDecimal:
                    bValid = ValidateDecimal(ref strValue, nPrecision, nScale);
                    break;

                case SqlType.SqlFloat:
                case SqlType.SqlDouble:
                    bValid = ValidateDouble(ref strValue);
                    break;

                case SqlType.SqlInteger:
                    bValid = ValidateInteger(ref strValue);
                    break;

                case SqlType.SqlReal:
                    bValid = ValidateReal(ref strValue);
                    break;

                case SqlType.SqlSmallInteger:
                    bValid = ValidateSmallInteger(ref strValue);
                    break;

                case SqlType.SqlTime:
                    bValid = ValidateTime(ref strValue);
                    strError = cm_strInvalidTime;
                    break;
            }

            if (!bValid)
            {
                throw new ValidationErrorException(oResourceManager.GetString(strError));
            }

            // The validators take the value by ref and may rewrite it, so this stores the
            // normalized form that passed the check.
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
}
