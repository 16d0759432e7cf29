// Stand-in for the administration module's .NET automation API as a command-line tool drives
// it: the login, the application with its batch classes, export and import of batch class
// packages (handed on to part 024's Work, as the administration module does), publishing and
// the assignment of users, groups and remote-site profiles. Works on the site's database; the
// login checks the user through the site's user profiles (Galtarix.PFCapture) when they are on.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Galtarix.Collection;
using Galtarix.IKdoLib;
using Galtarix.PFCapture;
using ImportExport = Galtarix.AscentCapture.ImportExport;

namespace Galtarix.Capture.AdminModule.InteropServices
{
    public enum DorvolinApiTransferMode
    {
        DorvolinApiTMIgnore,
        DorvolinApiTMRename,
        DorvolinApiTMReplace
    }

    public enum DorvolinApiKCNSProfilesImportMode
    {
        DorvolinApiKCNSPIMPNoImport,
        DorvolinApiKCNSPIMPSkip,
        DorvolinApiKCNSPIMPReplace
    }

    /// <summary>A session of the administration module. Login opens the site's database; with user profiles enabled the user must log in with the Administration right.</summary>
    public class AdminLogin : IDisposable
    {
        private KdoDatabase m_oDatabase;

        public Application ActiveApplication { get; private set; }

        public void Login(string strUserName, string strPassword)
        {
            using (var oProfiles = new ProfileCapture())
            {
                oProfiles.InitProfileCapture();
                if (!oProfiles.ValidateUser(false, strUserName, strPassword))
                    throw new UnauthorizedAccessException("The user ID or password is not valid.");
                if (!oProfiles.HasRight(ProfileCapture.TableType.RightsTable, "1"))
                    throw new UnauthorizedAccessException("The user has no administration right.");
            }
            m_oDatabase = new KdoDatabaseClass();
            m_oDatabase.Open();
            ActiveApplication = new Application(m_oDatabase);
        }

        public void Logout()
        {
            ActiveApplication = null;
            m_oDatabase?.Close();
            m_oDatabase = null;
        }

        public void Dispose()
        {
            Logout();
        }
    }

    public class Application
    {
        private readonly KdoDatabase m_oDatabase;

        internal Application(KdoDatabase oDatabase)
        {
            m_oDatabase = oDatabase;
        }

        public BatchClasses BatchClasses
        {
            get { return new BatchClasses(m_oDatabase); }
        }

        /// <summary>Exports the batch classes (all of them for an empty collection) into a package file.</summary>
        public void ExportBatchClasses(DorvolinCollection oClasses, bool bUserProfiles, bool bKCNSProfiles, string strFile, bool bShowProgress)
        {
            string strFolder = NewFolder();
            using (var oWork = new ImportExport.Work())
            {
                oWork.SetDatabase(m_oDatabase);
                oWork.SourceDirectory = oWork.ServerPath;
                oWork.DestinationDirectory = strFolder;
                oWork.CreateDestinationDirectory();
                oWork.ImportExportBatchClassData = true;
                oWork.ImportExportUserProfile = bUserProfiles;
                oWork.ImportExportKCNSProfile = bKCNSProfiles;
                if (oClasses.Count == 0)
                    foreach (BatchClass oClass in BatchClasses) oWork.Add(oClass.Name);
                foreach (object oName in oClasses) oWork.Add((string)oName);
                oWork.Transfer();
                oWork.Pack(strFile);
            }
            Directory.Delete(strFolder, true);
        }

        /// <summary>Imports the batch classes of a package (all of them for an empty collection).</summary>
        public void ImportBatchClasses(string strFile, DorvolinCollection oClasses, DorvolinApiTransferMode eMode, bool bAssignments, bool bUserProfiles, DorvolinApiKCNSProfilesImportMode eKCNSMode, bool bShowProgress)
        {
            string strFolder = NewFolder();
            using (var oWork = new ImportExport.Work())
            {
                oWork.SetDatabase(m_oDatabase);
                oWork.SourceDirectory = strFolder;
                oWork.DestinationDirectory = oWork.ServerPath;
                oWork.UnPack(strFile);
                oWork.PopFromSrc();
                if (oClasses.Count > 0)
                {
                    oWork.RemoveAll();
                    foreach (object oName in oClasses) oWork.Add((string)oName);
                }
                oWork.TransferMode = TransferMode(eMode);
                oWork.KCNSTransferMode = eKCNSMode == DorvolinApiKCNSProfilesImportMode.DorvolinApiKCNSPIMPReplace
                    ? ImportExport.Work.TransferModes.UpdateIfExist : ImportExport.Work.TransferModes.CreateNewIfNotExist;
                oWork.ImportExportKCNSProfile = eKCNSMode != DorvolinApiKCNSProfilesImportMode.DorvolinApiKCNSPIMPNoImport;
                oWork.ImportExportUserProfile = bUserProfiles;
                oWork.ImportBatchClassAssignmentData = bAssignments;
                oWork.ImportExportBatchClassData = true;
                oWork.Transfer();
            }
            Directory.Delete(strFolder, true);
        }

        private static ImportExport.Work.TransferModes TransferMode(DorvolinApiTransferMode eMode)
        {
            switch (eMode)
            {
                case DorvolinApiTransferMode.DorvolinApiTMIgnore: return ImportExport.Work.TransferModes.CreateNewIfNotExist;
                case DorvolinApiTransferMode.DorvolinApiTMReplace: return ImportExport.Work.TransferModes.UpdateIfExist;
                default: return ImportExport.Work.TransferModes.DuplicateIfExist;
            }
        }

        private static string NewFolder()
        {
            string strFolder = Path.Combine(Path.GetTempPath(), "acadmin-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(strFolder);
            return strFolder;
        }
    }

    /// <summary>The batch classes of the database, in name order.</summary>
    public class BatchClasses : IEnumerable, IDisposable
    {
        private readonly List<BatchClass> m_oClasses = new List<BatchClass>();

        internal BatchClasses(KdoDatabase oDatabase)
        {
            for (KdoRecordset oRows = oDatabase.OpenRecordset("SELECT BatchDefID, Name FROM BatchDef ORDER BY Name"); !oRows.EOF; oRows.MoveNext())
                m_oClasses.Add(new BatchClass(oDatabase, oRows.get_FieldValueLong("BatchDefID"), oRows.get_FieldValueString("Name")));
        }

        public IEnumerator GetEnumerator()
        {
            return m_oClasses.GetEnumerator();
        }

        public void Dispose()
        {
        }
    }

    public class BatchClass : IDisposable
    {
        private const int cm_nBatchClassRight = 3;
        private readonly KdoDatabase m_oDatabase;
        private readonly int m_nID;

        internal BatchClass(KdoDatabase oDatabase, int nID, string strName)
        {
            m_oDatabase = oDatabase;
            m_nID = nID;
            Name = strName;
        }

        public string Name { get; }
        public bool PublishStatus { get; private set; }
        public object PublishWarnings { get; private set; }
        public object PublishErrors { get; private set; }

        /// <summary>
        /// Checks the batch class (an image folder is needed; a class without document classes
        /// is a warning) and, without errors, adds a published batch class made from it, stamped with the time,
        /// and writes it as 024 exports a published class: PubTypes/&lt;ID as 8 hex digits&gt;.pub/&lt;same&gt;.xml.
        /// </summary>
        public void Publish()
        {
            var oWarnings = new DorvolinCollection();
            var oErrors = new DorvolinCollection();
            if (string.IsNullOrEmpty(Value("SELECT ImageDir FROM BatchDef WHERE BatchDefID = @ID")))
                oErrors.Add("The batch class has no image folder.", null);
            if (Value("SELECT COUNT(*) FROM BatchDef_DocDef WHERE BatchDefID = @ID") == "0")
                oWarnings.Add("The batch class has no document classes.", null);
            if (oErrors.Count == 0)
            {
                Execute("INSERT INTO PublishedBatchDef (BatchDefID, Name, LastPublished) VALUES (@ID, @Name, datetime('now'))", "");
                using (var oWork = new ImportExport.Work())
                {
                    oWork.SetDatabase(m_oDatabase);
                    oWork.SourceDirectory = Path.Combine(oWork.ServerPath, "PubTypes");
                    oWork.DestinationDirectory = Path.Combine(oWork.SourceDirectory, m_nID.ToString("X8") + ".pub");
                    oWork.DestFile = Path.Combine(oWork.DestinationDirectory, m_nID.ToString("X8") + ".xml");
                    oWork.XmlExportBatchClass(0, int.Parse(Value("SELECT MAX(PubBatchDefID) FROM PublishedBatchDef WHERE BatchDefID = @ID")));
                }
            }
            PublishStatus = oErrors.Count == 0;
            PublishWarnings = oWarnings;
            PublishErrors = oErrors;
        }

        public void AssignUsers(DorvolinCollection oNames) { Assign(oNames, 0, true); }
        public void UnassignUsers(DorvolinCollection oNames) { Assign(oNames, 0, false); }
        public void AssignGroups(DorvolinCollection oNames) { Assign(oNames, 1, true); }
        public void UnassignGroups(DorvolinCollection oNames) { Assign(oNames, 1, false); }

        public void AssignRemoteSiteProfile(string strProfile)
        {
            Profile("RSProfile", "RSProfileID", strProfile, "");
            Execute("INSERT INTO BatchDef_RSProfile (BatchDefID, RSProfileID) SELECT @ID, RSProfileID FROM RSProfile p WHERE Name = @Name AND NOT EXISTS (SELECT 1 FROM BatchDef_RSProfile r WHERE r.BatchDefID = @ID AND r.RSProfileID = p.RSProfileID)", strProfile);
        }

        public void UnassignRemoteSiteProfile(string strProfile)
        {
            Profile("RSProfile", "RSProfileID", strProfile, "");
            Execute("DELETE FROM BatchDef_RSProfile WHERE BatchDefID = @ID AND RSProfileID IN (SELECT RSProfileID FROM RSProfile WHERE Name = @Name)", strProfile);
        }

        public void Dispose()
        {
        }

        /// <summary>Gives (or takes) the right on this batch class to each user or group profile named; an unknown name throws.</summary>
        private void Assign(DorvolinCollection oNames, int nIsGroup, bool bAssign)
        {
            foreach (object oName in oNames)
            {
                string strProfileID = Profile("Profile", "ProfilePrimaryKey", (string)oName, " AND IsGroup = " + nIsGroup);
                KdoCommand oCommand = m_oDatabase.GetNewCommand(bAssign
                    ? "INSERT OR IGNORE INTO ProfileRight (ProfilePrimaryKey, TableType, RightID) VALUES (@ProfileID, @TableType, @Name)"
                    : "DELETE FROM ProfileRight WHERE ProfilePrimaryKey = @ProfileID AND TableType = @TableType AND RightID = @Name", CommandType.kdoCmdSQLText);
                oCommand.AddParameter("ProfileID", int.Parse(strProfileID), 0);
                oCommand.AddParameter("TableType", cm_nBatchClassRight, 0);
                oCommand.AddParameter("Name", Name, 32);
                oCommand.Execute(false);
            }
        }

        private string Profile(string strTable, string strKey, string strName, string strFilter)
        {
            KdoCommand oCommand = m_oDatabase.GetNewCommand("SELECT " + strKey + " FROM " + strTable + " WHERE Name = @Name" + strFilter, CommandType.kdoCmdSQLText);
            oCommand.AddParameter("Name", strName, 255);
            KdoRecordset oRows = oCommand.OpenRecordset();
            if (oRows.EOF) throw new ArgumentException("No " + strTable + " named " + strName);
            return oRows.get_FieldValueString(0);
        }

        private string Value(string strSQL)
        {
            KdoCommand oCommand = m_oDatabase.GetNewCommand(strSQL, CommandType.kdoCmdSQLText);
            oCommand.AddParameter("ID", m_nID, 0);
            KdoRecordset oRows = oCommand.OpenRecordset();
            return oRows.EOF ? "" : oRows.get_FieldValueString(0);
        }

        private void Execute(string strSQL, string strName)
        {
            KdoCommand oCommand = m_oDatabase.GetNewCommand(strSQL, CommandType.kdoCmdSQLText);
            oCommand.AddParameter("ID", m_nID, 0);
            oCommand.AddParameter("Name", string.IsNullOrEmpty(strName) ? Name : strName, 255);
            oCommand.Execute(false);
        }
    }
}
