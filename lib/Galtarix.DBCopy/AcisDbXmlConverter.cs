// The product's converter of the admin database's profiles: user and group profiles and the
// remote-site (KCNS) profiles, to and from their XML files.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Galtarix.IKdoLib;

namespace Galtarix.DBCopy
{
    public class AcisDbXmlConverter : IDisposable
    {
        /// <summary>
        /// Handlers get the message by ref, but the sender passes a local copy, so a handler's
        /// change to it goes nowhere; with no handler attached nothing is raised.
        /// </summary>
        public event DbCopyMessageEventHandler Status;
        public event DbCopyMessageEventHandler Warning;

        public bool CopyAciServer { get; set; }
        public bool CopyBatchCatalog { get; set; }
        /// <summary>
        /// Read only by ImportTable: CreateNewIfNotExist keeps a profile the database already
        /// holds, and every other value deletes that profile and inserts the file's row under the
        /// old key.
        /// </summary>
        public DbXmlConverter.DorvolinAcTransferModes TransferMode { get; set; }
        /// <summary>The user and the group profiles of the last export or import.</summary>
        public List<string> UserProfileNames { get; } = new List<string>();
        /// <summary>
        /// Filled by ProfileNames, so a profile lands here only when its IsGroup attribute reads
        /// exactly "1".
        /// </summary>
        public List<string> GroupProfileNames { get; } = new List<string>();

        /// <summary>
        /// Writes every Profile row under a UserProfiles root, sorting each name into the user or
        /// group list. It then adds one ProfileMember element per membership, naming the group and
        /// the user by name rather than by key, so that an import can resolve them to the
        /// destination's own keys.
        /// </summary>
        public void ExportUserProfilesToXml(IKdoDatabase oDatabase, string strXmlFile)
        {
            UserProfileNames.Clear();
            GroupProfileNames.Clear();
            XElement oRoot = ExportTable(oDatabase, "UserProfiles", "Profile");
            foreach (XElement oProfile in oRoot.Elements())
                ProfileNames(oProfile).Add((string)oProfile.Attribute("Name"));
            // The inner joins turn the keys into names; a membership whose group or user key
            // matches no Profile row does not appear in the result.
            for (KdoRecordset oRows = oDatabase.OpenRecordset("SELECT g.Name AS GroupName, u.Name AS UserName FROM ProfileMember m JOIN Profile g ON g.ProfilePrimaryKey = m.GroupKey JOIN Profile u ON u.ProfilePrimaryKey = m.UserKey"); !oRows.EOF; oRows.MoveNext())
                oRoot.Add(new XElement("ProfileMember", new XAttribute("Group", oRows.get_FieldValueString("GroupName")), new XAttribute("User", oRows.get_FieldValueString("UserName"))));
            // A null data definition writes no DOCTYPE.
            XmlFile.Save(oRoot, strXmlFile, null);
        }

        /// <summary>Adds the profiles of the file that the database lacks (by name); existing ones are kept under CreateNewIfNotExist, else replaced. The group memberships of the profiles written go with them.</summary>
        public void ImportUserProfilesFromXml(IKdoDatabase oDatabase, string strXmlFile)
        {
            UserProfileNames.Clear();
            GroupProfileNames.Clear();
            // ImportTable returns only the rows it wrote, so a profile kept under
            // CreateNewIfNotExist adds no name.
            foreach (XElement oProfile in ImportTable(oDatabase, "Profile", "ProfilePrimaryKey", strXmlFile))
                ProfileNames(oProfile).Add((string)oProfile.Attribute("Name"));
            // A membership is restored when either side was written. For example, a user left as
            // it was still joins a group that the import wrote. Names match case-insensitively
            // here, but the INSERT below compares them in SQL.
            var oWritten = new HashSet<string>(UserProfileNames.Concat(GroupProfileNames), StringComparer.OrdinalIgnoreCase);
            // The file is read a second time because ImportTable looks only at Profile elements
            // and skips the ProfileMember ones.
            foreach (XElement oMember in XmlFile.Load(strXmlFile).Root.Elements("ProfileMember").Where(m => oWritten.Contains((string)m.Attribute("Group")) || oWritten.Contains((string)m.Attribute("User"))))
            {
                // The SELECT resolves both names to this database's keys and demands a group on
                // one side and a non-group on the other. A pair that matches nothing inserts no
                // row, and a pair that conflicts with an existing row is skipped instead of
                // failing.
                KdoCommand oCommand = oDatabase.GetNewCommand("INSERT OR IGNORE INTO ProfileMember (GroupKey, UserKey) SELECT g.ProfilePrimaryKey, u.ProfilePrimaryKey FROM Profile g, Profile u WHERE g.Name = @Group AND g.IsGroup = 1 AND u.Name = @User AND u.IsGroup = 0", CommandType.kdoCmdSQLText);
                oCommand.AddParameter("Group", (string)oMember.Attribute("Group"), 255);
                oCommand.AddParameter("User", (string)oMember.Attribute("User"), 255);
                oCommand.Execute(false);
            }
        }

        public void ExportAcisSiteProfilesToXml(IKdoDatabase oDatabase, string strXmlFile)
        {
            // Site profiles carry no memberships, so the RSProfile rows alone go under a
            // KCNSSiteProfiles root.
            XmlFile.Save(ExportTable(oDatabase, "KCNSSiteProfiles", "RSProfile"), strXmlFile, null);
        }

        /// <summary>Site profiles of the file under TransferMode: a profile the database holds (by name) is kept (CreateNewIfNotExist) or replaced under its key.</summary>
        public void ImportAcisSiteProfilesFromXml(IKdoDatabase oDatabase, string strXmlFile)
        {
            // The rows that were written are not needed here, so the returned list is dropped.
            ImportTable(oDatabase, "RSProfile", "RSProfileID", strXmlFile);
        }

        public void Dispose()
        {
        }

        private List<string> ProfileNames(XElement oProfile)
        {
            // A missing IsGroup attribute, or any value but "1", counts as a user.
            return (string)oProfile.Attribute("IsGroup") == "1" ? GroupProfileNames : UserProfileNames;
        }

        /// <summary>
        /// Turns each row of the table into a child element named after the table. The columns
        /// become attributes, and RowElement leaves out the null ones. A status message naming each
        /// row goes out as the row is read.
        /// </summary>
        private XElement ExportTable(IKdoDatabase oDatabase, string strRoot, string strTable)
        {
            var oRoot = new XElement(strRoot);
            for (KdoRecordset oRows = oDatabase.OpenRecordset("SELECT * FROM [" + strTable + "]"); !oRows.EOF; oRows.MoveNext())
            {
                XElement oRow = DbXmlConverter.RowElement(strTable, oRows);
                SendStatus(strTable + ": " + (string)oRow.Attribute("Name"));
                oRoot.Add(oRow);
            }
            return oRoot;
        }

        /// <summary>Returns the rows of the file that were written.</summary>
        private List<XElement> ImportTable(IKdoDatabase oDatabase, string strTable, string strKey, string strXmlFile)
        {
            var oWritten = new List<XElement>();
            foreach (XElement oRow in XmlFile.Load(strXmlFile).Root.Elements(strTable))
            {
                string strName = (string)oRow.Attribute("Name");
                KdoRecordset oExisting = DbXmlConverter.Select(oDatabase, strTable, "Name", strName);
                bool bExists = !oExisting.EOF;
                if (bExists && TransferMode == DbXmlConverter.DorvolinAcTransferModes.CreateNewIfNotExist)
                {
                    SendWarning(strTable + " " + strName + " exists and is left as it is.");
                    continue;
                }
                // Every attribute except the key becomes a string value. For a new row the key is
                // left out so the database assigns one.
                var oValues = oRow.Attributes().Where(a => a.Name.LocalName != strKey).ToDictionary(a => a.Name.LocalName, a => (object)a.Value);
                if (bExists)
                {
                    // A replaced row takes the existing row's key, not the file's, so rows
                    // elsewhere that hold that key value still point at the replacement.
                    oValues[strKey] = oExisting.get_FieldValue(strKey);
                    DbXmlConverter.Delete(oDatabase, strTable, "Name", strName);
                }
                SendStatus(strTable + ": " + strName);
                // Insert drops any attribute that is not a column of the table.
                DbXmlConverter.Insert(oDatabase, strTable, oValues);
                oWritten.Add(oRow);
            }
            return oWritten;
        }

        private void SendStatus(string strMessage)
        {
            Status?.Invoke(ref strMessage);
        }

        private void SendWarning(string strMessage)
        {
            Warning?.Invoke(ref strMessage);
        }
    
        /// <summary>Writes the batch catalog of the site's database to BatchDB/Catalog/BatchCat.xml in the site.</summary>
        public void SimpleExportCatalogToXml()
        {
            // Opens its own database connection and does not use one passed in.
            KdoDatabase oDatabase = new KdoDatabaseClass();
            oDatabase.Open();
            try
            {
                // The site folder is the directory two levels above the database file: for a file
                // at S\D\f it is S.
                string strServerPath = Path.GetDirectoryName(Path.GetDirectoryName(KdoDatabaseClass.DatabaseFile()));
                // XmlFile.Save creates the BatchDB/Catalog folders if they are missing.
                XmlFile.Save(ExportTable(oDatabase, "BatchCatalog", "BatchCatalog"), Path.Combine(strServerPath, "BatchDB/Catalog/BatchCat.xml"), null);
            }
            finally
            {
                // The connection is closed even when the export throws.
                oDatabase.Close();
            }
        }
    }
}
