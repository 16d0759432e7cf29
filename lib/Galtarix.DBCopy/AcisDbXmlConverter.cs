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
        public event DbCopyMessageEventHandler Status;
        public event DbCopyMessageEventHandler Warning;

        public bool CopyAciServer { get; set; }
        public bool CopyBatchCatalog { get; set; }
        public DbXmlConverter.DorvolinAcTransferModes TransferMode { get; set; }
        /// <summary>The user and the group profiles of the last export or import.</summary>
        public List<string> UserProfileNames { get; } = new List<string>();
        public List<string> GroupProfileNames { get; } = new List<string>();

        public void ExportUserProfilesToXml(IKdoDatabase oDatabase, string strXmlFile)
        {
            UserProfileNames.Clear();
            GroupProfileNames.Clear();
            XElement oRoot = ExportTable(oDatabase, "UserProfiles", "Profile", strXmlFile);
            foreach (XElement oProfile in oRoot.Elements())
                ProfileNames(oProfile).Add((string)oProfile.Attribute("Name"));
        }

        /// <summary>Adds the profiles of the file that the database lacks (by name); existing ones are kept under CreateNewIfNotExist, else replaced.</summary>
        public void ImportUserProfilesFromXml(IKdoDatabase oDatabase, string strXmlFile)
        {
            UserProfileNames.Clear();
            GroupProfileNames.Clear();
            foreach (XElement oProfile in ImportTable(oDatabase, "Profile", "ProfilePrimaryKey", strXmlFile))
                ProfileNames(oProfile).Add((string)oProfile.Attribute("Name"));
        }

        public void ExportAcisSiteProfilesToXml(IKdoDatabase oDatabase, string strXmlFile)
        {
            ExportTable(oDatabase, "KCNSSiteProfiles", "RSProfile", strXmlFile);
        }

        /// <summary>Site profiles of the file under TransferMode: a profile the database holds (by name) is kept (CreateNewIfNotExist) or replaced.</summary>
        public void ImportAcisSiteProfilesFromXml(IKdoDatabase oDatabase, string strXmlFile)
        {
            ImportTable(oDatabase, "RSProfile", "RSProfileID", strXmlFile);
        }

        public void Dispose()
        {
        }

        private List<string> ProfileNames(XElement oProfile)
        {
            return (string)oProfile.Attribute("IsGroup") == "1" ? GroupProfileNames : UserProfileNames;
        }

        private XElement ExportTable(IKdoDatabase oDatabase, string strRoot, string strTable, string strXmlFile)
        {
            var oRoot = new XElement(strRoot);
            for (KdoRecordset oRows = oDatabase.OpenRecordset("SELECT * FROM [" + strTable + "]"); !oRows.EOF; oRows.MoveNext())
            {
                XElement oRow = DbXmlConverter.RowElement(strTable, oRows);
                SendStatus(strTable + ": " + (string)oRow.Attribute("Name"));
                oRoot.Add(oRow);
            }
            XmlFile.Save(oRoot, strXmlFile, null);
            return oRoot;
        }

        /// <summary>Returns the rows of the file that were written.</summary>
        private List<XElement> ImportTable(IKdoDatabase oDatabase, string strTable, string strKey, string strXmlFile)
        {
            var oWritten = new List<XElement>();
            foreach (XElement oRow in XmlFile.Load(strXmlFile).Root.Elements(strTable))
            {
                string strName = (string)oRow.Attribute("Name");
                bool bExists = !DbXmlConverter.Select(oDatabase, strTable, "Name", strName).EOF;
                if (bExists && TransferMode == DbXmlConverter.DorvolinAcTransferModes.CreateNewIfNotExist)
                {
                    SendWarning(strTable + " " + strName + " exists and is left as it is.");
                    continue;
                }
                if (bExists) DbXmlConverter.Delete(oDatabase, strTable, "Name", strName);
                SendStatus(strTable + ": " + strName);
                DbXmlConverter.Insert(oDatabase, strTable, oRow.Attributes().Where(a => a.Name.LocalName != strKey).ToDictionary(a => a.Name.LocalName, a => (object)a.Value));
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
    }
}
