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
    public delegate void DbCopyMessageEventHandler(ref string strMessage);

    /// <summary>The kinds of item an access right is given on (ProfileRight.TableType).</summary>
    public enum AcAssigneeTypes
    {
        kAclAssigneeBatchClass = 1
    }

    /// <summary>A batch class that an import created or replaced.</summary>
    public class BatchDefModifiedData
    {
        public enum BatchDefDuplicateStatus
        {
            DorvolinAcBatchClassDuplicateStatusNew,
            DorvolinAcBatchClassDuplicateStatusRenamed,
            DorvolinAcBatchClassDuplicateStatusReplaceExisting
        }

        public int SourceID { get; set; }
        public int DestID { get; set; }
        public string SourceName { get; set; }
        public string DestName { get; set; }
        public BatchDefDuplicateStatus DuplicateStatus { get; set; }
    }

    public class DbXmlConverter : IDisposable
    {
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

        private class MarkedObject
        {
            public IKdoDatabase Database;
            public string XmlFile;
            public string Name;
        }

        private readonly List<MarkedObject> m_oMarked = new List<MarkedObject>();
        private AcMap m_oMap;
        private string m_strMappingFile;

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
        public Dictionary<string, int> OldNameMap { get; set; }
        public List<string> BatchClassNames { get; set; }
        public Dictionary<int, BatchDefModifiedData> BatchDefsModified { get; private set; } = new Dictionary<int, BatchDefModifiedData>();

        /// <summary>The mapping file; without one, AcMap.xml beside this assembly.</summary>
        public string MappingFile
        {
            get { return m_strMappingFile; }
            set { m_strMappingFile = value; m_oMap = null; }
        }

        private AcMap Map
        {
            get { return m_oMap ?? (m_oMap = AcMap.Load(m_strMappingFile)); }
        }

        /// <summary>Starts a new transfer into the database: no marked objects, no modified classes.</summary>
        public void Initialize(IKdoDatabase oDatabase)
        {
            m_oMarked.Clear();
            BatchDefsModified = new Dictionary<int, BatchDefModifiedData>();
        }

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
            var oRoot = new XElement("Admin");
            foreach (MarkedObject oMarked in m_oMarked)
            {
                SendStatus("Exporting " + oMarked.Name);
                XElement oElement = ReadMarked(oMarked);
                CopyExternalFiles(oElement.Attribute(Map.Key).Value, oElement.Attribute(Map.Key).Value);
                oRoot.Add(oElement);
            }
            XmlFile.Save(oRoot, strXmlFile, ExportDataDefinitionFile);
            m_oMarked.Clear();
        }

        /// <summary>
        /// Imports the marked batch classes under TransferMode: a class whose name the database
        /// holds is left alone (CreateNewIfNotExist), added under a new name (DuplicateIfExist) or
        /// replaced, keeping its ID (UpdateIfExist).
        /// </summary>
        public void ImportMarkedSetupObjectsKdo(IKdoDatabase oDatabase)
        {
            foreach (MarkedObject oMarked in m_oMarked)
            {
                SendStatus("Importing " + oMarked.Name);
                XElement oElement = ReadMarked(oMarked);
                BatchDefModifiedData oData = ImportBatchClass(oDatabase, oElement);
                if (oData == null) continue;
                BatchDefsModified[oData.DestID] = oData;
                if (OldNameMap != null) OldNameMap[oData.SourceName] = oData.DestID;
                if (BatchClassNames != null) BatchClassNames.Add(oData.DestName);
                CopyExternalFiles(oData.SourceID.ToString(), oData.DestID.ToString());
            }
            m_oMarked.Clear();
        }

        /// <summary>Writes a DTD of the mapped tables: the root element, one element per table, its columns as attributes.</summary>
        public void ExportSetupDataDefinition(IKdoDatabase oDatabase, string strFile)
        {
            var oText = new System.Text.StringBuilder();
            oText.AppendLine("<!ELEMENT Admin (" + Map.Root + ")*>");
            oText.AppendLine("<!ELEMENT " + Map.Root + " (" + string.Join(" | ", Map.Children.Select(c => c.Name)) + ")*>");
            foreach (AcMap.Table oTable in new[] { new AcMap.Table { Name = Map.Root } }.Concat(Map.Children))
            {
                if (oTable.Name != Map.Root) oText.AppendLine("<!ELEMENT " + oTable.Name + " EMPTY>");
                foreach (string strColumn in Columns(oDatabase, oTable.Name))
                    oText.AppendLine("<!ATTLIST " + oTable.Name + " " + strColumn + " CDATA #IMPLIED>");
            }
            File.WriteAllText(strFile, oText.ToString());
        }

        /// <summary>Exports the batch class that a published batch class was made from (lBatchID is not used).</summary>
        public void ExportSetupToXml(IKdoDatabase oDatabase, string strXmlFile, int lPubBatchDefID, int lBatchID)
        {
            KdoCommand oCommand = oDatabase.GetNewCommand("SELECT b.Name FROM PublishedBatchDef p JOIN BatchDef b ON b.BatchDefID = p.BatchDefID WHERE p.PubBatchDefID = @PubBatchDefID", CommandType.kdoCmdSQLText);
            oCommand.AddParameter("PubBatchDefID", lPubBatchDefID, 0);
            KdoRecordset oRecordset = oCommand.OpenRecordset();
            if (oRecordset.EOF) throw new ArgumentException("No published batch class " + lPubBatchDefID);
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
                KdoCommand oCommand = oDatabase.GetNewCommand("SELECT p.Name FROM ProfileRight r JOIN UserProfile p ON p.ProfileID = r.ProfileID WHERE r.TableType = @TableType AND r.RightID = @RightID", CommandType.kdoCmdSQLText);
                oCommand.AddParameter("TableType", (int)AcAssigneeTypes.kAclAssigneeBatchClass, 0);
                oCommand.AddParameter("RightID", strName, 32);
                for (KdoRecordset oRecordset = oCommand.OpenRecordset(); !oRecordset.EOF; oRecordset.MoveNext())
                    oRoot.Add(new XElement("Right", new XAttribute("BatchDef", strName), new XAttribute("Profile", oRecordset.get_FieldValueString("Name"))));
            }
            XmlFile.Save(oRoot, strXmlFile, null);
        }

        /// <summary>Gives the profiles of the file (those the database holds) their rights on the imported batch classes.</summary>
        public void ImportBatchDefRights(IKdoDatabase oDatabase, Dictionary<int, BatchDefModifiedData> oModified, string strXmlFile)
        {
            if (!File.Exists(strXmlFile)) return;
            XElement oRoot = XmlFile.Load(strXmlFile).Root;
            foreach (BatchDefModifiedData oData in oModified.Values)
                foreach (XElement oRight in oRoot.Elements("Right").Where(r => (string)r.Attribute("BatchDef") == oData.SourceName))
                {
                    KdoCommand oCommand = oDatabase.GetNewCommand("INSERT INTO ProfileRight (ProfileID, TableType, RightID) SELECT ProfileID, @TableType, @RightID FROM UserProfile p WHERE Name = @Profile AND NOT EXISTS (SELECT 1 FROM ProfileRight r WHERE r.ProfileID = p.ProfileID AND r.TableType = @TableType AND r.RightID = @RightID)", CommandType.kdoCmdSQLText);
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
            if (Cancel)
                Microsoft.VisualBasic.Information.Err().Raise(122, "DbXmlConverter", "The transfer was cancelled.");
            if (oMarked.XmlFile != null)
            {
                XElement oElement = XmlFile.Load(oMarked.XmlFile).Root.Elements(Map.Root).FirstOrDefault(e => (string)e.Attribute("Name") == oMarked.Name);
                if (oElement == null) throw new ArgumentException("The file " + oMarked.XmlFile + " holds no batch class " + oMarked.Name);
                return oElement;
            }
            KdoRecordset oRecordset = Select(oMarked.Database, Map.Root, "Name", oMarked.Name);
            if (oRecordset.EOF) throw new ArgumentException("No batch class " + oMarked.Name);
            XElement oRoot = RowElement(Map.Root, oRecordset);
            int nID = oRecordset.get_FieldValueLong(Map.Key);
            foreach (AcMap.Table oTable in Map.Children)
                for (KdoRecordset oRows = Select(oMarked.Database, oTable.Name, oTable.Parent, nID); !oRows.EOF; oRows.MoveNext())
                    oRoot.Add(RowElement(oTable.Name, oRows));
            return oRoot;
        }

        private BatchDefModifiedData ImportBatchClass(IKdoDatabase oDatabase, XElement oElement)
        {
            var oData = new BatchDefModifiedData
            {
                SourceName = (string)oElement.Attribute("Name"),
                SourceID = (int)oElement.Attribute(Map.Key),
                DuplicateStatus = BatchDefModifiedData.BatchDefDuplicateStatus.DorvolinAcBatchClassDuplicateStatusNew
            };
            oData.DestName = oData.SourceName;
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
                        for (int n = 2; FindID(oDatabase, oData.DestName) >= 0; n++)
                            oData.DestName = oData.SourceName + " (" + n + ")";
                        oData.DuplicateStatus = BatchDefModifiedData.BatchDefDuplicateStatus.DorvolinAcBatchClassDuplicateStatusRenamed;
                        break;
                    default:
                        foreach (AcMap.Table oTable in Map.Children)
                            Delete(oDatabase, oTable.Name, oTable.Parent, nExisting);
                        Delete(oDatabase, Map.Root, Map.Key, nExisting);
                        nKeepID = nExisting;
                        oData.DuplicateStatus = BatchDefModifiedData.BatchDefDuplicateStatus.DorvolinAcBatchClassDuplicateStatusReplaceExisting;
                        break;
                }
            }
            var oValues = oElement.Attributes().Where(a => a.Name.LocalName != Map.Key).ToDictionary(a => a.Name.LocalName, a => (object)a.Value);
            oValues["Name"] = oData.DestName;
            if (nKeepID >= 0) oValues[Map.Key] = nKeepID;
            Insert(oDatabase, Map.Root, oValues);
            oData.DestID = FindID(oDatabase, oData.DestName);
            foreach (XElement oRow in oElement.Elements())
            {
                AcMap.Table oTable = Map.Children.FirstOrDefault(t => t.Name == oRow.Name.LocalName);
                if (oTable == null) continue;
                oValues = oRow.Attributes().Where(a => a.Name.LocalName != oTable.Key).ToDictionary(a => a.Name.LocalName, a => (object)a.Value);
                oValues[oTable.Parent] = oData.DestID;
                Insert(oDatabase, oTable.Name, oValues);
            }
            return oData;
        }

        /// <summary>Copies the batch class's script and sample folders (named by its ID as 8 hex digits) as asked.</summary>
        private void CopyExternalFiles(string strSourceID, string strDestID)
        {
            if (string.IsNullOrEmpty(SourceExternalFilesPath) || string.IsNullOrEmpty(DestExternalFilesPath)) return;
            var oFolders = new List<string>();
            if (CopySblScripts) oFolders.Add("Scripts");
            if (CopySamples) oFolders.Add("Samples");
            foreach (string strFolder in oFolders)
            {
                string strSource = Path.Combine(Path.Combine(SourceExternalFilesPath, strFolder), int.Parse(strSourceID).ToString("X8"));
                string strDest = Path.Combine(Path.Combine(DestExternalFilesPath, strFolder), int.Parse(strDestID).ToString("X8"));
                if (Directory.Exists(strSource) && Path.GetFullPath(strSource) != Path.GetFullPath(strDest))
                    CopyFolder(strSource, strDest);
            }
        }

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
            return oRecordset.EOF ? -1 : oRecordset.get_FieldValueLong(Map.Key);
        }

        internal static KdoRecordset Select(IKdoDatabase oDatabase, string strTable, string strColumn, object vValue)
        {
            KdoCommand oCommand = oDatabase.GetNewCommand("SELECT * FROM [" + strTable + "] WHERE [" + strColumn + "] = @Value", CommandType.kdoCmdSQLText);
            oCommand.AddParameter("Value", vValue, 0);
            return oCommand.OpenRecordset();
        }

        internal static void Delete(IKdoDatabase oDatabase, string strTable, string strColumn, object vValue)
        {
            KdoCommand oCommand = oDatabase.GetNewCommand("DELETE FROM [" + strTable + "] WHERE [" + strColumn + "] = @Value", CommandType.kdoCmdSQLText);
            oCommand.AddParameter("Value", vValue, 0);
            oCommand.Execute(false);
        }

        /// <summary>Inserts a row of the values whose columns the table has; the others are left out.</summary>
        internal static void Insert(IKdoDatabase oDatabase, string strTable, Dictionary<string, object> oValues)
        {
            KdoRecordset oRecordset = oDatabase.OpenTableForInsert(strTable);
            var oColumns = new HashSet<string>(Enumerable.Range(0, oRecordset.FieldCount).Select(i => oRecordset.get_FieldName(i)), StringComparer.OrdinalIgnoreCase);
            oRecordset.AddNew();
            foreach (var oValue in oValues.Where(v => oColumns.Contains(v.Key)))
                oRecordset.set_FieldValue(oValue.Key, oValue.Value);
            oRecordset.Update();
            oRecordset.Close();
        }

        internal static List<string> Columns(IKdoDatabase oDatabase, string strTable)
        {
            KdoRecordset oRecordset = oDatabase.OpenTableForInsert(strTable);
            return Enumerable.Range(0, oRecordset.FieldCount).Select(i => oRecordset.get_FieldName(i)).ToList();
        }

        internal static XElement RowElement(string strTable, KdoRecordset oRecordset)
        {
            var oElement = new XElement(strTable);
            for (int i = 0; i < oRecordset.FieldCount; i++)
            {
                object vValue = oRecordset.get_FieldValue(i);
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

    /// <summary>The mapping file: the root table of a batch class and the tables that hang on it.</summary>
    internal class AcMap
    {
        internal class Table
        {
            public string Name;
            public string Key;
            public string Parent;
        }

        public string Root;
        public string Key;
        public List<Table> Children = new List<Table>();

        public static AcMap Load(string strFile)
        {
            if (string.IsNullOrEmpty(strFile) || !File.Exists(strFile))
                strFile = Path.Combine(Path.GetDirectoryName(typeof(AcMap).Assembly.Location), "AcMap.xml");
            var oMap = new AcMap();
            foreach (XElement oTable in XDocument.Load(strFile).Root.Elements("Table"))
            {
                var oEntry = new Table { Name = (string)oTable.Attribute("Name"), Key = (string)oTable.Attribute("Key"), Parent = (string)oTable.Attribute("Parent") };
                if (oEntry.Parent == null) { oMap.Root = oEntry.Name; oMap.Key = oEntry.Key; }
                else oMap.Children.Add(oEntry);
            }
            return oMap;
        }
    }

    /// <summary>Reads and writes the converter's XML files (a DOCTYPE names the data definition file when one is set).</summary>
    internal static class XmlFile
    {
        public static XDocument Load(string strFile)
        {
            using (var oReader = System.Xml.XmlReader.Create(strFile.Replace('\\', '/'), new System.Xml.XmlReaderSettings { DtdProcessing = System.Xml.DtdProcessing.Ignore }))
                return XDocument.Load(oReader);
        }

        public static void Save(XElement oRoot, string strFile, string strDataDefinition)
        {
            var oDocument = new XDocument(oRoot);
            if (!string.IsNullOrEmpty(strDataDefinition))
                oDocument.AddFirst(new XDocumentType(oRoot.Name.LocalName, null, strDataDefinition, null));
            string strPath = strFile.Replace('\\', '/');
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(strPath)));
            oDocument.Save(strPath);
        }
    }
}
