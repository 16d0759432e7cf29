using Galtarix.Capture.CaptureModule.InteropServices;

namespace Galtarix.AscentCapture.NetScripting
{
	/// <summary>
	/// Arguments used when a text box will lose the focus.
	/// </summary>
    public sealed class PreFieldEventArgs
	{
		/// <summary>
		/// keep track of current index field.
		/// </summary>
		private object m_oIndexField;

		/// <summary>
		/// keep track of skip mode.
		/// </summary>
		private SkipModeEnum m_eSkipMode;

		/// <summary>
		/// Default class constructor for a document field
		/// </summary>
		/// <param name="oIndexField">Current index field.</param>
		public PreFieldEventArgs(IIndexField oIndexField)
		{
			// The field is kept but no getter exposes it; handlers can only see and set SkipMode.
			m_oIndexField = oIndexField;
		}

        /// <summary>
        /// Default class constructor for a batch field
        /// </summary>
        /// <param name="oIndexField">Current index field.</param>
        public PreFieldEventArgs(IBatchField oIndexField)
        {
            // Same storage as the index field constructor, so either field kind works.
            m_oIndexField = oIndexField;
        }

        /// <summary>
        /// Gets or sets skip mode.
        /// </summary>
        public SkipModeEnum SkipMode
        {
            // Not set in the constructors, so it starts as NoSkip, value 0.
            get { return m_eSkipMode; }
            set { m_eSkipMode = value; }
        }

		/// <summary>
		/// The values are explicit because SkipMode is read back by the caller after the event.
		/// </summary>
		public enum SkipModeEnum
		{
			/// <summary>
			/// No skip, go to next entry.
			/// </summary>
			NoSkip                    = 0,

			/// <summary>
			/// skip document only.
            /// Folder if the field belongs to folder index file.
			/// </summary>
			SaveAndSkipDocumentOrFolder = 1,

			/// <summary>
			/// skip index field only.
			/// </summary>
			SaveAndSkipField         = 2
		}
	}
}
