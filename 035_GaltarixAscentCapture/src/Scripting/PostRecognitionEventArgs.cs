namespace Galtarix.AscentCapture.Scripting
{
    /// <summary>
    /// DESCRIPTION: This class is the event arguments passed to the PostRecognition event
    /// </summary>
    public sealed class PostRecognitionEventArgs
    {
        private int m_nConfidence;
        private int m_nRegistrationHorizBMU;
        private int m_nRegistrationVertBMU;
        /// <summary>
        /// The constructor always overwrites these initialisers, so null arguments stay null.
        /// </summary>
        private string m_strSearchText = "";
        private string m_strImageFile = "";
        private string m_strValue = "";

        /// <summary>
        /// constructor
        /// </summary>
        public PostRecognitionEventArgs(int nConfidence, string strImageFile, int nRegistrationHorizBMU, int nRegistrationVertBMU, string strSearchText, string strValue)
        {
            // Values are stored without validation.
            m_nConfidence = nConfidence;
            m_strImageFile = strImageFile;
            m_nRegistrationHorizBMU = nRegistrationHorizBMU;
            m_nRegistrationVertBMU = nRegistrationVertBMU;
            m_strSearchText = strSearchText;
            m_strValue = strValue;
        }

        /// <summary>
        /// Gets/sets the overall confidence level for the pattern match and, 
        /// for patterns, the character-by-character confidence.
        /// </summary>
        public int Confidence
        {
            get
            {
                return m_nConfidence;
            }
            set
            {
                // Any int is accepted, including negatives.
                m_nConfidence = value;
            }
        }

        /// <summary>
        /// Read-only property that Gets the image file name.
        /// </summary>
        public string ImageFile
        {
            get
            {
                // No setter exists, so the image file cannot be changed after recognition.
                return m_strImageFile;
            }
        }

        /// <summary>
        /// Gets/sets the horizontal registration mark position in base measurement units.
        /// </summary>
        public int RegistrationHorizBMU
        {
            get
            {
                return m_nRegistrationHorizBMU;
            }
            set
            {
                // Stored as given; no bounds check is made.
                m_nRegistrationHorizBMU = value;
            }
        }

        /// <summary>
        /// Gets/sets the vertical registration mark position in base measurement units.
        /// </summary>
        public int RegistrationVertBMU
        {
            get
            {
                return m_nRegistrationVertBMU;
            }
            set
            {
                m_nRegistrationVertBMU = value;
            }
        }
        /// <summary>
        /// Read-only property that gets the pattern to match, if PatternSearch is the search type.
        /// </summary>
        public string SearchText
        {
            get
            {
                // Read-only, so handlers cannot change the pattern.
                return m_strSearchText;
            }
        }

        /// <summary>
        /// Gets/sets the text string recognized, pattern ID, or other value.
        /// </summary>
        public string Value
        {
            get
            {
                return m_strValue;
            }
            set
            {
                // Null is accepted and handed back unchanged.
                m_strValue = value;
            }
        }
    }
}
