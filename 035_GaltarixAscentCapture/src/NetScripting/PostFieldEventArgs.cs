using Galtarix.Capture.CaptureModule.InteropServices;

namespace Galtarix.AscentCapture.NetScripting
{
	/// <summary>
	/// Arguments used when a text box has the focus and is valid.
	/// </summary>
	public sealed class PostFieldEventArgs
	{
		/// <summary>
		/// keep track of the index or batch field is moved in or out.
		/// </summary>
		private object m_oIndexField;

		/// <summary>
		/// keep track of the index field value before the focus is gain.
		/// </summary>
		private string m_strPreviousValue;

        /// <summary>
        /// The constructor has a side effect: the entered value replaces the field value at
        /// construction.
        /// </summary>
        public PostFieldEventArgs(IIndexField oIndexField, string strEnteredValue)
        {
            // The old value is captured before it is overwritten; reversing these lines would lose
            // it.
            m_strPreviousValue = oIndexField.Value;
            oIndexField.Value = strEnteredValue;
            m_oIndexField = oIndexField;
        }

        public PostFieldEventArgs(IBatchField oIndexField, string strEnteredValue)
        {
            // Same order as the index field overload: read the previous value, then write the new
            // one.
            m_strPreviousValue = oIndexField.Value;
            oIndexField.Value = strEnteredValue;
            m_oIndexField = oIndexField;
        }

        /// <summary>
        /// Gets previous text.
        /// </summary>
        public string PreviousValue
        {
            get { return m_strPreviousValue; }
        }
	}
}
