namespace Galtarix.AscentCapture.NetScripting
{
    /// <summary>
    /// DESCRIPTION: This classis the event arguments passed to the RecognitionPreProcessing event
    /// </summary>
    public sealed class PreRecognitionEventArgs
    {
        /// <summary>
        /// Holds whatever the caller passed; no range check is made here.
        /// </summary>
        private int m_nConfidence;
        private int m_nRegistrationHorizBMU;
        private int m_nRegistrationVertBMU;
        private bool m_bSaveAndSkip;
        /// <summary>
        /// These empty-string initialisers are always overwritten by the constructor, so a null
        /// argument leaves the field null.
        /// </summary>
        private string m_strSearchText = "";
        private string m_strImageFile = "";
        private string m_strValue = "";

        /// <summary>
        /// constructor
        /// </summary>
        public PreRecognitionEventArgs(int nConfidence, string strImageFile, int nRegistrationHorizBMU, int nRegistrationVertBMU, bool bSaveAndSkip, string strSearchText, string strValue)
        {
            // Values are stored as given, with no validation; null strings are kept as null.
            m_nConfidence = nConfidence;
            m_strImageFile = strImageFile;
            m_nRegistrationHorizBMU = nRegistrationHorizBMU;
            m_nRegistrationVertBMU = nRegistrationVertBMU;
            m_bSaveAndSkip = bSaveAndSkip;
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
                // Any int is accepted, including negatives; range checking, if any, happens
                // elsewhere.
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
                // No setter exists, so a handler cannot redirect recognition to another image
                // file.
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
        /// Gets/sets the flag that indicates whether to make the SaveAndSkip button available. True indicates to make it available.
        /// </summary>
        public bool SaveAndSkip
        {
            get
            {
                return m_bSaveAndSkip;
            }
            set
            {
                m_bSaveAndSkip = value;
            }
        }

        /// <summary>
        /// Read-only property that gets the pattern to match, if PatternSearch is the search type.
        /// </summary>
        public string SearchText
        {
            get
            {
                // Read-only, so handlers may inspect the pattern but not change it.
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
