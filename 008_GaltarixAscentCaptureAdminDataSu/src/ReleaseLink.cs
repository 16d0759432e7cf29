/*
 * Holds one release link: a source, which may be a document field, batch field, variable or text
 * constant, and the destination it feeds. The three-argument constructor takes the source type as
 * a number. It also classifies the destination by its storage-folder prefix and reads a one-digit
 * folder index from it. GetDisplayedText renders the source as {@name}, {$name}, {name} or the
 * bare name, and the one-argument constructor parses such text back into a type and a name. Value
 * is only stored and returned; nothing here sets it.
 */
using System;

namespace Galtarix.AscentCapture.AdminDataSubstitution
{
    public class ReleaseLink
    {
        public enum SourceTypeEnum
        {
            DORVOLIN_REL_INDEXFIELD,   // Document field value
            DORVOLIN_REL_TEXTCONSTANT,
            DORVOLIN_REL_VARIABLE,     // kC/variable constant value
            DORVOLIN_REL_BATCHFIELD,   // Batch field constant value
            DORVOLIN_REL_UNDEFINED_LINK
        }

        public enum StorageFolderType
        {
            IMAGE,
            PDF,
            OCR,
            DEFAULT,
            INDEX,
            UNKOWN,
        }

        public const string c_strDisplayFormatDocumentField = "{{@{0}}}";
        public const string c_strDisplayFormatBatchField = "{{${0}}}";
        public const string c_strDisplayFormatKCValue = "{{{0}}}";

        public const string c_strReleaseLinkDocumentFieldStart = "{@";
        public const string c_strReleaseLinkBatchFieldStart = "{$";
        /// <summary>
        /// The two longer prefixes above also begin with this bare brace, so it is tested last when
        /// parsing.
        /// </summary>
        public const string c_strReleaseLinkKCValueStart = "{";

        /// <summary>
        /// Destination prefixes. None of them begins another, so the order of the constructor's
        /// checks does not change the result.
        /// </summary>
        public const string c_strIMG_STORAGE_FOLDER = "IMG Storage Folder";
        public const string c_strOCR_STORAGE_FOLDER = "OCR Storage Folder";
        public const string c_strPDF_STORAGE_FOLDER = "PDF Storage Folder";
        public const string c_strDEFAULT_STORAGE_FOLDER = "Default Storage Folder";
        public const string c_strINDEX_STORAGE_FOLDER = "Index Custom Storage Folder";

        public const string c_strReleaseLinkFieldEnd = "}";

        /// <summary>
        /// Defaults left in place by the display-text constructor, which sets neither destination
        /// nor folder. For such a link StorageFolder stays UNKOWN and Index stays 0.
        /// </summary>
        private SourceTypeEnum      m_oSourceType = SourceTypeEnum.DORVOLIN_REL_UNDEFINED_LINK;
        private string              m_strSourceName;
        private string              m_strValue;
        private int                 m_nIndex;
        private string              m_strDestination;
        private StorageFolderType   m_eType = StorageFolderType.UNKOWN;

        public ReleaseLink(string strSourceValue, int nSourceType, string strDestination)
        {
            // Cast without a range check. Values 0 to 4 map to the members in declaration order,
            // and any other value falls to the default branch of GetDisplayedText.
            m_oSourceType = (SourceTypeEnum)nSourceType;
            m_strSourceName = strSourceValue;
            m_strDestination = strDestination;

            // The index is the single character one position past the prefix. "OCR Storage Folder
            // 2" reads 2, and "OCR Storage Folder 12" reads 1. A destination shorter than the
            // prefix plus two characters, and a non-digit, leave Index at 0.
            if (!string.IsNullOrEmpty(strDestination) && strDestination.StartsWith(c_strOCR_STORAGE_FOLDER ))
            {
                m_eType = StorageFolderType.OCR;
                if (strDestination.Length >= c_strOCR_STORAGE_FOLDER.Length + 2)
                    int.TryParse(strDestination.Substring(c_strOCR_STORAGE_FOLDER.Length + 1 , 1), out m_nIndex);
            }
            else if (!string.IsNullOrEmpty(strDestination) && strDestination.StartsWith(c_strPDF_STORAGE_FOLDER ))
            {
                m_eType = StorageFolderType.PDF;
                if (strDestination.Length >= c_strPDF_STORAGE_FOLDER.Length + 2)
                    int.TryParse(strDestination.Substring(c_strPDF_STORAGE_FOLDER.Length + 1, 1), out m_nIndex);  
            }
            else if (!string.IsNullOrEmpty(strDestination) && strDestination.StartsWith(c_strIMG_STORAGE_FOLDER))
            {
                m_eType = StorageFolderType.IMAGE;
                if (strDestination.Length >= c_strIMG_STORAGE_FOLDER.Length + 2)
                    int.TryParse(strDestination.Substring(c_strIMG_STORAGE_FOLDER.Length + 1, 1), out m_nIndex);  
            }
            else if (!string.IsNullOrEmpty(strDestination) && strDestination.StartsWith(c_strDEFAULT_STORAGE_FOLDER))
            {
                m_eType = StorageFolderType.DEFAULT;
                if (strDestination.Length >= c_strDEFAULT_STORAGE_FOLDER.Length + 2)
                    int.TryParse(strDestination.Substring(c_strDEFAULT_STORAGE_FOLDER.Length + 1, 1), out m_nIndex);  
            }
            else if (!string.IsNullOrEmpty(strDestination) && strDestination.StartsWith(c_strINDEX_STORAGE_FOLDER))
            {
                m_eType = StorageFolderType.INDEX;
                if (strDestination.Length >= c_strINDEX_STORAGE_FOLDER.Length + 2)
                    int.TryParse(strDestination.Substring(c_strINDEX_STORAGE_FOLDER.Length + 1, 1), out m_nIndex);  
            }
            else
            {
                // Also reached for a null or empty destination.
                m_eType = StorageFolderType.UNKOWN;
            }
        }

        public ReleaseLink(string strDisplayText)
        {
            // strDisplayText must not be null, because the parser calls StartsWith on it.
            BuildReleaseValueFromDisplayedText(strDisplayText);
        }

        public SourceTypeEnum SourceType
        {
            get
            {
                return m_oSourceType;
            }
            set
            {
                m_oSourceType = value;
            }
        }
        public string SourceName
        {
            get
            {
                return m_strSourceName;
            }
            set
            {
                m_strSourceName = value;
            }
        }
        public string Destination
        {
            get
            {
                return m_strDestination;
            }
            set
            {
                m_strDestination = value;
            }
        }

        public string Value
        {
            get
            {
                return m_strValue;
            }
            set
            {
                m_strValue = value;
            }

        }

        /// <summary>
        /// Set only by the three-argument constructor.
        /// </summary>
        public StorageFolderType StorageFolder
        {
            get
            {
                return m_eType;
            }
        }

        public int Index
        {
            get
            {
                return m_nIndex;
            }
        }

        public string GetDisplayedText()
        {
            string strDisplayedText = string.Empty;
            // Text constants and undefined links show the name unchanged.
            switch (m_oSourceType)
            {
                case (SourceTypeEnum.DORVOLIN_REL_BATCHFIELD):
                    strDisplayedText = string.Format(c_strDisplayFormatBatchField, m_strSourceName);
                    break;
                case (SourceTypeEnum.DORVOLIN_REL_INDEXFIELD):
                    strDisplayedText = string.Format(c_strDisplayFormatDocumentField, m_strSourceName);
                    break;
                case (SourceTypeEnum.DORVOLIN_REL_VARIABLE):
                    strDisplayedText = string.Format(c_strDisplayFormatKCValue, m_strSourceName);
                    break;
                default:
                    strDisplayedText = m_strSourceName;
                    break;
            }

            return strDisplayedText;
        }

        private void BuildReleaseValueFromDisplayedText(string strDisplayedText)
        {
               // The two-character prefixes are tested before the single brace, which every field
               // form also starts with. Example: {@Invoice} has length 10, so Substring(2, 7)
               // gives Invoice, and {@} gives an empty name. The & operator evaluates both checks.
               if (strDisplayedText.StartsWith(c_strReleaseLinkDocumentFieldStart) & strDisplayedText.EndsWith(c_strReleaseLinkFieldEnd))
               {
                   m_oSourceType = SourceTypeEnum.DORVOLIN_REL_INDEXFIELD;
                   m_strSourceName = strDisplayedText.Substring(2, strDisplayedText.Length - 3);
                   return;
               }
               if (strDisplayedText.StartsWith(c_strReleaseLinkBatchFieldStart) & strDisplayedText.EndsWith(c_strReleaseLinkFieldEnd))
               {
                   m_oSourceType = SourceTypeEnum.DORVOLIN_REL_BATCHFIELD;
                   m_strSourceName = strDisplayedText.Substring(2, strDisplayedText.Length - 3);
                   return;
               }
               // Example: {Var} gives Substring(1, 3), which is Var. Any text shaped like {x} is
               // read back as a variable, even if it was displayed from a text constant.
               if (strDisplayedText.StartsWith(c_strReleaseLinkKCValueStart) & strDisplayedText.EndsWith(c_strReleaseLinkFieldEnd))
               {
                   m_oSourceType = SourceTypeEnum.DORVOLIN_REL_VARIABLE;
                   m_strSourceName = strDisplayedText.Substring(1, strDisplayedText.Length - 2);
                   return;
               }

               // Anything else, including a lone { or text without a closing brace, is kept whole
               // as a text constant.
               m_oSourceType = SourceTypeEnum.DORVOLIN_REL_TEXTCONSTANT;
               m_strSourceName = strDisplayedText;  
        }
    }
}
