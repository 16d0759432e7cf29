// The product's converter between the admin database and its XML: a batch class is its row of
// the mapping file's root table (AcMap.xml) with the rows of the tables that hang on it, written
// as one element with a child element per row (columns as attributes).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Galtarix.IKdoLib;

namespace Galtarix.DBCopy
{
    /// <summary>
    /// Both converters raise their status and warning text through this delegate.
    /// </summary>
    public delegate void DbCopyMessageEventHandler(ref string strMessage);

    /// <summary>The kinds of item an access right is given on (ProfileRight.TableType).</summary>
    public enum AcAssigneeTypes
    {
        /// <summary>
        /// Stored as ProfileRight.TableType for a right on a batch class. RightID then holds the
        /// class's name.
        /// </summary>
        kAclAssigneeBatchClass = 3
    }

    /// <summary>A batch class that an import created or replaced.</summary>
    public class BatchDefModifiedData
    {
        /// <summary>
        /// Set by ImportBatchClass: New when the name is absent from the database, Renamed under
        /// DuplicateIfExist, and ReplaceExisting under any other transfer mode.
        /// </summary>
        public enum BatchDefDuplicateStatus
        {
            DorvolinAcBatchClassDuplicateStatusNew,
            DorvolinAcBatchClassDuplicateStatusRenamed,
            DorvolinAcBatchClassDuplicateStatusReplaceExisting
        }

        /// <summary>
        /// SourceID comes from the file's key attribute. DestID is looked up by DestName after the
        /// insert, and DestName differs from SourceName only when the class was renamed.
        /// </summary>
        public int SourceID { get; set; }
        public int DestID { get; set; }
        public string SourceName { get; set; }
        public string DestName { get; set; }
        public BatchDefDuplicateStatus DuplicateStatus { get; set; }
    }

    public partial class DbXmlConverter : IDisposable
    {
        /// <summary>
        /// The switch in ImportBatchClass treats UpdateIfExist as its default branch, so any value
        /// other than the first two replaces an existing class.
        /// </summary>
        public enum DorvolinAcTransferModes
        {
            CreateNewIfNotExist,
            DuplicateIfExist,
            UpdateIfExist
        }

        public enum DorvolinAcDatabaseType
        {
            DorvolinAcDbTypeAdmin,
            DorvolinAcDbTypeCapture,
            DORVOLIN_AC_DATABASETYPE_ADMIN = DorvolinAcDbTypeAdmin,
            AcBatchDatabase = DorvolinAcDbTypeCapture
        }

        public enum DorvolinAcXmlDataDefType
        {
            DorvolinAcXmlDtd,
            DORVOLIN_AC_DTD_PATH_FOLDERS = DorvolinAcXmlDtd
        }

        public enum DorvolinAcExportXmlType
        {
            DORVOLIN_AC_EXPORT_XML_THIS_PUBLISHED
        }

        public event DbCopyMessageEventHandler Status;
        public event DbCopyMessageEventHandler Warning;

        /// <summary>
        /// Each mark carries either a database or an XML file. ReadMarked checks XmlFile first, and
        /// the Mark methods do not store the table argument.
        /// </summary>
        private class MarkedObject
        {
            public IKdoDatabase Database;
            public string XmlFile;
            public string Name;
        }

        /// <summary>
        /// Filled by the two Mark methods and emptied by a successful export or import, by
        /// Initialize and by Dispose.
        /// </summary>
        private readonly List<MarkedObject> m_oMarked = new List<MarkedObject>();
        /// <summary>
        /// Cached mapping. The MappingFile setter clears it, so the next use of Map reloads from
        /// the new file.
        /// </summary>
        private AcMap m_oMap;
        private string m_strMappingFile;

        /// <summary>
        /// Checked before each marked class is read. Setting it during an import stops at the next
        /// class, and classes already inserted stay in the database.
        /// </summary>
        public bool Cancel { get; set; }
        public bool CopySamples { get; set; }
        public bool CopySblScripts { get; set; }
        public bool AllowReleaseScripts { get; set; }
        public bool UseUniversalFormat { get; set; }
        public bool IncrementCounters { get; set; }
        public bool IsConverting { get; set; }
        public string SourceExternalFilesPath { get; set; }
        public string DestExternalFilesPath { get; set; }
        public string SourceOcrDictionaryPath { get; set; }
        public string DestOcrDictionaryPath { get; set; }
        public string ExportDataDefinitionFile { get; set; }
        public DorvolinAcXmlDataDefType DataDefinitionType { get; set; }
        public DorvolinAcDatabaseType DatabaseType { get; set; }
        public DorvolinAcTransferModes TransferMode { get; set; }
        /// <summary>
        /// When set, each imported class's source name is mapped to its destination ID, overwriting
        /// any earlier entry for that name.
        /// </summary>
        public Dictionary<string, int> OldNameMap { get; set; }
        public List<string> BatchClassNames { get; set; }
        /// <summary>
        /// Keyed by destination ID. Initialize replaces the dictionary rather than clearing it, so
        /// a reference a caller kept still holds the previous transfer's entries.
        /// </summary>
        public Dictionary<int, BatchDefModifiedData> BatchDefsModified { get; private set; } = new Dictionary<int, BatchDefModifiedData>();

        /// <summary>The mapping file; without one, AcMap.xml beside this assembly.</summary>
        public string MappingFile
        {
            get { return m_strMappingFile; }
            set { m_strMappingFile = value; m_oMap = null; }
        }

        private AcMap Map
        {
            // Loaded on first use. AcMap.Load falls back to AcMap.xml beside the assembly when the
            // file is unset or missing.
            get { return m_oMap ?? (m_oMap = AcMap.Load(m_strMappingFile)); }
        }

        /// <summary>Starts a new transfer into the database: no marked objects, no modified classes.</summary>
        public void Initialize(IKdoDatabase oDatabase)
        {
            m_oMarked.Clear();
            BatchDefsModified = new Dictionary<int, BatchDefModifiedData>();
        }

        /// <summary>
        /// Only the name is stored; the class is read from the database when the export or import
        /// runs, not now.
        /// </summary>
        public void MarkMdbSetupObject(IKdoDatabase oDatabase, string strTable, string strName)
        {
            m_oMarked.Add(new MarkedObject { Database = oDatabase, Name = strName });
        }

        public void MarkXmlSetupObject(string strXmlFile, string strTable, string strName)
        {
            m_oMarked.Add(new MarkedObject { XmlFile = strXmlFile, Name = strName });
        }

        /// <summary>The names of the elements of the table in the XML file (the last argument is not used).</summary>
        public List<string> GetNamesFromXml(string strTable, string strXmlFile, object oReserved)
        {
            return XmlFile.Load(strXmlFile).Root.Elements(strTable).Select(e => (string)e.Attribute("Name")).ToList();
        }

        /// <summary>Writes the marked batch classes to the XML file.</summary>
        public void ExportMarkedSetupObjects(string strXmlFile)
        {
            // The root name matches the root element that ExportSetupDataDefinition declares.
            var oRoot = new XElement("Admin");
            foreach (MarkedObject oMarked in m_oMarked)
            {
                SendStatus("Exporting " + oMarked.Name);
                XElement oElement = ReadMarked(oMarked);
                CopyExternalFiles(oElement.Attribute(Map.Key).Value, oElement.Attribute(Map.Key).Value);
                oRoot.Add(oElement);
            }
            // When ExportDataDefinitionFile is set, the file gets a DOCTYPE naming it.
            XmlFile.Save(oRoot, strXmlFile, ExportDataDefinitionFile);
            // Reached only after the save, so a throw leaves the marks in place.
            m_oMarked.Clear();
        }

        /// <summary>
        /// Imports the marked batch classes under TransferMode: a class whose name the database
        /// holds is left alone (CreateNewIfNotExist), added under a new name (DuplicateIfExist) or
        /// replaced, keeping its ID (UpdateIfExist).
        /// </summary>
        public void ImportMarkedSetupObjectsKdo(IKdoDatabase oDatabase)
        {
            // For each mark: read the class as an element, insert it under the transfer mode,
            // record the result and copy its script folder.
            foreach (MarkedObject oMarked in m_oMarked)
            {
                SendStatus("Importing " + oMarked.Name);
                XElement oElement = ReadMarked(oMarked);
                BatchDefModifiedData oData = ImportBatchClass(oDatabase, oElement);
                // Null means the class was kept under CreateNewIfNotExist; nothing is recorded and
                // no files are copied.
                if (oData == null) continue;
                // Two marks that replace the same class share a destination ID, so the later one
                // overwrites the first entry.
                BatchDefsModified[oData.DestID] = oData;
                if (OldNameMap != null) OldNameMap[oData.SourceName] = oData.DestID;
                if (BatchClassNames != null) BatchClassNames.Add(oData.DestName);
                // IDs become folder names: source 10 reads Scripts\0000000A, destination 26 writes
                // Scripts\0000001A.
                CopyExternalFiles(oData.SourceID.ToString(), oData.DestID.ToString());
            }
            m_oMarked.Clear();
        }

        /// <summary>Writes a DTD of the mapped tables: the root element, one element per table, its columns as attributes.</summary>
        public void ExportSetupDataDefinition(IKdoDatabase oDatabase, string strFile)
        {
            var oText = new System.Text.StringBuilder();
            oText.AppendLine("<!ELEMENT Admin (" + Map.Root + ")*>");
            // All() can yield one table more than once, for example a shared table reached through
            // two references. Grouping by name gives each table a single declaration whose content
            // merges every place it appears.
            foreach (var oTables in Map.RootTable.All().GroupBy(t => t.Name))
            {
                // A table's element may hold its child tables' elements and the shared rows it
                // references, since ReadRow nests both.
                var oElements = oTables.SelectMany(t => t.Children.Select(c => c.Name).Concat(t.Refs.Select(r => r.Table))).Distinct().ToList();
                // For a table A with child B and reference C this writes "<!ELEMENT A (B | C)*>";
                // a table with neither is declared EMPTY.
                oText.AppendLine("<!ELEMENT " + oTables.Key + (oElements.Count == 0 ? " EMPTY>" : " (" + string.Join(" | ", oElements) + ")*>"));
                // Every column is declared #IMPLIED because RowElement drops null columns, so any
                // attribute may be absent.
                foreach (string strColumn in Columns(oDatabase, oTables.Key))
                    oText.AppendLine("<!ATTLIST " + oTables.Key + " " + strColumn + " CDATA #IMPLIED>");
            }
            File.WriteAllText(strFile, oText.ToString());
        }

        /// <summary>Exports the batch class that a published batch class was made from (lBatchID is not used).</summary>
        public void ExportSetupToXml(IKdoDatabase oDatabase, string strXmlFile, int lPubBatchDefID, int lBatchID)
        {
            // Resolves the published batch class to the name of its batch class, which is what the
            // mark holds.
            KdoCommand oCommand = oDatabase.GetNewCommand("SELECT b.Name FROM PublishedBatchDef p JOIN BatchDef b ON b.BatchDefID = p.BatchDefID WHERE p.PubBatchDefID = @PubBatchDefID", CommandType.kdoCmdSQLText);
            oCommand.AddParameter("PubBatchDefID", lPubBatchDefID, 0);
            KdoRecordset oRecordset = oCommand.OpenRecordset();
            if (oRecordset.EOF) throw new ArgumentException("No published batch class " + lPubBatchDefID);
            // Clearing first makes the file hold this one class, whatever was marked before.
            m_oMarked.Clear();
            MarkMdbSetupObject(oDatabase, Map.Root, oRecordset.get_FieldValueString("Name"));
            ExportMarkedSetupObjects(strXmlFile);
        }

        /// <summary>Writes who holds a right on each of the batch classes, by profile name.</summary>
        public void ExportBatchDefRights(IKdoDatabase oDatabase, List<string> oNames, string strXmlFile)
        {
            var oRoot = new XElement("BatchDefRights");
            foreach (string strName in oNames)
            {
                // Rights on batch classes are stored by class name in RightID, so the query
                // matches the name and TableType 3.
                KdoCommand oCommand = oDatabase.GetNewCommand("SELECT p.Name FROM ProfileRight r JOIN Profile p ON p.ProfilePrimaryKey = r.ProfilePrimaryKey WHERE r.TableType = @TableType AND r.RightID = @RightID", CommandType.kdoCmdSQLText);
                oCommand.AddParameter("TableType", (int)AcAssigneeTypes.kAclAssigneeBatchClass, 0);
                oCommand.AddParameter("RightID", strName, 32);
                // One Right element per profile holding a right; a class with none adds nothing.
                for (KdoRecordset oRecordset = oCommand.OpenRecordset(); !oRecordset.EOF; oRecordset.MoveNext())
                    oRoot.Add(new XElement("Right", new XAttribute("BatchDef", strName), new XAttribute("Profile", oRecordset.get_FieldValueString("Name"))));
            }
            XmlFile.Save(oRoot, strXmlFile, null);
        }

        /// <summary>Gives the profiles of the file (those the database holds) their rights on the imported batch classes.</summary>
        public void ImportBatchDefRights(IKdoDatabase oDatabase, Dictionary<int, BatchDefModifiedData> oModified, string strXmlFile)
        {
            // A missing rights file gives no rights and raises no error.
            if (!File.Exists(strXmlFile)) return;
            XElement oRoot = XmlFile.Load(strXmlFile).Root;
            foreach (BatchDefModifiedData oData in oModified.Values)
                foreach (XElement oRight in oRoot.Elements("Right").Where(r => (string)r.Attribute("BatchDef") == oData.SourceName))
                {
                    // The profile is found by name in this database. A name it lacks inserts
                    // nothing, and a right that conflicts with an existing row is skipped instead
                    // of failing.
                    KdoCommand oCommand = oDatabase.GetNewCommand("INSERT OR IGNORE INTO ProfileRight (ProfilePrimaryKey, TableType, RightID) SELECT ProfilePrimaryKey, @TableType, @RightID FROM Profile WHERE Name = @Profile", CommandType.kdoCmdSQLText);
                    oCommand.AddParameter("TableType", (int)AcAssigneeTypes.kAclAssigneeBatchClass, 0);
                    oCommand.AddParameter("RightID", oData.DestName, 32);
                    oCommand.AddParameter("Profile", (string)oRight.Attribute("Profile"), 255);
                    oCommand.Execute(false);
                }
        }

        public void Dispose()
        {
            m_oMarked.Clear();
        }

        private XElement ReadMarked(MarkedObject oMarked)
        {
            // Err().Raise throws, so a cancelled transfer ends here before the next class is read.
            if (Cancel)
                Microsoft.VisualBasic.Information.Err().Raise(122, "DbXmlConverter", "The transfer was cancelled.");
            if (oMarked.XmlFile != null)
            {
                // Only the root's direct children of the batch class table are searched, and the
                // first one with a matching Name wins.
                XElement oElement = XmlFile.Load(oMarked.XmlFile).Root.Elements(Map.Root).FirstOrDefault(e => (string)e.Attribute("Name") == oMarked.Name);
                if (oElement == null) throw new ArgumentException("The file " + oMarked.XmlFile + " holds no batch class " + oMarked.Name);
                return oElement;
            }
            // With several rows of that name, the first row read is used.
            KdoRecordset oRecordset = Select(oMarked.Database, Map.Root, "Name", oMarked.Name);
            if (oRecordset.EOF) throw new ArgumentException("No batch class " + oMarked.Name);
            return ReadRow(oMarked.Database, Map.RootTable, oRecordset);
        }

        /// <summary>The current row with the shared rows it points at and, nested, the rows that hang on it.</summary>
        private static XElement ReadRow(IKdoDatabase oDatabase, AcMap.Table oTable, KdoRecordset oRecordset)
        {
            // Builds the row's element, then nests two kinds of rows. The first is each shared row
            // it points at, found by the shared table's key; a null reference or a key with no row
            // adds nothing. The second is, for tables with a key, every row of each child table
            // whose Parent column equals this row's key. For example, a class with key 5 gathers
            // each child row whose parent column holds 5, and each of those gathers its own in
            // turn.
            XElement oElement = RowElement(oTable.Name, oRecordset);
            foreach (AcMap.Reference oRef in oTable.Refs)
            {
                object vValue = oRecordset.get_FieldValue(oRef.Column);
                if (vValue == null || vValue is DBNull) continue;
                KdoRecordset oShared = Select(oDatabase, oRef.Table, oRef.Key, vValue);
                if (!oShared.EOF) oElement.Add(ReadRow(oDatabase, oRef.Shared, oShared));
            }
            // A table without a key can have no rows hung on it, so its children are not read.
            if (oTable.Key != null)
            {
                object vKey = oRecordset.get_FieldValue(oTable.Key);
                foreach (AcMap.Table oChild in oTable.Children)
                    for (KdoRecordset oRows = Select(oDatabase, oChild.Name, oChild.Parent, vKey); !oRows.EOF; oRows.MoveNext())
                        oElement.Add(ReadRow(oDatabase, oChild, oRows));
            }
            return oElement;
        }

        /// <summary>Inserts the row (without its key unless given), the shared rows it needs and the rows nested in it; returns its new key.</summary>
        private static object InsertRow(IKdoDatabase oDatabase, AcMap.Table oTable, XElement oRow, Dictionary<string, object> oSet)
        {
            // The file's key is left out so the database assigns a new one.
            var oValues = oRow.Attributes().Where(a => a.Name.LocalName != oTable.Key).ToDictionary(a => a.Name.LocalName, a => (object)a.Value);
            foreach (AcMap.Reference oRef in oTable.Refs)
            {
                XElement oShared = oRow.Element(oRef.Table);
                // A reference column is rewritten to the destination's key of the shared row,
                // since the file's value is a key from the source.
                if (oShared != null) oValues[oRef.Column] = SharedRow(oDatabase, oRef, oShared);
            }
            // Applied last so it overrides the file: the parent key for child rows, and the name
            // and kept ID for the batch class.
            foreach (var oValue in oSet) oValues[oValue.Key] = oValue.Value;
            Insert(oDatabase, oTable.Name, oValues);
            // Rows of a keyless table get no children inserted.
            if (oTable.Key == null) return null;
            // Unless the key was set, the new row's key is taken as the table's largest key after
            // the insert.
            object vKey = oSet.ContainsKey(oTable.Key) ? oSet[oTable.Key] : LastKey(oDatabase, oTable.Name, oTable.Key);
            foreach (AcMap.Table oChild in oTable.Children)
                foreach (XElement oChildRow in oRow.Elements(oChild.Name))
                    InsertRow(oDatabase, oChild, oChildRow, new Dictionary<string, object> { { oChild.Parent, vKey } });
            return vKey;
        }

        /// <summary>The key of the shared row of that name in the database; a row it lacks is added with the rows nested in it.</summary>
        private static object SharedRow(IKdoDatabase oDatabase, AcMap.Reference oRef, XElement oShared)
        {
            // Shared rows are matched by name, not key, so two classes that name the same shared
            // row end up pointing at one destination row.
            string strName = (string)oShared.Attribute(oRef.NameColumn);
            KdoRecordset oRows = Select(oDatabase, oRef.Table, oRef.NameColumn, strName);
            if (!oRows.EOF) return oRows.get_FieldValue(oRef.Key);
            // A shared row the database lacks is added with its own child rows. An empty set means
            // its key comes from LastKey.
            return InsertRow(oDatabase, oRef.Shared, oShared, new Dictionary<string, object>());
        }

        /// <summary>Deletes the rows that hang on the row with the key, then the row.</summary>
        private static void DeleteRow(IKdoDatabase oDatabase, AcMap.Table oTable, string strColumn, object vValue)
        {
            // Each matching row's child rows go first, depth-first, then the rows themselves.
            // Shared rows are not followed, so they stay for other classes that use them.
            if (oTable.Key != null && oTable.Children.Count > 0)
                for (KdoRecordset oRows = Select(oDatabase, oTable.Name, strColumn, vValue); !oRows.EOF; oRows.MoveNext())
                    foreach (AcMap.Table oChild in oTable.Children)
                        DeleteRow(oDatabase, oChild, oChild.Parent, oRows.get_FieldValue(oTable.Key));
            Delete(oDatabase, oTable.Name, strColumn, vValue);
        }

        private static object LastKey(IKdoDatabase oDatabase, string strTable, string strKey)
        {
            return oDatabase.OpenRecordset("SELECT MAX([" + strKey + "]) FROM [" + strTable + "]").get_FieldValue(0);
        }

        private BatchDefModifiedData ImportBatchClass(IKdoDatabase oDatabase, XElement oElement)
        {
            // The explicit int cast throws when the element has no key attribute.
            var oData = new BatchDefModifiedData
            {
                SourceName = (string)oElement.Attribute("Name"),
                SourceID = (int)oElement.Attribute(Map.Key),
                DuplicateStatus = BatchDefModifiedData.BatchDefDuplicateStatus.DorvolinAcBatchClassDuplicateStatusNew
            };
            oData.DestName = oData.SourceName;
            // -1 stands for "no class of that name".
            int nExisting = FindID(oDatabase, oData.SourceName);
            int nKeepID = -1;
            if (nExisting >= 0)
            {
                switch (TransferMode)
                {
                    case DorvolinAcTransferModes.CreateNewIfNotExist:
                        SendWarning("The batch class " + oData.SourceName + " exists and is left as it is.");
                        return null;
                    case DorvolinAcTransferModes.DuplicateIfExist:
                        // The loop first tests the source name itself, which exists, then tries "
                        // (2)", " (3)" and so on. If "Invoices" and "Invoices (2)" exist, the copy
                        // becomes "Invoices (3)".
                        for (int n = 2; FindID(oDatabase, oData.DestName) >= 0; n++)
                            oData.DestName = oData.SourceName + " (" + n + ")";
                        oData.DuplicateStatus = BatchDefModifiedData.BatchDefDuplicateStatus.DorvolinAcBatchClassDuplicateStatusRenamed;
                        break;
                    default:
                        // The old class goes with every row hung on it, and its ID is reused so
                        // that references by ID still hold.
                        DeleteRow(oDatabase, Map.RootTable, Map.Key, nExisting);
                        nKeepID = nExisting;
                        oData.DuplicateStatus = BatchDefModifiedData.BatchDefDuplicateStatus.DorvolinAcBatchClassDuplicateStatusReplaceExisting;
                        break;
                }
            }
            var oSet = new Dictionary<string, object> { { "Name", oData.DestName } };
            if (nKeepID >= 0) oSet[Map.Key] = nKeepID;
            InsertRow(oDatabase, Map.RootTable, oElement, oSet);
            // The ID is read back by name rather than taken from InsertRow.
            oData.DestID = FindID(oDatabase, oData.DestName);
            return oData;
        }

        /// <summary>Copies the batch class's script folder (Scripts\&lt;its ID as 8 hex digits&gt;) when CopySblScripts is set.</summary>
        private void CopyExternalFiles(string strSourceID, string strDestID)
        {
            // Nothing is copied unless CopySblScripts is set and both roots are given.
            if (!CopySblScripts || string.IsNullOrEmpty(SourceExternalFilesPath) || string.IsNullOrEmpty(DestExternalFilesPath)) return;
            // int.Parse throws on an ID that is not a decimal number.
            string strSource = Path.Combine(Path.Combine(SourceExternalFilesPath, "Scripts"), int.Parse(strSourceID).ToString("X8"));
            string strDest = Path.Combine(Path.Combine(DestExternalFilesPath, "Scripts"), int.Parse(strDestID).ToString("X8"));
            // A class without a script folder copies nothing, and identical source and destination
            // paths are not copied onto themselves.
            if (Directory.Exists(strSource) && Path.GetFullPath(strSource) != Path.GetFullPath(strDest))
                CopyFolder(strSource, strDest);
        }

        /// <summary>
        /// Files that already exist are overwritten. Files the destination has but the source lacks
        /// are kept.
        /// </summary>
        internal static void CopyFolder(string strFrom, string strTo)
        {
            Directory.CreateDirectory(strTo);
            foreach (string strFile in Directory.GetFiles(strFrom))
                File.Copy(strFile, Path.Combine(strTo, Path.GetFileName(strFile)), true);
            foreach (string strDir in Directory.GetDirectories(strFrom))
                CopyFolder(strDir, Path.Combine(strTo, Path.GetFileName(strDir)));
        }

        private int FindID(IKdoDatabase oDatabase, string strName)
        {
            KdoRecordset oRecordset = Select(oDatabase, Map.Root, "Name", strName);
            // Returns the first matching row's key.
            return oRecordset.EOF ? -1 : oRecordset.get_FieldValueLong(Map.Key);
        }

        internal static KdoRecordset Select(IKdoDatabase oDatabase, string strTable, string strColumn, object vValue)
        {
            // Table and column names come from the map and are bracketed into the text; only the
            // value is passed as a parameter.
            KdoCommand oCommand = oDatabase.GetNewCommand("SELECT * FROM [" + strTable + "] WHERE [" + strColumn + "] = @Value", CommandType.kdoCmdSQLText);
            oCommand.AddParameter("Value", vValue, 0);
            return oCommand.OpenRecordset();
        }

        internal static void Delete(IKdoDatabase oDatabase, string strTable, string strColumn, object vValue)
        {
            // Deletes every row that matches, not just one.
            KdoCommand oCommand = oDatabase.GetNewCommand("DELETE FROM [" + strTable + "] WHERE [" + strColumn + "] = @Value", CommandType.kdoCmdSQLText);
            oCommand.AddParameter("Value", vValue, 0);
            oCommand.Execute(false);
        }

        /// <summary>Inserts a row of the values whose columns the table has; the others are left out.</summary>
        internal static void Insert(IKdoDatabase oDatabase, string strTable, Dictionary<string, object> oValues)
        {
            KdoRecordset oRecordset = oDatabase.OpenTableForInsert(strTable);
            // Column names are compared case-insensitively. A value with no matching column, such
            // as a file attribute the table does not have, is silently left out.
            var oColumns = new HashSet<string>(Enumerable.Range(0, oRecordset.FieldCount).Select(i => oRecordset.get_FieldName(i)), StringComparer.OrdinalIgnoreCase);
            oRecordset.AddNew();
            foreach (var oValue in oValues.Where(v => oColumns.Contains(v.Key)))
                oRecordset.set_FieldValue(oValue.Key, oValue.Value);
            oRecordset.Update();
            oRecordset.Close();
        }

        internal static List<string> Columns(IKdoDatabase oDatabase, string strTable)
        {
            // Names come back in the table's field order, which sets the order of the ATTLIST
            // lines.
            KdoRecordset oRecordset = oDatabase.OpenTableForInsert(strTable);
            return Enumerable.Range(0, oRecordset.FieldCount).Select(i => oRecordset.get_FieldName(i)).ToList();
        }

        internal static XElement RowElement(string strTable, KdoRecordset oRecordset)
        {
            var oElement = new XElement(strTable);
            for (int i = 0; i < oRecordset.FieldCount; i++)
            {
                object vValue = oRecordset.get_FieldValue(i);
                // Null and DBNull columns get no attribute, and the invariant culture writes 1.5
                // as "1.5" whatever the locale.
                if (vValue != null && !(vValue is DBNull))
                    oElement.Add(new XAttribute(oRecordset.get_FieldName(i), Convert.ToString(vValue, CultureInfo.InvariantCulture)));
            }
            return oElement;
        }

        private void SendStatus(string strMessage)
        {
            Status?.Invoke(ref strMessage);
        }

        private void SendWarning(string strMessage)
        {
            Warning?.Invoke(ref strMessage);
        }
    }

    /// <summary>The mapping file: the batch class table, the tables that hang on it and the shared rows they point at.</summary>
    internal class AcMap
    {
        internal class Reference
        {
            /// <summary>
            /// The referring table's column holding the shared row's key; Key and NameColumn are
            /// the shared table's key and name columns.
            /// </summary>
            public string Column;
            public string Table;
            public string Key;
            public string NameColumn;
            public List<Table> Children = new List<Table>();

            /// <summary>The shared table with the tables whose rows hang on its rows.</summary>
            public Table Shared
            {
                // A new Table is built on each call. Its Refs list is empty, so a shared table's
                // own references are never followed.
                get { return new Table { Name = Table, Key = Key, Children = Children }; }
            }
        }

        internal class Table
        {
            public string Name;
            public string Key;
            public string Parent;
            public List<Table> Children = new List<Table>();
            public List<Reference> Refs = new List<Reference>();

            public IEnumerable<Table> All()
            {
                // Depth-first: the table itself, then its child tables and its shared tables, each
                // with everything under it.
                return new[] { this }.Concat(Children.Concat(Refs.Select(r => r.Shared)).SelectMany(c => c.All()));
            }
        }

        public Table RootTable;
        public string Root { get { return RootTable.Name; } }
        public string Key { get { return RootTable.Key; } }

        public static AcMap Load(string strFile)
        {
            // The path is checked with forward slashes, matching how XmlFile opens files.
            if (string.IsNullOrEmpty(strFile) || !File.Exists(strFile.Replace('\\', '/')))
                strFile = Path.Combine(Path.GetDirectoryName(typeof(AcMap).Assembly.Location), "AcMap.xml");
            // Only the first Table element under the file's root is read.
            return new AcMap { RootTable = Read(XmlFile.Load(strFile).Root.Element("Table")) };
        }

        private static Table Read(XElement oTable)
        {
            // Nested Table elements become child tables, and Ref elements become references with
            // their own nested tables. The Ref's Name attribute names the column used to match
            // shared rows, and missing attributes stay null.
            return new Table
            {
                Name = (string)oTable.Attribute("Name"),
                Key = (string)oTable.Attribute("Key"),
                Parent = (string)oTable.Attribute("Parent"),
                Children = oTable.Elements("Table").Select(Read).ToList(),
                Refs = oTable.Elements("Ref").Select(r => new Reference { Column = (string)r.Attribute("Column"), Table = (string)r.Attribute("Table"), Key = (string)r.Attribute("Key"), NameColumn = (string)r.Attribute("Name"), Children = r.Elements("Table").Select(Read).ToList() }).ToList()
            };
        }
    }

    /// <summary>Reads and writes the converter's XML files (a DOCTYPE names the data definition file when one is set).</summary>
    internal static class XmlFile
    {
        public static XDocument Load(string strFile)
        {
            // Ignoring DTDs lets files that Save wrote with a DOCTYPE load, since the reader's
            // default settings reject one.
            using (var oReader = System.Xml.XmlReader.Create(strFile.Replace('\\', '/'), new System.Xml.XmlReaderSettings { DtdProcessing = System.Xml.DtdProcessing.Ignore }))
                return XDocument.Load(oReader);
        }

        public static void Save(XElement oRoot, string strFile, string strDataDefinition)
        {
            var oDocument = new XDocument(oRoot);
            if (!string.IsNullOrEmpty(strDataDefinition))
                oDocument.AddFirst(new XDocumentType(oRoot.Name.LocalName, null, strDataDefinition, null));
            string strPath = strFile.Replace('\\', '/');
            // The target folder is created when missing.
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(strPath)));
            oDocument.Save(strPath);
        }
    }

    public partial class DbXmlConverter
    {
        /// <summary>The tables of a batch's runtime data (a batch database, db/batch/*.sql).</summary>
        private static readonly string[] s_astrRuntimeTables = { "Batch", "Document", "BatchPage" };

        /// <summary>
        /// Copies a batch's runtime rows (those of the runtime tables with its BatchID) from the
        /// source database into the destination, under the new batch ID and published batch class;
        /// the destination's own rows of the batch are kept (the caller clears them first).
        /// nSessionID names the conversion's session (not stored).
        /// </summary>
        public void ImportRuntimeFromDb2(IKdoDatabase oSource, IKdoDatabase oDest, int nSessionID, int nPubBatchDefID, int nBatchID)
        {
            // Tables are copied in array order, Batch first.
            foreach (string strTable in s_astrRuntimeTables)
            {
                KdoCommand oCommand = oSource.GetNewCommand("SELECT * FROM [" + strTable + "] WHERE BatchID = @BatchID", CommandType.kdoCmdSQLText);
                oCommand.AddParameter("BatchID", nBatchID, 0);
                for (KdoRecordset oRows = oCommand.OpenRecordset(); !oRows.EOF; oRows.MoveNext())
                {
                    // A case-insensitive dictionary lets the overrides below hit the columns
                    // whatever case the source gives them.
                    var oValues = Enumerable.Range(0, oRows.FieldCount).ToDictionary(i => oRows.get_FieldName(i), i => oRows.get_FieldValue(i), StringComparer.OrdinalIgnoreCase);
                    oValues["BatchID"] = nBatchID;
                    // Only tables that have a PublishedBatchDefID column are re-pointed.
                    if (oValues.ContainsKey("PublishedBatchDefID")) oValues["PublishedBatchDefID"] = nPubBatchDefID;
                    // Every source column is passed, keys included, and Insert drops those the
                    // destination table lacks.
                    Insert(oDest, strTable, oValues);
                }
            }
        }
    }
}
