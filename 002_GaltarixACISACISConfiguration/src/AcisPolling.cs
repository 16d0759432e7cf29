/*
 * Holds a profile's central-control flag and the remote agent's polling schedule, and moves it
 * between three forms: the column defaults declared in AcisConstant, the current row of an
 * IKdoRecordset, and an IACIProperties bag handed to a remote site. The recordset constructor
 * reads the current row and Update writes into it, and neither one moves the recordset. Of the
 * seven settings, GetProperties passes on every one except InteractivePollingInterval.
 */
using System;
using Galtarix.IKdoLib;
using Galtarix.ACIS.ACISInterface;

namespace Galtarix.ACIS.ACISConfiguration
{
	/// <summary>
	/// A profile's central control and polling schedule of the remote synchronization agent
	/// (times in seconds), stored in the profile's row.
	/// </summary>
	public class AcisPolling
	{
		/// <summary>
		/// Each field starts at its column's declared default, so the parameterless constructor
		/// gives a profile's default schedule. These casts unbox, so each DefaultValue must be
		/// boxed as exactly bool, DateTime or int; otherwise construction throws
		/// InvalidCastException.
		/// </summary>
		public bool CentralControl = (bool)AcisConstant.Profile_Fld_CentralControl.DefaultValue;
		public DateTime RSAPollingStart = (DateTime)AcisConstant.Profile_Fld_RSAPollingStart.DefaultValue;
		public int RSAPollingInterval = (int)AcisConstant.Profile_Fld_RSAPollingInterval.DefaultValue;
		public int RSARetryInterval = (int)AcisConstant.Profile_Fld_RSARetryInterval.DefaultValue;
		public int RSARetryUpto = (int)AcisConstant.Profile_Fld_RSARetryUpto.DefaultValue;
		public int RSAStatusPollingInterval = (int)AcisConstant.Profile_Fld_RSAStatusPollingInterval.DefaultValue;
		public int InteractivePollingInterval = (int)AcisConstant.Profile_Fld_InteractivePollingInterval.DefaultValue;

		public AcisPolling()
		{
		}

		/// <summary>
		/// Copies field by field. Every field is a value type, so the copy shares nothing with
		/// oPolling. A null oPolling throws NullReferenceException.
		/// </summary>
		public AcisPolling(AcisPolling oPolling)
		{
			CentralControl = oPolling.CentralControl;
			RSAPollingStart = oPolling.RSAPollingStart;
			RSAPollingInterval = oPolling.RSAPollingInterval;
			RSARetryInterval = oPolling.RSARetryInterval;
			RSARetryUpto = oPolling.RSARetryUpto;
			RSAStatusPollingInterval = oPolling.RSAStatusPollingInterval;
			InteractivePollingInterval = oPolling.InteractivePollingInterval;
		}

		/// <summary>
		/// The flag is stored as a number, so any non-zero value, for example 1 or -1, reads as
		/// true. The date goes through AcisConstant.GetDateTimeField, and the intervals are
		/// assigned straight from get_FieldValueLong.
		/// </summary>
		internal AcisPolling(IKdoRecordset oRecordset)
		{
			CentralControl = oRecordset.get_FieldValueLong(AcisConstant.Profile_Fld_CentralControl.FieldName) != 0;
			RSAPollingStart = AcisConstant.GetDateTimeField(oRecordset, AcisConstant.Profile_Fld_RSAPollingStart.FieldName);
			RSAPollingInterval = oRecordset.get_FieldValueLong(AcisConstant.Profile_Fld_RSAPollingInterval.FieldName);
			RSARetryInterval = oRecordset.get_FieldValueLong(AcisConstant.Profile_Fld_RSARetryInterval.FieldName);
			RSARetryUpto = oRecordset.get_FieldValueLong(AcisConstant.Profile_Fld_RSARetryUpto.FieldName);
			RSAStatusPollingInterval = oRecordset.get_FieldValueLong(AcisConstant.Profile_Fld_RSAStatusPollingInterval.FieldName);
			InteractivePollingInterval = oRecordset.get_FieldValueLong(AcisConstant.Profile_Fld_InteractivePollingInterval.FieldName);
		}

		/// <summary>
		/// This is the counterpart of the recordset constructor, writing the same seven columns.
		/// The flag is written as a bool but read back as a number.
		/// </summary>
		internal void Update(IKdoRecordset oRs)
		{
			oRs.set_FieldValue(AcisConstant.Profile_Fld_CentralControl.FieldName, CentralControl);
			oRs.set_FieldValue(AcisConstant.Profile_Fld_RSAPollingStart.FieldName, RSAPollingStart);
			oRs.set_FieldValue(AcisConstant.Profile_Fld_RSAPollingInterval.FieldName, RSAPollingInterval);
			oRs.set_FieldValue(AcisConstant.Profile_Fld_RSARetryInterval.FieldName, RSARetryInterval);
			oRs.set_FieldValue(AcisConstant.Profile_Fld_RSARetryUpto.FieldName, RSARetryUpto);
			oRs.set_FieldValue(AcisConstant.Profile_Fld_RSAStatusPollingInterval.FieldName, RSAStatusPollingInterval);
			oRs.set_FieldValue(AcisConstant.Profile_Fld_InteractivePollingInterval.FieldName, InteractivePollingInterval);
		}

		/// <summary>The settings under the names a remote site reads (AcisConstant.ACIProp_*).</summary>
		public IACIProperties GetProperties()
		{
			// Builds a new bag on each call and fills it only with value types, so callers can
			// change it without touching this object.
			ACIProperties oProperties = new ACIProperties();
			oProperties[AcisConstant.ACIProp_CentralControl] = CentralControl;
			oProperties[AcisConstant.ACIProp_RSAPollingStart] = RSAPollingStart;
			oProperties[AcisConstant.ACIProp_RSAPollingInterval] = RSAPollingInterval;
			oProperties[AcisConstant.ACIProp_RSARetryInterval] = RSARetryInterval;
			oProperties[AcisConstant.ACIProp_RSARetryUpto] = RSARetryUpto;
			oProperties[AcisConstant.ACIProp_RSAStatusPollingInterval] = RSAStatusPollingInterval;
			return oProperties;
		}
	}
}
