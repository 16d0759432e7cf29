using Galtarix.Capture.CaptureModule.InteropServices;

namespace Galtarix.AscentCapture.NetScripting
{
	/// <summary>
	/// Arguments used when a text box lose or get the focus.
	/// </summary>
	public sealed class FormatFieldEventArgs
	{
		/// <summary>
		/// keep track of the index or batch field is moved in or out.
		/// </summary>
		private object m_oIndexField;

		/// <summary>
		/// Field value.
		/// </summary>
		private string m_strDisplayValue;

		/// <summary>
		/// Class constructor.
		/// </summary>
		/// <param name="oIndexField">Current index field.</param>
		/// <param name="strDisplayValue">Field value.</param>
		public FormatFieldEventArgs(IIndexField oIndexField, string strDisplayValue)
		{
			// Stored as object so one field holds either an index field or a batch field.
			m_oIndexField = oIndexField;
			m_strDisplayValue = strDisplayValue;
		}

		/// <summary>
		/// Class constructor.
		/// </summary>
		/// <param name="oBatchField">Current batch field.</param>
		/// <param name="strDisplayValue">Field value.</param>
		public FormatFieldEventArgs(IBatchField oBatchField, string strDisplayValue)
		{
			// The batch field shares the same storage as the index field constructor.
			m_oIndexField = oBatchField;
			m_strDisplayValue = strDisplayValue;
		}

		/// <summary>
		/// Gets or sets the field value.
		/// </summary>
		public string DisplayValue
		{
			// Handlers set this to change what is displayed; the field value itself is not changed
			// here.
			get { return m_strDisplayValue; }
			set { m_strDisplayValue = value; }
		}
	}
}
