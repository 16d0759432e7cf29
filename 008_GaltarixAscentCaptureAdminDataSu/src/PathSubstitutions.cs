/*
 * Rewrites paths, connection strings and other stored values in the capture administration
 * database using Old/New rules read from configuration, either directly or after a user reviews
 * the candidates in a dialog. The constructor loads the rules into a case-insensitive table,
 * storing regex rules under a "regex:"-prefixed key, and compiles an XSLT that rewrites matching
 * Connection and Workgroup attributes. For each batch class, DoSubstitutions or ExecuteDatabase
 * runs the image-directory, release-setup and external-field passes inside a transaction. The
 * shared m_bIsLoadForm flag picks the mode. When it is set, each pass only records candidate
 * values into m_SubstitutedItemColl through LoadSubstitution; when it is clear, each pass writes
 * substituted values back through Substitution. SubstituteReleaseSetups rebuilds
 * m_oReleaseSetupList for each batch class, and the later release steps read that list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Xml;
using System.Xml.XPath;
using System.Xml.Xsl;
using Galtarix.ACConfiguration;
using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Log;
using Galtarix.CaptureDataObjects;
using Galtarix.IKdoLib;
using Galtarix.SharePoint.ConnectorInterface.Validation;
using Microsoft.Win32;

namespace Galtarix.AscentCapture.AdminDataSubstitution
{
    public partial class PathSubstitutions
    {

        /// <summary>
        /// Names one recordset column to rewrite. PathSubstitution marks columns whose new value
        /// SubstituteValues checks on disk with ValidateSubstitutionPath, but only when
        /// ValidatePath has been set to true.
        /// </summary>
        internal class SubstitutionField
        {
            private string m_strFieldName;
            private bool m_bPathSubstitution;

            /// <summary>
            /// The single-argument form gives a column with no path check, as used for ImageDir and
            /// ConnectString.
            /// </summary>
            public SubstitutionField(string strFieldName)
                : this(strFieldName, false)
            {
            }

            public SubstitutionField(
                string strFieldName,
                bool bPathSubstitution)
            {
                m_strFieldName = strFieldName;
                m_bPathSubstitution = bPathSubstitution;
            }

            public string FieldName { get { return m_strFieldName; } }

            public bool PathSubstitution { get { return m_bPathSubstitution; } }
        }

        /// <summary>
        /// Keyed by the original value found in the database. Each entry holds the proposed new
        /// value and one description per place the value was seen, so a value used by several
        /// settings becomes one dialog row. ExecuteDatabase clears it at the start of every run,
        /// and DoSubstitutionsWithUI clears it after the dialog returns OK.
        /// </summary>
        private Dictionary<string, SubstitutionItem> m_SubstitutedItemColl = new Dictionary<string, SubstitutionItem>();

        /// <summary>
        /// In-memory picture of one release setup, built from its ReleaseLink rows. AddReleaseLink
        /// sorts each link into a per-storage list by its StorageFolder type, and the
        /// Get...StoragePath methods join one list into a backslash-separated path. The three
        /// default-storage flags start true and are overwritten from CustomProperty rows in
        /// SubstituteReleaseSetups.
        /// </summary>
        internal class ReleaseSetup
        {
            private string m_strName;
            private string m_strType;
            private string m_strBatchClass;
            private string m_strDocClass;
            private Int32 m_nRelSetupID;
            private Boolean m_bOCRDefaultStorage;
            private Boolean m_bIMGDefaultStorage;
            private Boolean m_bPDFDefaultStorage;

            private List<ReleaseLink> m_oOCRStorageFolder;
            private List<ReleaseLink> m_oDefaultStorageFolder;
            private List<ReleaseLink> m_oPDFStorageFolder;
            private List<ReleaseLink> m_oIndexStorageFolder;
            private List<ReleaseLink> m_oImageStorageFolder;
            /// <summary>
            /// Public because SubstituteReleaseLink_TextConstant reads it directly. It holds only
            /// links whose StorageFolder is UNKOWN and whose SourceType is a text constant.
            /// </summary>
            public List<ReleaseLink> m_oTextConstantReleaseLink;   

            /// <summary>
            /// The flags start true, so a setup with no "... Default Storage" property builds its
            /// image, PDF and OCR paths from the default storage list.
            /// </summary>
            public ReleaseSetup(Int32 nRelSetupID)
            {
                m_bOCRDefaultStorage = true;
                m_bIMGDefaultStorage = true;
                m_bPDFDefaultStorage = true;

                m_oOCRStorageFolder = new List<ReleaseLink>();
                m_oDefaultStorageFolder = new List<ReleaseLink>();
                m_oPDFStorageFolder = new List<ReleaseLink>();
                m_oIndexStorageFolder = new List<ReleaseLink>();
                m_oImageStorageFolder = new List<ReleaseLink>();
                m_oTextConstantReleaseLink = new List<ReleaseLink>();

                m_nRelSetupID = nRelSetupID;
            }

            public String Name
            {
                get { return m_strName; }
                set { m_strName = value; }
            }

            public String Type
            {
                get { return m_strType; }
                set { m_strType = value; }
            }

            public String BatchName
            {
                get { return m_strBatchClass; }
                set { m_strBatchClass = value; }
            }

            public String DocName
            {
                get { return m_strDocClass; }
                set { m_strDocClass = value; }
            }

            /// <summary>
            /// Comparison for List.Sort in BuildPath that orders links by ascending Index. The
            /// subtraction gives the sign: Index 3 against Index 1 returns 2, so the Index 1 link
            /// sorts first. Links of different storage folder types throw instead of comparing.
            /// </summary>
            static int CompareReleaseLink(ReleaseLink x, ReleaseLink y)
            {
                if (x.StorageFolder != y.StorageFolder)
                    throw new ArgumentException("Not the same type.");

                if (x == null || y == null)
                    throw new ArgumentException("One argument is null.");

                return x.Index - y.Index;
            }

            #region Storage Properties
            public Boolean IsUseDefaultStorageforPDF
            {
                get { return m_bPDFDefaultStorage; }
                set { m_bPDFDefaultStorage = value; }
            }

            public Boolean IsUseDefaultStorageforOCR
            {
                get { return m_bOCRDefaultStorage; }
                set { m_bOCRDefaultStorage = value; }
            }

            public Boolean IsUseDefaultStorageforImage
            {
                get { return m_bIMGDefaultStorage; }
                set { m_bIMGDefaultStorage = value; }
            }

            /// <summary>
            /// Routes a link into the list for its storage folder type. UNKOWN links are kept only
            /// when they are text constants, and links of any type the switch does not list are
            /// dropped.
            /// </summary>
            public void AddReleaseLink(ReleaseLink oItem)
            {
                switch (oItem.StorageFolder)
                {
                    case ReleaseLink.StorageFolderType.IMAGE:
                        m_oImageStorageFolder.Add(oItem);
                        break;
                    case ReleaseLink.StorageFolderType.PDF:
                        m_oPDFStorageFolder.Add(oItem);
                        break;
                    case ReleaseLink.StorageFolderType.INDEX:
                        m_oIndexStorageFolder.Add(oItem);
                        break;
                    case ReleaseLink.StorageFolderType.OCR:
                        m_oOCRStorageFolder.Add(oItem);
                        break;
                    case ReleaseLink.StorageFolderType.DEFAULT:
                        m_oDefaultStorageFolder.Add(oItem);
                        break;
                    case ReleaseLink.StorageFolderType.UNKOWN:
                        if (oItem.SourceType == ReleaseLink.SourceTypeEnum.DORVOLIN_REL_TEXTCONSTANT)
                        {
                            m_oTextConstantReleaseLink.Add(oItem);
                        }
                        break;
                }
            }

            /// <summary>
            /// Sorts the given list in place by Index, then appends each link's displayed text,
            /// adding a backslash after every segment that does not already end in one. Trailing
            /// backslashes are trimmed at the end. An empty list gives an empty string.
            /// </summary>
            private String BuildPath(List<ReleaseLink> oPathList)
            {
                String strPath = String.Empty;
                // Sorting here means every path read sees the segments in Index order, whatever
                // order the rows arrived in.
                oPathList.Sort(CompareReleaseLink);

                for (Int32 nPos = 0; nPos < oPathList.Count; nPos++)
                {
                    strPath += oPathList[nPos].GetDisplayedText();

                    if (!strPath.EndsWith("\\"))
                        strPath += "\\";
                }

                // Trace: segments "C:\" (Index 1) and "Out" (Index 2) give "C:\", then "C:\Out\",
                // and the trim leaves "C:\Out". A lone "C:\" segment is trimmed to "C:".
                return strPath.TrimEnd('\\');
            }

            /// <summary>
            /// When the PDF flag is true, the default storage links are used instead of the
            /// PDF-specific list. The image and OCR getters below follow the same rule with their
            /// own flags.
            /// </summary>
            public String GetPDFStoragePath()
            {
                if (m_bPDFDefaultStorage)
                    return BuildPath(m_oDefaultStorageFolder);
                else
                    return BuildPath(m_oPDFStorageFolder);
            }

            public String GetImageStoragePath()
            {
                if (m_bIMGDefaultStorage)
                    return BuildPath(m_oDefaultStorageFolder);
                else
                    return BuildPath(m_oImageStorageFolder);
            }

            public String GetOCRStoragePath()
            {
                if (m_bOCRDefaultStorage)
                    return BuildPath(m_oDefaultStorageFolder);
                else
                    return BuildPath(m_oOCRStorageFolder);
            }

            /// <summary>
            /// Ignores every default-storage flag. SubstituteCustomProperties uses it as the folder
            /// prefix for index and ASCII file names.
            /// </summary>
            public String GetIndexStoragePath()
            {
                return BuildPath(m_oIndexStorageFolder);
            }

            public String GetDefaultStoragePath()
            {
                return BuildPath(m_oDefaultStorageFolder);
            }

            /// <summary>
            /// Lets SubstituteReleaseLink_StorageFolder replace the default list with the single
            /// link it has just written, so later path reads match the database.
            /// </summary>
            public void ResetDefaultStoragePath()
            {
                m_oDefaultStorageFolder.Clear();
            }

            #endregion
        }

        /// <summary>
        /// Keyed by RelSetupID. SubstituteReleaseSetups clears and refills it for each batch class,
        /// so it only ever holds the setups of the batch class being processed.
        /// </summary>
        private Dictionary<Int32, ReleaseSetup> m_oReleaseSetupList = new Dictionary<Int32, ReleaseSetup>();
        /// <summary>
        /// Column names in the ReleaseSetup recordset. The switch in SubstituteValues matches on
        /// these exact constants to fall back to link-built storage paths when a column is empty.
        /// </summary>
        private const string m_cstrCONNECT_STRING = "ConnectString";
        private const string m_cstrRELEASE_DIR = "ReleaseDir";
        private const string m_cstrTEXT_FILE_DIR = "TextFileDir";
        private const string m_cstrGALTARIX_PDF_DIR = "GaltarixPDFDir";
        private const string m_cstrDEFAULT_STORAGE_FOLDER = "Default Storage Folder";
        /// <summary>
        /// Prefix that marks a substitutions key as a pattern rather than a literal value. A
        /// literal rule and a regex rule with the same Old text can therefore coexist.
        /// </summary>
        private const string m_cstrREGEX = "regex:";

        /// <summary>
        /// Case-insensitive keys, so a literal lookup of "c:\images" finds a rule whose Old is
        /// "C:\Images".
        /// </summary>
        private Hashtable substitutions;
        /// <summary>
        /// Mode switch for every pass: true only records candidates for the dialog, false writes
        /// substituted values. It defaults to false, and LoadDataSubstitution and
        /// SaveDataSubstitution set it.
        /// </summary>
        private bool m_bIsLoadForm;
        /// <summary>
        /// The three external-field dictionaries are keyed by FieldDefID. The first two hold the
        /// Data and Assembly strings from FieldDefCustomStringStorage, and the third holds the
        /// fields the plugin factory parsed.
        /// </summary>
        private Dictionary<Int32, String> m_oExternalFieldDataCol = new Dictionary<Int32, String>();
        private Dictionary<Int32, String> m_oExternalFieldAssemblyCol = new Dictionary<Int32, String>();
        private Dictionary<Int32, IExternalField> m_oExternalFieldCol = new Dictionary<Int32, IExternalField>();

        public PathSubstitutions()
        {
            // Case-insensitive table, so rules whose Old differs only in letter case collapse into
            // one key and the last one read wins.
            substitutions = CollectionsUtil.CreateCaseInsensitiveHashtable();
            xslCustomStringStorageTransform = new XslCompiledTransform();

            XmlDocument xmlConfig = new XmlDocument();
            // With a null resolver, the configuration document does not fetch any external DTD or
            // entity.
            xmlConfig.XmlResolver = null;
            IACConfig acConfig = new ACConfig();
            acConfig.Initialize(null, null);
            // The configuration XML text returned by Read is parsed into the document the rules
            // and the generated XSLT are taken from.
            xmlConfig.LoadXml(acConfig.Read());

            // Rules with an empty Old or New attribute are ignored, both here and, because the
            // XSLT selects the same node set, in the generated transform.
            XmlNodeList oReplaceNodes = xmlConfig.SelectNodes("/ACConfig/AdminDataSubstitution/Replace[@Old != '' and @New != '']");

            // Each rule becomes one entry. A later rule with the same key overwrites an earlier
            // one, because the indexer assigns rather than adds.
            foreach (XmlNode node in oReplaceNodes)
            {
                String strKey = node.Attributes["Old"].Value;
                String strValue = node.Attributes["New"].Value;

                // The outer try also covers a missing UseRegex attribute: the indexer then returns
                // null, reading Value throws, and the catch stores the rule as a literal.
                try
                {
                    // Only the exact text "1" makes a regex rule. Any other UseRegex value stores
                    // the rule as a literal.
                    if (node.Attributes["UseRegex"].Value == "1")
                    {
                        try
                        {
                            // The pattern is compiled here only so an invalid one gets logged. The
                            // rule is still stored, and Substitution later skips it because its
                            // own Regex constructor throws inside an empty catch.
                            new Regex(strKey);
                        }
                        catch (Exception Ex)
                        {
                            CaptureLog objLogger = new CaptureLog();
                            objLogger.LogError("Regex ", new StackFrame().GetFileLineNumber(), 0, 0, 0, 0, Ex.Message, String.Empty, String.Empty);
                        }
                        substitutions[m_cstrREGEX + strKey] = strValue;
                    }
                    else

                        substitutions[strKey] = strValue;
                }
                catch
                {
                    substitutions[strKey] = strValue;
                }
            }

            #region Transform XSLT

            // Stylesheet that generates a stylesheet. Run over the configuration, it emits an
            // identity template plus, for each Replace rule with non-empty Old and New, one
            // template. That template matches a Connection or Workgroup attribute whose value
            // equals Old after both are lowercased with translate over A–Z, and rewrites it to
            // New. For example, the rule Old="\\srv\db" New="\\new\db" turns Connection="\\SRV\DB"
            // into Connection="\\new\db". Regex rules are treated here as literal text.
            const string strCustomStringStorageTransformXSLT =
            @"<?xml version=""1.0"" encoding=""utf-16""?>
            <xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">
              <xsl:output method=""xml"" encoding=""utf-16"" omit-xml-declaration=""no"" indent=""yes""/>
              <xsl:template match=""/"">
                <xsl:element name=""xsl:stylesheet"">
                  <xsl:attribute name=""version"">1.0</xsl:attribute>
                  <xsl:element name=""xsl:output"">
                    <xsl:attribute name=""method"">xml</xsl:attribute>
                    <xsl:attribute name=""encoding"">utf-16</xsl:attribute>
                    <xsl:attribute name=""omit-xml-declaration"">yes</xsl:attribute>
                  </xsl:element>
                  <xsl:element name=""xsl:template"">
                    <xsl:attribute name=""match"">@*|node()</xsl:attribute>
                    <xsl:element name=""xsl:copy"">
                      <xsl:element name=""xsl:apply-templates"">
                        <xsl:attribute name=""select"">@*|node()</xsl:attribute>
                      </xsl:element>
                    </xsl:element>
                  </xsl:element>
                  <xsl:apply-templates select=""ACConfig/AdminDataSubstitution/Replace[@Old != '' and @New != '']""/>
                </xsl:element>
              </xsl:template>
              <xsl:template match=""Replace"">
                <xsl:element name=""xsl:template"">
                  <xsl:attribute name=""match"">@Connection[translate(.,'ABCDEFGHIJKLMNOPQRSTUVWXYZ','abcdefghijklmnopqrstuvwxyz')=translate('<xsl:value-of select=""@Old""/>','ABCDEFGHIJKLMNOPQRSTUVWXYZ','abcdefghijklmnopqrstuvwxyz')]|@Workgroup[translate(.,'ABCDEFGHIJKLMNOPQRSTUVWXYZ','abcdefghijklmnopqrstuvwxyz')=translate('<xsl:value-of select=""@Old""/>','ABCDEFGHIJKLMNOPQRSTUVWXYZ','abcdefghijklmnopqrstuvwxyz')]</xsl:attribute>
                  <xsl:element name=""xsl:attribute"">
                    <xsl:attribute name=""name"">{name()}</xsl:attribute>
                    <xsl:element name=""xsl:text""><xsl:value-of select=""@New""/></xsl:element>
                  </xsl:element>
                </xsl:element>
              </xsl:template>
            </xsl:stylesheet>";

            #endregion

            // The generator stylesheet is parsed and compiled first; it is then applied to the
            // configuration itself.
            XmlDocument oCustomStringStorageTransformDoc = new XmlDocument();
            oCustomStringStorageTransformDoc.LoadXml(strCustomStringStorageTransformXSLT);

            XPathNavigator oTransformNavigator = oCustomStringStorageTransformDoc.CreateNavigator();

            XslCompiledTransform xsltTransComp = new XslCompiledTransform();
            xsltTransComp.Load(oTransformNavigator, null, null);

            StringWriter stringWriter = new StringWriter();
            XmlTextWriter transform = new XmlTextWriter(stringWriter);

            // The output is the per-rule stylesheet, written as text into stringWriter.
            xsltTransComp.Transform(xmlConfig.CreateNavigator(), null, transform);

            XmlDocument oFinalStylesheet = new XmlDocument();
            // The text is parsed back into a document so it can be compiled. The generated rule
            // templates carry predicates, which gives them a higher default priority than the
            // identity template, so they win on matching attributes.
            oFinalStylesheet.LoadXml(stringWriter.ToString());

            xslCustomStringStorageTransform.Load(oFinalStylesheet.CreateNavigator(), null, null);
        }

        /// <summary>
        /// Write-only switch that defaults to false, so no path is checked on disk unless a caller
        /// turns it on.
        /// </summary>
        private bool m_bValidatePath;
        public bool ValidatePath
        {
            set { m_bValidatePath = value; }
        }

        /// <summary>
        /// DoSubstitutions does nothing when this is false. Rules added through UpdateSubstitutions
        /// also count.
        /// </summary>
        public bool HasSubstitution()
        {
            return substitutions.Count > 0;
        }

        /// <summary>
        /// Lookup order: an exact, case-insensitive literal key first. Otherwise the regex rules
        /// are tried in Hashtable enumeration order, which is unspecified, and the first pattern
        /// that matches wins; Regex.Replace then rewrites every match in the value. For example,
        /// pattern "^C:" with New "D:" turns "C:\scan\in" into "D:\scan\in". The method returns
        /// defaultValue when value is null or empty, when no rule matches, or when the regex result
        /// is empty.
        /// </summary>
        public string Substitution(string value, string defaultValue)
        {
            if (!String.IsNullOrEmpty(value) && substitutions.Contains(value))
            {
                return (string)substitutions[value];
            }
            else if (!String.IsNullOrEmpty(value))
            {
                IEnumerator oEnum = substitutions.Keys.GetEnumerator();

                String strValue = "";
                while (oEnum.MoveNext())
                {
                    String strKey = oEnum.Current.ToString();
                    String strNewValue = (String)substitutions[strKey];

                    // Only prefixed keys are patterns here. Literal keys already failed the exact
                    // lookup above and are skipped.
                    if (strKey.StartsWith(m_cstrREGEX))
                    {
                        strKey = strKey.Substring(m_cstrREGEX.Length);

                        try
                        {
                            // The pattern is recompiled on every call. An invalid pattern throws
                            // here and the empty catch moves on to the next key.
                            Regex regex = new Regex(strKey);

                            if (regex.IsMatch(value))
                            {
                                strValue = regex.Replace(value, strNewValue);

                                CaptureLog objLogger = new CaptureLog();
                                // Each regex replacement is recorded through CaptureLog.LogError
                                // with the pattern and an "old => new" text.
                                objLogger.LogError("Regex ", new StackFrame().GetFileLineNumber(), 0, 0, 0, 0, strKey, value + " => " + strValue, String.Empty);
                                // Stops at the first matching pattern, so no later pattern is
                                // applied to the result.
                                break;
                            }
                        }
                        catch
                        {
                        }
                    }
                }

                // An empty replacement result counts as no match and gives back defaultValue.
                if (String.IsNullOrEmpty(strValue))
                    return defaultValue;
                else
                    return strValue;
            }
            else
            {
                return defaultValue;
            }
        }

        /// <summary>
        /// Uses the same matching as Substitution, without the log entry, but resolves to ""
        /// instead of a default. It then records the value, its proposed new value and where it was
        /// found in m_SubstitutedItemColl for the dialog. A null or empty value is matched against
        /// nothing and is not recorded.
        /// </summary>
        public void LoadSubstitution(string value, SubstitutionDescription Description)
        {
            string strNewValue;

            if (!String.IsNullOrEmpty(value) && substitutions.Contains(value))
            {
                strNewValue = (string)substitutions[value];
            }
            else if (!String.IsNullOrEmpty(value))
            {
                IEnumerator oEnum = substitutions.Keys.GetEnumerator();

                String strValue = "";
                while (oEnum.MoveNext())
                {
                    String strKey = oEnum.Current.ToString();
                    String strNewVal = (String)substitutions[strKey];

                    if (strKey.StartsWith(m_cstrREGEX))
                    {
                        strKey = strKey.Substring(m_cstrREGEX.Length);

                        try
                        {
                            Regex regex = new Regex(strKey);

                            if (regex.IsMatch(value))
                            {
                                strValue = regex.Replace(value, strNewVal);
                                break;
                            }
                        }
                        catch
                        {
                        }
                    }
                }

                if (String.IsNullOrEmpty(strValue))
                    strNewValue = "";
                else
                    strNewValue = strValue;
            }
            else
            {
                strNewValue = "";
            }

            if (!string.IsNullOrEmpty(value))
            {
                // When a value repeats, its first proposed new value is kept and only the new
                // description is appended, so the dialog shows one row with every place the value
                // is used.
                if (!m_SubstitutedItemColl.ContainsKey(value))
                {
                    SubstitutionItem oItemStructure = new SubstitutionItem();
                    oItemStructure.m_strCurrentItem = value;
                    oItemStructure.m_strNewItem = strNewValue;
                    oItemStructure.m_oDescriptionColl = new List<SubstitutionDescription>();
                    oItemStructure.m_oDescriptionColl.Add(Description);
                    m_SubstitutedItemColl.Add(value, oItemStructure);
                }
                else
                {
                    m_SubstitutedItemColl[value].m_oDescriptionColl.Add(Description);
                }
            }
        }

        #region External field

        /// <summary>
        /// Reads the custom string storage of fields in this batch class whose FieldDef has no
        /// OriginalName, and collects each field's Data and Assembly strings. The plugin factory
        /// then parses them and lists the values that can be substituted. In load mode those values
        /// go to the dialog list; in write mode they are substituted and each parsed field's XML is
        /// written back. Both callers swallow exceptions from this method, so a failure here does
        /// not roll back the other passes.
        /// </summary>
        private void SubstituteExternalFields(IKdoDatabase oKdoDatabase, Int32 nBatchDefId)
        {
            // The parsed fields are those of one batch class at a time.
            m_oExternalFieldCol.Clear();
            // Only FieldDefIDs that have a Data row are added, so a field with just an Assembly
            // row is never parsed.
            HashSet<Int32> oExternalFieldIDCol = new HashSet<Int32>();
            // Load ExternalFile.Data and ExternalFile.Assembly
            KdoCommand oKdoCommand = oKdoDatabase.GetNewCommand("#", CommandType.kdoCmdSQLText);
            using (KcCommand oCommand = new KcCommand(ref oKdoCommand))
            {
                // The UNION takes field IDs from both the batch-level user fields and the index
                // fields of every document class attached to the batch class, removing duplicates.
                // nBatchDefId is an int formatted straight into the text.
                oKdoCommand.Command = string.Format("SELECT * FROM FieldDefCustomStringStorage WHERE FieldDefID IN ( \n" +
                               "SELECT DISTINCT FieldDefID FROM UserFldDef WHERE FieldDefID IN (Select FieldDefID FROM FieldDef WHERE OriginalName='' OR OriginalName IS NULL) AND BatchDefID = {0} \n" +
                               "UNION \n" +
                               "SELECT DISTINCT FieldDefID FROM IndexField WHERE FieldDefID IN (Select FieldDefID FROM FieldDef WHERE OriginalName='' OR OriginalName IS NULL) AND DocDefID IN (SELECT DocDefID FROM BatchDef_DocDef WHERE BatchDefID = {0}))", nBatchDefId);

                KdoRecordset oKdoRecordset = oKdoCommand.OpenRecordset();
                using (KcRecordset oRecordset = new KcRecordset(ref oKdoRecordset))
                {
                    oKdoRecordset.Table = "FieldDefCustomStringStorage";

                    while (!oKdoRecordset.EOF)
                    {
                        String strName = oKdoRecordset.get_FieldValueString("Name");

                        // A row can match at most one of the two names; rows with any other Name
                        // are ignored.
                        if (strName.Equals("Galtarix.ExternalField.Data"))
                        {
                            String strExternalFieldData = oKdoRecordset.get_FieldValueString("Value");
                            Int32 nFieldDefId = oKdoRecordset.get_FieldValueLong("FieldDefID");

                            m_oExternalFieldDataCol[nFieldDefId] = strExternalFieldData;
                            oExternalFieldIDCol.Add(nFieldDefId);
                        }
                        if (strName.Equals("Galtarix.ExternalField.Assembly"))
                        {
                            String strExternalFieldAssembly = oKdoRecordset.get_FieldValueString("Value");
                            Int32 nFieldDefId = oKdoRecordset.get_FieldValueLong("FieldDefID");

                            m_oExternalFieldAssemblyCol[nFieldDefId] = strExternalFieldAssembly;
                        }
                        oKdoRecordset.MoveNext();
                    }

                    oKdoRecordset.Close();
                }
            }

            // Get substituted value by field
            Hashtable oHashTable = ExternalField_SubstitutableValues(ref oExternalFieldIDCol);

            // In load mode each substitutable value is listed with the batch class name. The key
            // supplied by the factory becomes the property shown in the dialog.
            if (m_bIsLoadForm)
            {
                // Get Batch Name
                foreach (DictionaryEntry oEntry in oHashTable)
                {
                    String strKey = (String)oEntry.Key;
                    String strValue = (String)(oEntry.Value);
                    SubstitutionDescription oDescription = new SubstitutionDescription();
                    oDescription.m_strConnectorName = "";
                    oDescription.m_strConnectorType = "";
                    // Queries the BatchDef name once for every listed entry.
                    oDescription.m_strBatchClass = GetBatchDefName(oKdoDatabase, nBatchDefId);
                    oDescription.m_strDocClass = "";
                    oDescription.m_strType = "Microsoft SharePoint";
                    oDescription.m_strProperty = strKey;

                    LoadSubstitution(strValue, oDescription);
                }
            }
            else
            {
                // Get value after substitution
                Hashtable oNewHashTable = new Hashtable();
                // Builds a map from each old value to its new value, and only for values that some
                // rule actually changes. That map is then handed to ExternalField_DoSubstitution
                // by reference.
                foreach (DictionaryEntry oEntry in oHashTable)
                {
                    String strValue = (String)oEntry.Value;
                    String strNewValue = Substitution(strValue, "");

                    // Because Substitution is called with "" as the default, an empty result means
                    // no rule matched and the value is left out of the map.
                    if (strNewValue.CompareTo("") != 0)
                        oNewHashTable[strValue] = strNewValue;
                }

                ExternalField_DoSubstitution(ref oNewHashTable);

                // Update Field
                foreach (Int32 nFieldDefId in m_oExternalFieldCol.Keys)
                {
                    UpdateExternalField(oKdoDatabase, nFieldDefId, m_oExternalFieldCol[nFieldDefId].ToXml());
                }
            }
        }

        /// <summary>
        /// Reads an assembly path from a registry value under LocalMachine, loads that assembly,
        /// and creates an instance of the first type that implements IFieldFactory. It then parses
        /// each collected field's Data XML and keeps a parsed field only when the field's stored
        /// Assembly string equals the registry path. Finally it asks the factory for the
        /// substitutable values of the kept fields. It returns null when the registry value is
        /// absent.
        /// </summary>
        private Hashtable ExternalField_SubstitutableValues(ref HashSet<int> oExternalFieldIDCol)
        {
            RegistryKey oRegistryKey = Registry.LocalMachine.OpenSubKey("Software\\\\Galtarix Image Products\\\\Validation Plugins\\\\SharePoint\\\\", false);
            String strExternalFileAssembly = (String)oRegistryKey.GetValue("Assembly");

            oRegistryKey.Close();

            if (strExternalFileAssembly == null)
            {
                return null;
            }

            Assembly assembly = Assembly.LoadFrom(strExternalFileAssembly);
            Type pluginType = assembly.GetTypes()
                    .First(p => typeof(IFieldFactory).IsAssignableFrom(p));

            if (pluginType == null)
            {
                return null;
            }

            IFieldFactory fieldFactory = Activator.CreateInstance(pluginType) as IFieldFactory;
            if (fieldFactory == null)
            {
                return null;
            }

            foreach (Int32 nFieldDefId in oExternalFieldIDCol)
            {
                IExternalField oExternalField = fieldFactory.FromXml(m_oExternalFieldDataCol[nFieldDefId]);

                if (oExternalField != null)
                {
                    // String.CompareTo is culture-sensitive and case-sensitive, so a stored path
                    // that differs from the registry value only in letter case does not match and
                    // the field is skipped.
                    if (strExternalFileAssembly.CompareTo(m_oExternalFieldAssemblyCol[nFieldDefId]) == 0)
                    {
                        m_oExternalFieldCol[nFieldDefId] = oExternalField;
                    }
                }
            }

            return fieldFactory.SubstitutableValues(ref m_oExternalFieldCol);
        }

        #endregion

        #region Xml/XSLT Custom String Storage Transform

        /// <summary>
        /// Compiled once in the constructor from the configuration's Replace rules.
        /// </summary>
        private XslCompiledTransform xslCustomStringStorageTransform;

        /// <summary>
        /// Parses the given XML text and copies it unchanged, except that any Connection or
        /// Workgroup attribute whose value equals a rule's Old, ignoring A–Z case, gets that rule's
        /// New value. It returns the transformed text.
        /// </summary>
        public string XmlSubstitution(string value)
        {
            // Load the xml document in which to transform.
            System.IO.StringReader stringReader = new System.IO.StringReader(value);

            XmlTextReader xmlReader = new XmlTextReader(stringReader);
            // The reader fetches no external resources, and it expands entities declared within
            // the document.
            xmlReader.XmlResolver = null;
            xmlReader.EntityHandling = EntityHandling.ExpandEntities;

            XPathDocument xmlDoc = new XPathDocument(xmlReader);

            // Create a writer to store the results
            StringWriter stringWriter = new StringWriter();
            XmlTextWriter transform = new XmlTextWriter(stringWriter);

            // Perform the transformation.
            xslCustomStringStorageTransform.Transform(xmlDoc, null, transform);

            // Return a string form of the transformation
            return stringWriter.ToString();
        }

        #endregion

        /// <summary>
        /// This is a wrapper function for existing DoSubstitutions.
        /// Load and save Data Substitution UI using new UI in case a new BatchClass.
        /// </summary>
        /// <param name="oKdoDatabase">Galtarix database object</param>
        /// <param name="nBatchIDs">Array of batch IDs</param>
        /// <param name="nBatchClassCount">Number of batch IDs</param>
        public void DoSubstitutionsEx(IKdoDatabase oKdoDatabase, int[] nBatchIDs, int nBatchClassCount, bool bCheckNewBatchClass)
        {
            //Load UI according to the flag
            try
            {
                if (bCheckNewBatchClass)
                {
                    //Load UI with new BatchIDs
                    ArrayList batchesDefIDCollection = new ArrayList();
                    for (int i = 0; i < nBatchClassCount; i++)
                    {
                        batchesDefIDCollection.Add(nBatchIDs[i]);
                    }
                 
                    DoSubstitutionsWithUI(oKdoDatabase, batchesDefIDCollection);
                    
                }
                else
                {
                    //Intial loading of Admin Module
                    for (int i = 0; i < nBatchClassCount; i++)
                    {
                        // Each batch class commits separately, so an exception on a later class
                        // leaves the earlier ones committed.
                        DoSubstitutions(oKdoDatabase, nBatchIDs[i]);
                    }
                    
                }
            }
            catch (Exception)
            {
                //Error while loading UI
                throw;
            }
        }

        /// <summary>
        /// Does nothing when there are no rules. Otherwise it runs the image-directory,
        /// release-setup and external-field passes in that order inside one transaction.
        /// External-field failures are swallowed; any other exception rolls the transaction back
        /// and is rethrown. It writes values when m_bIsLoadForm is false, which is the default.
        /// </summary>
        public void DoSubstitutions(IKdoDatabase kdoDb, int batchDefId)
        {
            if (HasSubstitution())
            {
                try
                {
                    kdoDb.BeginTransaction();

                    SubstituteImageDir(kdoDb, batchDefId);
                    SubstituteReleaseSetups(kdoDb, batchDefId);

                    try
                    {
                        SubstituteExternalFields(kdoDb, batchDefId);
                    }
                    catch
                    {
                    }

                    kdoDb.CommitTransaction();
                }
                catch (Exception)
                {
                    kdoDb.RollbackTransaction();
                    throw;
                }
            }
        }

        #region UI

        /// <summary>
        /// A load-mode pass first collects candidate values for every batch class, and the dialog
        /// shows them. On OK, the edited pairs become literal rules and a write-mode pass applies
        /// them. On any other result nothing is written.
        /// </summary>
        private void DoSubstitutionsWithUI(IKdoDatabase oKdoDatabase, ArrayList batchesDefIdCol)
        {
            DataSubstitutionForm oForm = new DataSubstitutionForm();

            LoadDataSubstitution(oKdoDatabase, batchesDefIdCol);

            oForm.SetData(ref m_SubstitutedItemColl);
            if (oForm.ShowDialog() == DialogResult.OK)
            {
                m_SubstitutedItemColl.Clear();
                // The items the form returns are copied into a new list before they are merged
                // into the rules.
                List<SubstitutionItem> oSubstitutionItemsColl = new List<SubstitutionItem>(oForm.GetData());

                UpdateSubstitutions(ref oSubstitutionItemsColl);

                SaveDataSubstitution(oKdoDatabase, batchesDefIdCol);
            }
        }

        private void LoadDataSubstitution(IKdoDatabase oKdoDatabase, ArrayList batchesDefIdCol)
        {
            m_bIsLoadForm = true;
            ExecuteDatabase(oKdoDatabase, batchesDefIdCol);
        }

        private void SaveDataSubstitution(IKdoDatabase oKdoDatabase, ArrayList batchesDefIdCol)
        {
            m_bIsLoadForm = false;
            ExecuteDatabase(oKdoDatabase, batchesDefIdCol);
        }

        /// <summary>
        /// Trims both sides and stores each changed pair as a literal rule, overriding any
        /// configuration rule with the same key regardless of case. Pairs whose new value equals
        /// the old are skipped, so untouched rows add no rule. The comparison is case-sensitive:
        /// "C:\A" to "c:\a" does add a rule.
        /// </summary>
        private void UpdateSubstitutions(ref List<SubstitutionItem> oSubstitutionItemsColl)
        {
            foreach (SubstitutionItem oSubstitutionItem in oSubstitutionItemsColl)
            {
                string strKey = oSubstitutionItem.m_strCurrentItem.Trim();
                string strValue = oSubstitutionItem.m_strNewItem.Trim();

                if (strKey != strValue)
                {
                    // A literal key is matched before any regex rule in Substitution, so an edited
                    // value takes precedence over the pattern that may have produced it.
                    this.substitutions[strKey] = strValue;
                }
            }
        }

        /// <summary>
        /// Runs all batch classes in a single transaction, in whichever mode m_bIsLoadForm holds.
        /// It clears m_SubstitutedItemColl so the dialog reflects only this run. Unlike
        /// DoSubstitutions it does not check HasSubstitution, so a load pass also lists values that
        /// no rule matches, with an empty proposed value.
        /// </summary>
        private void ExecuteDatabase(IKdoDatabase oKdoDatabase, ArrayList batchesDefIdCol)
        {
            try
            {
                oKdoDatabase.BeginTransaction();
                m_SubstitutedItemColl.Clear();

                foreach (Object batchDefId in batchesDefIdCol)
                {
                    // The list holds boxed ints added by DoSubstitutionsEx.
                    Int32 nBatchDefId = Convert.ToInt32(batchDefId);

                    SubstituteImageDir(oKdoDatabase, nBatchDefId);
                    SubstituteReleaseSetups(oKdoDatabase, nBatchDefId);

                    try
                    {
                        SubstituteExternalFields(oKdoDatabase, nBatchDefId);
                    }
                    catch
                    {
                    }
                }
                oKdoDatabase.CommitTransaction();
            }
            catch (Exception)
            {
                oKdoDatabase.RollbackTransaction();
                throw;
            }
        }
        #endregion

        /// <summary>
        /// Works on the single BatchDef row for this ID and handles only its ImageDir column, which
        /// is never path-checked. Setting Table to "BatchDef" makes SubstituteValues read the batch
        /// class name for the dialog description.
        /// </summary>
        private void SubstituteImageDir(IKdoDatabase oKdoDatabase, int batchDefId)
        {
            KdoCommand oKdoCommand = oKdoDatabase.GetNewCommand("qryBatchDef_FromID", CommandType.kdoCmdQuery);
            using (KcCommand oCommand = new KcCommand(ref oKdoCommand))
            {
                KdoParameter oKdoParameter = oKdoCommand.AddParameter("BatchDefID", batchDefId, 0, ParameterType.kdoParamInput);
                using (KcParameter oParameter = new KcParameter(ref oKdoParameter))
                {
                    KdoRecordset oKdoRecordset = oKdoCommand.OpenRecordset();
                    using (KcRecordset kdoRs = new KcRecordset(ref oKdoRecordset))
                    {
                        oKdoRecordset.Table = "BatchDef";
                        this.SubstituteValues(oKdoRecordset, new SubstitutionField[] { new SubstitutionField("ImageDir") });

                        oKdoRecordset.Close();
                    }
                }
            }
        }

        #region Release Setup

        /// <summary>
        /// Runs in a fixed order. It rebuilds m_oReleaseSetupList from the joined ReleaseLink rows,
        /// applies the default-storage flags from CustomProperty, and handles the custom
        /// properties. It then handles the ReleaseSetup columns and finally the release links.
        /// Every later step reads the list, and SubstituteValues also relies on the flags, so the
        /// list must be complete before they run.
        /// </summary>
        private void SubstituteReleaseSetups(IKdoDatabase oKdoDatabase, Int32 nBatchDefId)
        {
            m_oReleaseSetupList.Clear();
            KdoCommand oKdoCommand = oKdoDatabase.GetNewCommand("#", CommandType.kdoCmdSQLText);
            using (KcCommand oCommand = new KcCommand(ref oKdoCommand))
            {
                // The inner joins mean a setup without any ReleaseLink row, script or document
                // class never enters the list, and later steps treat it as unknown. ORDER BY keeps
                // each setup's rows together.
                oKdoCommand.Command = string.Format("SELECT ReleaseScript.DisplayName,ReleaseLink.Source, ReleaseLink.SourceType, ReleaseLink.Destination, ReleaseSetup.RelSetupID, ReleaseSetup.Name AS RelName, DocumentDef.Name AS DocName, ReleaseSetup.UserName, BatchDef.Name AS BatchClassName, BatchDef.BatchDefID  \n" +
                                "FROM BatchDef INNER JOIN ReleaseSetup ON BatchDef.BatchDefID = ReleaseSetup.BatchDefID \n" +
                                " INNER JOIN ReleaseScript ON ReleaseScript.RelScriptID = ReleaseSetup.RelScriptID \n" +
                                " INNER JOIN DocumentDef ON ReleaseSetup.DocDefID = DocumentDef.DocDefID \n" +
                                " INNER JOIN ReleaseLink ON ReleaseLink.RelSetupID = ReleaseSetup.RelSetupID \n" +
                                " WHERE ReleaseSetup.BatchDefID = {0} \n" +
                                "ORDER BY ReleaseSetup.RelSetupID", nBatchDefId);

                KdoRecordset oKdoRecordset = oKdoCommand.OpenRecordset();
                using (KcRecordset oRecordset = new KcRecordset(ref oKdoRecordset))
                {

                    oKdoRecordset.Table = "ReleaseLink";

                    while (!oKdoRecordset.EOF)
                    {
                        Int32 nId = oKdoRecordset.get_FieldValueLong("RelSetupID");
                        String strRelSetupName = oKdoRecordset.get_FieldValueString("RelName");
                        String strType = oKdoRecordset.get_FieldValueString("DisplayName");
                        String strBatchClass = oKdoRecordset.get_FieldValueString("BatchClassName");
                        String strDocClass = oKdoRecordset.get_FieldValueString("DocName");

                        // The first row of a setup creates its entry, and every row, including
                        // that first one, adds one link to it.
                        if (!m_oReleaseSetupList.ContainsKey(nId))
                        {
                            ReleaseSetup oReleaseSetUp = new ReleaseSetup(nId);
                            oReleaseSetUp.Name = strRelSetupName;
                            oReleaseSetUp.Type = strType;
                            oReleaseSetUp.BatchName = strBatchClass;
                            oReleaseSetUp.DocName = strDocClass;
                            m_oReleaseSetupList.Add(nId, oReleaseSetUp);
                        }

                        ReleaseSetup oReleaseSetupItem = m_oReleaseSetupList[nId];

                        String destination = oKdoRecordset.get_FieldValueString("Destination");
                        Int32 nSourceType = oKdoRecordset.get_FieldValueLong("SourceType");
                        String source = oKdoRecordset.get_FieldValueString("Source");
                        ReleaseLink oItem = new ReleaseLink(source, nSourceType, destination);
                        oReleaseSetupItem.AddReleaseLink(oItem);

                        oKdoRecordset.MoveNext();
                    }
                    oKdoRecordset.Close();
                }
            }

            oKdoCommand = oKdoDatabase.GetNewCommand("#", CommandType.kdoCmdSQLText);
            using (KcCommand oCommand = new KcCommand(ref oKdoCommand))
            {
                // Reads the CustomProperty rows of every setup, not only this batch class. Rows
                // whose RelSetupID is not in the list are skipped below.
                oKdoCommand.Command = "SELECT * \n" +
                "FROM CustomProperty \n" +
                "ORDER BY RelSetupID";

                KdoRecordset oKdoRecordset = oKdoCommand.OpenRecordset();
                using (KcRecordset oRecordset = new KcRecordset(ref oKdoRecordset))
                {

                    oKdoRecordset.Table = "CustomProperty";

                    while (!oKdoRecordset.EOF)
                    {
                        String strPropertyName = oKdoRecordset.get_FieldValueString("Name");
                        Int32 nRelSetupId = oKdoRecordset.get_FieldValueLong("RelSetupID");
                        String strValue = oKdoRecordset.get_FieldValueString("Value");

                        if (m_oReleaseSetupList.ContainsKey(nRelSetupId))
                        {
                            ReleaseSetup oReleaseSetUp = m_oReleaseSetupList[nRelSetupId];

                            // TryParse sets its out value to false on failure, so "True" gives
                            // true while "1" or "yes" gives false, which selects the specific
                            // storage list.
                            Boolean bIsDefaultStorage = true;

                            switch (strPropertyName)
                            {
                                case "IMG Default Storage":
                                    Boolean.TryParse(strValue, out bIsDefaultStorage);
                                    oReleaseSetUp.IsUseDefaultStorageforImage = bIsDefaultStorage;
                                    break;
                                case "PDF Default Storage":
                                    Boolean.TryParse(strValue, out bIsDefaultStorage);
                                    oReleaseSetUp.IsUseDefaultStorageforPDF = bIsDefaultStorage;
                                    break;
                                case "OCR Default Storage":
                                    Boolean.TryParse(strValue, out bIsDefaultStorage);
                                    oReleaseSetUp.IsUseDefaultStorageforOCR = bIsDefaultStorage;
                                    break;
                                default:
                                    break;
                            }
                        }

                        oKdoRecordset.MoveNext();
                    }

                    oKdoRecordset.Close();
                }
            }
            SubstituteCustomProperties(oKdoDatabase, nBatchDefId);

            oKdoCommand = oKdoDatabase.GetNewCommand("qryReleaseSetup_002", CommandType.kdoCmdQuery);
            using (KcCommand oCommand = new KcCommand(ref oKdoCommand))
            {
                KdoParameter oKdoParameter = oKdoCommand.AddParameter("BatchDefID", nBatchDefId, 0, ParameterType.kdoParamInput);
                using (KcParameter oParameter = new KcParameter(ref oKdoParameter))
                {
                    KdoRecordset oKdoRecordset = oKdoCommand.OpenRecordset();
                    using (KcRecordset oRecordset = new KcRecordset(ref oKdoRecordset))
                    {
                        oKdoRecordset.Table = "ReleaseSetup";

                        // ConnectString is substituted without a path check; the three directory
                        // columns are checked when validation is on.
                        SubstitutionField[] arrSubstitutionFields = new SubstitutionField[] {
                    new SubstitutionField(m_cstrCONNECT_STRING),
                    new SubstitutionField(m_cstrRELEASE_DIR, true),
                    new SubstitutionField(m_cstrTEXT_FILE_DIR, true),
                    new SubstitutionField(m_cstrGALTARIX_PDF_DIR, true)
                };

                        SubstituteValues(oKdoRecordset, arrSubstitutionFields);

                        oKdoRecordset.Close();
                    }
                }
            }
            SubstituteReleaseLink(oKdoDatabase, nBatchDefId);
        }

        /// <summary>
        /// Walks every row. On a ReleaseSetup row, an empty directory column falls back to the
        /// storage path built from that setup's links. If the setup uses default storage for that
        /// kind of file, the column is neither listed nor written, because
        /// SubstituteReleaseLink_StorageFolder handles the default storage links.
        /// </summary>
        private void SubstituteValues(IKdoRecordset recordset, SubstitutionField[] arrSubstitutionFields)
        {
            while (!recordset.EOF)
            {
                // BatchDef rows keep ID 0 and take the batch name, which gives them the "Image
                // Dir" description.
                Int32 nReleaseSetupId = 0;
                String strBatchName = "";

                if (recordset.Table.Equals("ReleaseSetup", StringComparison.CurrentCultureIgnoreCase))
                {
                    nReleaseSetupId = recordset.get_FieldValueLong("RelSetupID");
                }

                if (recordset.Table.Equals("BatchDef", StringComparison.CurrentCultureIgnoreCase))
                {
                    strBatchName = recordset.get_FieldValueString("Name");
                }

                foreach (SubstitutionField oSubstitutionField in arrSubstitutionFields)
                {
                    string strOriginalValue = recordset.get_FieldValueString(oSubstitutionField.FieldName);
                    Boolean bDefaultStorage = false;
                    // The fallback applies only when the column is empty and the setup is in the
                    // list.
                    if (String.IsNullOrEmpty(strOriginalValue) && m_oReleaseSetupList.ContainsKey(nReleaseSetupId))
                    {
                        switch (oSubstitutionField.FieldName)
                        {
                            case m_cstrRELEASE_DIR:
                                strOriginalValue = m_oReleaseSetupList[nReleaseSetupId].GetImageStoragePath();
                                bDefaultStorage = m_oReleaseSetupList[nReleaseSetupId].IsUseDefaultStorageforImage;
                                break;
                            case m_cstrGALTARIX_PDF_DIR:
                                strOriginalValue = m_oReleaseSetupList[nReleaseSetupId].GetPDFStoragePath();
                                bDefaultStorage = m_oReleaseSetupList[nReleaseSetupId].IsUseDefaultStorageforPDF;
                                break;
                            case m_cstrTEXT_FILE_DIR:
                                strOriginalValue = m_oReleaseSetupList[nReleaseSetupId].GetOCRStoragePath();
                                bDefaultStorage = m_oReleaseSetupList[nReleaseSetupId].IsUseDefaultStorageforOCR;
                                break;
                            default:
                                break;
                        }
                    }

                    if (!bDefaultStorage)
                    {
                        if (m_bIsLoadForm)
                        {
                            SubstitutionDescription oDescription = new SubstitutionDescription();
                            if (m_oReleaseSetupList.ContainsKey(nReleaseSetupId))
                            {
                                oDescription.m_strConnectorName = m_oReleaseSetupList[nReleaseSetupId].Name;
                                oDescription.m_strConnectorType = m_oReleaseSetupList[nReleaseSetupId].Type;
                                oDescription.m_strBatchClass = m_oReleaseSetupList[nReleaseSetupId].BatchName;
                                oDescription.m_strDocClass = m_oReleaseSetupList[nReleaseSetupId].DocName;
                                oDescription.m_strType = "Release Setup";
                            }
                            else
                            {
                                oDescription.m_strConnectorName = "";
                                oDescription.m_strConnectorType = "";
                                oDescription.m_strBatchClass = strBatchName;
                                oDescription.m_strDocClass = "";
                                oDescription.m_strType = "Image Dir";
                            }

                            oDescription.m_strProperty = oSubstitutionField.FieldName;


                            LoadSubstitution(strOriginalValue, oDescription);
                        }
                        else
                        {
                            // Because the original value is the default, every non-empty column is
                            // written back even when no rule matches. A path built from links is
                            // written into a column that was empty. For example, an empty
                            // ReleaseDir whose image links build "C:\Out" is stored as "C:\Out",
                            // or as its substitute.
                            string newValue = Substitution(strOriginalValue, strOriginalValue);
                            if (!string.IsNullOrEmpty(newValue))
                            {
                                if (m_bValidatePath && oSubstitutionField.PathSubstitution)
                                {
                                    // A path that fails the check throws, and the caller's catch
                                    // rolls back the whole transaction.
                                    ValidateSubstitutionPath(newValue);
                                }

                                recordset.set_FieldValue(oSubstitutionField.FieldName, newValue);
                                recordset.Update();
                            }
                        }
                    }
                }
                recordset.MoveNext();
            }
        }

        /// <summary>
        /// Walks the custom properties this stored procedure returns for the batch class. In load
        /// mode, values of known setups are listed. In write mode a substituted value replaces the
        /// row's Value. When no rule matches an index or ASCII file name, the full path (index
        /// storage path, "\", name) is tried instead. If that full path matches, the row is deleted
        /// and later replaced by an "Index File Name" row holding the full substituted path.
        /// </summary>
        private void SubstituteCustomProperties(IKdoDatabase kdoDb, Int32 nBatchDefId)
        {
            KdoCommand oKdoCommand = kdoDb.GetNewCommand("procGetReleaseSetupCustomProps", CommandType.kdoCmdStoredProc);
            using (KcCommand oCommand = new KcCommand(ref oKdoCommand))
            {
                KdoParameter oKdoParameter = oKdoCommand.AddParameter("lBatchDefID", nBatchDefId, 0, ParameterType.kdoParamInput);
                using (KcParameter oParameter = new KcParameter(ref oKdoParameter))
                {
                    KdoRecordset oKdoRecordset = oKdoCommand.OpenRecordset();
                    // The replacement rows are collected during the walk and inserted only after
                    // it, so no row is added to the recordset while it is being read.
                    Dictionary<Int32, string> oIndexFileList = new Dictionary<Int32, string>();

                    using (KcRecordset kdoRs = new KcRecordset(ref oKdoRecordset))
                    {
                        oKdoRecordset.Table = "CustomProperty";

                        while (!oKdoRecordset.EOF)
                        {
                            string strValue = oKdoRecordset.get_FieldValueString("Value");
                            Int32 nRelSetupId = oKdoRecordset.get_FieldValueLong("RelSetupID");

                            if (m_bIsLoadForm)
                            {
                                SubstitutionDescription oDescription = new SubstitutionDescription();

                                if (m_oReleaseSetupList.ContainsKey(nRelSetupId))
                                {
                                    oDescription.m_strConnectorName = m_oReleaseSetupList[nRelSetupId].Name;
                                    oDescription.m_strConnectorType = m_oReleaseSetupList[nRelSetupId].Type;
                                    oDescription.m_strBatchClass = m_oReleaseSetupList[nRelSetupId].BatchName;
                                    oDescription.m_strDocClass = m_oReleaseSetupList[nRelSetupId].DocName;
                                    oDescription.m_strProperty = oKdoRecordset.get_FieldValueString("Name");
                                    oDescription.m_strType = "Release Setup";
                                    LoadSubstitution(strValue, oDescription);
                                }
                                else if (((oKdoRecordset.get_FieldValueString("Name").Equals("Custom Index File Name", StringComparison.CurrentCultureIgnoreCase))
                                                    || (oKdoRecordset.get_FieldValueString("Name").Equals("ASCII File Name", StringComparison.CurrentCultureIgnoreCase))) && m_oReleaseSetupList.ContainsKey(nRelSetupId))
                                {
                                    strValue = m_oReleaseSetupList[nRelSetupId].GetIndexStoragePath() + @"\" + strValue;

                                    oDescription.m_strProperty = oKdoRecordset.get_FieldValueString("Name");

                                    LoadSubstitution(strValue, oDescription);
                                }
                            }
                            else
                            {
                                string newValue;

                                // With "" as the default, an empty result means no rule matched
                                // and the row is left untouched.
                                newValue = Substitution(strValue, "");

                                if (newValue.Length > 0)
                                {
                                    // The row's own PathSubstitution column decides whether this
                                    // value is checked on disk.
                                    bool pathSubstitution = (oKdoRecordset.get_FieldValueShort("PathSubstitution") != 0);

                                    if (m_bValidatePath)
                                    {
                                        if (pathSubstitution)
                                        {
                                            ValidateSubstitutionPath(newValue);
                                        }
                                    }

                                    oKdoRecordset.set_FieldValue("Value", newValue);
                                    oKdoRecordset.Update();
                                }
                                else if (((oKdoRecordset.get_FieldValueString("Name").Equals("Custom Index File Name", StringComparison.CurrentCultureIgnoreCase))
                                                    || (oKdoRecordset.get_FieldValueString("Name").Equals("ASCII File Name", StringComparison.CurrentCultureIgnoreCase))))
                                {
                                    if (m_oReleaseSetupList.ContainsKey(nRelSetupId))
                                    {
                                        // Example: index path "C:\Idx" and name "out.txt" give
                                        // "C:\Idx\out.txt". A rule from that to "D:\Idx\out.txt"
                                        // deletes this row and adds an "Index File Name" row with
                                        // "D:\Idx\out.txt".
                                        strValue = m_oReleaseSetupList[nRelSetupId].GetIndexStoragePath() + @"\" + strValue;

                                        string strIndexName = Substitution(strValue, "");

                                        if (!string.IsNullOrEmpty(strIndexName))
                                        {
                                            oIndexFileList.Add(nRelSetupId, strIndexName);

                                            oKdoRecordset.Delete();
                                            oKdoRecordset.Update();
                                        }
                                    }
                                }
                            }

                            oKdoRecordset.MoveNext();
                        }

                        foreach (KeyValuePair<Int32, String> keyValue in oIndexFileList)
                        {
                            oKdoRecordset.AddNew();

                            oKdoRecordset.set_FieldValue("Name", "Index File Name");
                            oKdoRecordset.set_FieldValue("Value", keyValue.Value);
                            oKdoRecordset.set_FieldValue("RelSetupID", keyValue.Key);

                            oKdoRecordset.Update();
                        }

                        oKdoRecordset.Close();
                    }
                }
            }
        }

        /// <summary>
        /// File.GetAttributes works for both files and directories and throws when the path cannot
        /// be found or read. Any such exception becomes a resource-formatted message number 100
        /// that carries the original text, thrown as the module's exception so the caller rolls
        /// back.
        /// </summary>
        private void ValidateSubstitutionPath(string strPath)
        {
            try
            {
                FileAttributes actualAttributesMask = File.GetAttributes(strPath);
            }
            catch (Exception Ex)
            {
                DorvolinResourceManager oResourceManager = new DorvolinResourceManager("Galtarix.AscentCapture.AdminDataSubstitution.Resource");

                string strException = oResourceManager.GetFormattedString(100, Ex.Message);

                throw new DorvolinException("AdminDataSubstitution",
                    100,
                    strException);
            }
        }

        /// <summary>
        /// Both steps read the storage folders and text constants already loaded into
        /// m_oReleaseSetupList.
        /// </summary>
        private void SubstituteReleaseLink(IKdoDatabase kdoDb, Int32 nBatchDefId)
        {
            //Handle Default Storage Folder
            SubstituteReleaseLink_StorageFolder(kdoDb, nBatchDefId, m_cstrDEFAULT_STORAGE_FOLDER);

            //Handle Text Constant
            SubstituteReleaseLink_TextConstant(kdoDb, nBatchDefId);
        }

        /// <summary>
        /// For each setup's text-constant links, load mode lists the Source value with the link's
        /// Destination as the property. Write mode replaces each changed link: it deletes the
        /// setup's ReleaseLink rows whose Destination matches with LIKE, then inserts one
        /// text-constant row with the new Source and the same Destination.
        /// </summary>
        private void SubstituteReleaseLink_TextConstant(IKdoDatabase kdoDb, Int32 nBatchDefId)
        {
            foreach (Int32 nKey in m_oReleaseSetupList.Keys)
            {
                ReleaseSetup oReleaseSetupItem = m_oReleaseSetupList[nKey];
                List<ReleaseLink> itemCol = oReleaseSetupItem.m_oTextConstantReleaseLink;
                for (int i = 0; i < itemCol.Count; i++)
                {
                    String sourceName = itemCol[i].SourceName;

                    if (m_bIsLoadForm)
                    {
                        SubstitutionDescription oDescription = new SubstitutionDescription();

                        oDescription.m_strConnectorName = m_oReleaseSetupList[nKey].Name;
                        oDescription.m_strConnectorType = m_oReleaseSetupList[nKey].Type;
                        oDescription.m_strBatchClass = m_oReleaseSetupList[nKey].BatchName;
                        oDescription.m_strDocClass = m_oReleaseSetupList[nKey].DocName;
                        oDescription.m_strProperty = itemCol[i].Destination;
                        oDescription.m_strType = "Text Constant";

                        LoadSubstitution(sourceName, oDescription);
                    }
                    else
                    {
                        String strNewSourceName = Substitution(sourceName,sourceName);

                        // With the source as the default, an unchanged value means no rule
                        // applied, and the database is not touched.
                        if (sourceName != strNewSourceName)
                        {
                            KdoCommand oKdoCommand = kdoDb.GetNewCommand("#", CommandType.kdoCmdSQLText);
                            using (KcCommand oCommand = new KcCommand(ref oKdoCommand))
                            {
                                /*
                                 * Remove the link first.
                                 */

                                oKdoCommand.Command = "DELETE FROM ReleaseLink WHERE RelSetupID=" + kdoDb.FormatCommandValue("ReleaseLink", "RelSetupID", nKey, oKdoCommand) +
                                    " AND Destination LIKE " + kdoDb.FormatCommandValue("ReleaseLink", "Destination", itemCol[i].Destination, oKdoCommand);

                                oKdoCommand.Execute(false);

                                /*
                                 * Add a new one.
                                 */

                                KdoRecordset oKdoRecordset = kdoDb.OpenTableForInsert("ReleaseLink");
                                using (KcRecordset oRecordset = new KcRecordset(ref oKdoRecordset))
                                {
                                    oKdoRecordset.AddNew();

                                    oKdoRecordset.set_FieldValue("RelSetupID", nKey);
                                    oKdoRecordset.set_FieldValue("Source", strNewSourceName);
                                    oKdoRecordset.set_FieldValue("SourceType", (int)ReleaseLink.SourceTypeEnum.DORVOLIN_REL_TEXTCONSTANT);
                                    oKdoRecordset.set_FieldValue("Destination", itemCol[i].Destination);
                                    oKdoRecordset.Update();

                                    oKdoRecordset.Close();
                                }
                            }
                        }
                    }
                }
            }
        }

        #endregion

        /// <summary>
        /// Returns an empty string when no BatchDef row has this ID.
        /// </summary>
        private String GetBatchDefName(IKdoDatabase oKdoDatabase, Int32 nBatchDefId)
        {
            String batchDefName = String.Empty;
            KdoCommand oKdoCommand = oKdoDatabase.GetNewCommand("qryBatchDef_FromID", CommandType.kdoCmdQuery);
            using (KcCommand oCommand = new KcCommand(ref oKdoCommand))
            {
                KdoParameter oKdoParameter = oKdoCommand.AddParameter("BatchDefID", nBatchDefId, 0, ParameterType.kdoParamInput);
                using (KcParameter oParameter = new KcParameter(ref oKdoParameter))
                {
                    KdoRecordset oKdoRecordset = oKdoCommand.OpenRecordset();
                    using (KcRecordset oRecordset = new KcRecordset(ref oKdoRecordset))
                    {
                        if (!(oKdoRecordset.EOF))
                        {
                            batchDefName = oKdoRecordset.get_FieldValueString("Name");
                        }

                        oKdoRecordset.Close();
                    }
                }
            }

            return batchDefName;
        }

        /// <summary>
        /// Sets and updates the Value of the external field data row for this field definition.
        /// </summary>
        private void UpdateExternalField(IKdoDatabase oKdoDatabase, Int32 nFieldDefId, String strExternalFileToXml)
        {
            KdoCommand oKdoCommand = oKdoDatabase.GetNewCommand("#", CommandType.kdoCmdSQLText);
            using (KcCommand oCommand = new KcCommand(ref oKdoCommand))
            {
                oKdoCommand.Command = "SELECT * \n" +
                "FROM FieldDefCustomStringStorage \n" +
                "WHERE FieldDefID=" + oKdoDatabase.FormatCommandValue("FieldDefCustomStringStorage", "FieldDefID", nFieldDefId, oKdoCommand) +
                " AND Name=" + oKdoDatabase.FormatCommandValue("FieldDefCustomStringStorage", "Name", "Galtarix.ExternalField.Data", oKdoCommand);

                KdoRecordset oKdoRecordset = oKdoCommand.OpenRecordset();
                using (KcRecordset oRecordset = new KcRecordset(ref oKdoRecordset))
                {
                    oKdoRecordset.Table = "FieldDefCustomStringStorage";

                    while (!oKdoRecordset.EOF)
                    {
                        oKdoRecordset.set_FieldValue("Value", strExternalFileToXml);
                        oKdoRecordset.Update();
                        oKdoRecordset.MoveNext();
                    }
                    oKdoRecordset.Close();

                }
            }
        }

        /// <summary>
        /// Only the default storage folder key is handled. Any other key returns at once and ends
        /// the whole loop. In write mode, a changed default path deletes every link of the setup
        /// whose Destination starts with the key followed by "#". It then inserts one text-constant
        /// link holding the whole new path, with Destination set to the key plus "#1#1".
        /// </summary>
        private void SubstituteReleaseLink_StorageFolder(IKdoDatabase kdoDb, Int32 nBatchDefId, String strKey)
        {
            foreach (Int32 nKey in m_oReleaseSetupList.Keys)
            {
                ReleaseSetup oReleaseSetup = m_oReleaseSetupList[nKey];
                String strStorageFolder = "";

                if (strKey == m_cstrDEFAULT_STORAGE_FOLDER)
                {
                    strStorageFolder = oReleaseSetup.GetDefaultStoragePath();
                }
                else
                {
                    return;
                }

                if (m_bIsLoadForm)
                {
                    SubstitutionDescription oDescription = new SubstitutionDescription();

                    oDescription.m_strConnectorName = m_oReleaseSetupList[nKey].Name;
                    oDescription.m_strConnectorType = m_oReleaseSetupList[nKey].Type;
                    oDescription.m_strBatchClass = m_oReleaseSetupList[nKey].BatchName;
                    oDescription.m_strDocClass = m_oReleaseSetupList[nKey].DocName;
                    oDescription.m_strProperty = m_cstrDEFAULT_STORAGE_FOLDER;
                    oDescription.m_strType = "Release Setup";

                    LoadSubstitution(strStorageFolder, oDescription);
                }
                else
                {
                    String strNewStorageFolder = Substitution(strStorageFolder, strStorageFolder);
                    // Example: links "C:\" and "Scan" build "C:\Scan", and a rule maps it to
                    // "D:\Scan". Both old rows are deleted and a single row with Source "D:\Scan"
                    // is inserted.
                    if (strStorageFolder != strNewStorageFolder)
                    {
                        KdoCommand oKdoCommand = kdoDb.GetNewCommand("#", CommandType.kdoCmdSQLText);
                        using (KcCommand oCommand = new KcCommand(ref oKdoCommand))
                        {
                            oKdoCommand.Command = "DELETE FROM ReleaseLink WHERE RelSetupID=" + kdoDb.FormatCommandValue("ReleaseLink", "RelSetupID", nKey, oKdoCommand) +
                                " AND Destination LIKE " + kdoDb.FormatCommandValue("ReleaseLink", "Destination", strKey + @"#%", oKdoCommand);

                            oKdoCommand.Execute(false);

                            KdoRecordset oKdoRecordset = kdoDb.OpenTableForInsert("ReleaseLink");
                            using (KcRecordset oRecordset = new KcRecordset(ref oKdoRecordset))
                            {
                                oKdoRecordset.AddNew();

                                oKdoRecordset.set_FieldValue("RelSetupID", nKey);
                                oKdoRecordset.set_FieldValue("Source", strNewStorageFolder);
                                oKdoRecordset.set_FieldValue("SourceType", (int)ReleaseLink.SourceTypeEnum.DORVOLIN_REL_TEXTCONSTANT);
                                oKdoRecordset.set_FieldValue("Destination", strKey + "#1#1");
                                oKdoRecordset.Update();

                                oKdoRecordset.Close();
                            }

                            if (strKey == m_cstrDEFAULT_STORAGE_FOLDER)
                            {
                                // The in-memory list is rebuilt to match the single inserted link,
                                // so later reads of the default storage path see the new value.
                                oReleaseSetup.ResetDefaultStoragePath();
                                oReleaseSetup.AddReleaseLink(new ReleaseLink(strNewStorageFolder, 1, strKey + "#1#1"));
                            }
                        }
                    }
                }
            }
        }
    }
}
