using System;

namespace Galtarix.AscentCapture.NetScripting
{
	public partial class FieldScript
	{
		/// <summary>
		/// Default constructor; the host sets the application, user and locale afterwards.
		/// </summary>
		public FieldScript()
		{
		}

		/// <summary>
		/// Constructor that generated field scripts call with the host's values.
		/// </summary>
		/// <param name="bIsValidation">True in Validation, false in Verification.</param>
		/// <param name="strUserID">Ascent Capture user ID, can be blank.</param>
		/// <param name="strLocaleName">Locale name, such as en-us.</param>
		public FieldScript(bool bIsValidation, String strUserID, String strLocaleName)
		{
			m_eApplication = bIsValidation ? ApplicationEnum.Validation : ApplicationEnum.Verification;
			m_strUserID = strUserID;
			m_strLocaleName = strLocaleName;
		}
	}
}
