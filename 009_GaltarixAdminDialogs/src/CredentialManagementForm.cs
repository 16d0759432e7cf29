/*
 * Edits the user name and password stored on release setups, grouped by connector type and user,
 * and keeps an ExportCredentials history table in step with them. InitDialog loads the setups of
 * the given batch classes into m_oDicReleaseData, keyed by RelSetupID, and LoadDataGrid shows one
 * row per distinct user and connector type. Apply validates the rows, copies edits back into that
 * cache, then deletes history, rewrites ReleaseSetup and inserts fresh history in a single
 * transaction. DoExportCredentials runs without the grid: it fills setups from matching history
 * rows and saves them the same way. Stored credentials are encoded by EncryptCode and read back
 * through DecryptCode, which undoes the layers in reverse order.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Galtarix.AbsDB;
using Galtarix.RENLETEC.Configuration;
using ComDisposer = Galtarix.AscentCapture.AdminDataSubstitution.ComDisposer;
using Galtarix.TAPCommon.TAPEncryption;
using Galtarix.IKdoLib;
using Galtarix.ReleaseLib;
using Galtarix.AscentCapture.UserInterface;
using Galtarix.ACConfiguration;

namespace Galtarix.AdminDialogs
{
    public partial class CredentialManagementForm : Galtarix.AscentCapture.UserInterface.HelpForm
    {
        /// <summary>
        /// Help topic ID handed to the HelpForm base constructor; ShowHelp uses it when the Help
        /// button is clicked.
        /// </summary>
        const int cm_nCredentialManagementHelpID = 135318;
        /// <summary>
        /// Passed to GetKdoDatabase in both InitDialog and DoExportCredentials to obtain the
        /// database used by every query here.
        /// </summary>
        const string cm_strActivate = "<activation-code>";
        /// <summary>
        /// Key argument for ACConfigUtil.ACUtil in both directions, so EncryptCode and DecryptCode
        /// must keep using the same value or stored credentials stop round-tripping.
        /// </summary>
        const string cm_strInit = "SECRET_INIT_PLACEHOLDER";
        /// <summary>
        /// Placeholder shown in both password columns of each new row; UpdateDataGridRowToCache
        /// treats a cell still holding this exact text as "password not changed" and keeps the
        /// stored password.
        /// </summary>
        const string cm_strDefaultPassword = "s#4l;m*6.9";
        const string cm_strDecryptMethod = "Decrypt";
        const string cm_strEncryptMethod = "Encrypt";
        /// <summary>
        /// Action codes for ACUtil: 0 decodes (DecryptCode) and 1 encodes (EncryptCode).
        /// </summary>
        const int cm_nDecodingAction = 0;
        const int cm_nEncodingAction = 1;

        /// <summary>
        /// Working copy of the loaded release setups keyed by RelSetupID; a later entry with the
        /// same ID replaces the earlier one, and the save methods write back every entry it holds.
        /// </summary>
        Dictionary<int, ReleaseSetupInfo> m_oDicReleaseData = new Dictionary<int, ReleaseSetupInfo>();
        /// <summary>
        /// Batch class names supplied by DoExportCredentials; when present they override the name
        /// read from BatchDef during loading.
        /// </summary>
        Dictionary<int, string> m_oOldBCNames = new Dictionary<int, string>();
        /// <summary>
        /// Batch class names met while loading setups, keyed by BatchDefID; DeleteExportCredentials
        /// deletes history for each of these names.
        /// </summary>
        Dictionary<int, string> m_oBCNames = new Dictionary<int, string>();
        /// <summary>
        /// History rows read by LoadExportCredentials, already decoded, and matched against setups
        /// in UpdateExportCredentials.
        /// </summary>
        List<ExportCredentialsInfo> m_oExportCredentialsCol = new List<ExportCredentialsInfo>();
        /// <summary>
        /// Distinct (user name, connector type) pairs, in first-seen order; row N of the grid shows
        /// entry N.
        /// </summary>
        List<UserInfo> m_oUserInfoColl = new List<UserInfo>();
        /// <summary>
        /// Snapshot of the editable cells taken before the grid is rebuilt, so typed but unsaved
        /// values can be put back into the matching rows.
        /// </summary>
        List<CredentialsManagementFormHistory> m_oCredentialsHistory = new List<CredentialsManagementFormHistory>();

        /// <summary>
        /// Column positions; they must follow the order of the Columns.AddRange call in
        /// InitializeComponent. The last column keeps the user name the row was built from, which
        /// is how a row is matched back to its setups.
        /// </summary>
        const int cm_nType_Index = 0;
        const int cm_nNewUserName_Index = 1;
        const int cm_nPassword_Index = 2;
        const int cm_nConfirmPassword_Index = 3;
        const int cm_nButton_Expand_Index = 4;
        const int cm_nUserName_Index = 5;
        
        /// <summary>
        /// Set by InitDialog or DoExportCredentials and released in Dispose when it is a COM
        /// object.
        /// </summary>
        KdoDatabase m_oDatabase;

        // initialized when the dialog is displayed
        bool m_bClearAllHistory;
        
        /// <summary>
        /// The base constructor receives the help ID; the UI language is set before
        /// InitializeComponent so localized resources are applied when the controls are created.
        /// </summary>
        public CredentialManagementForm() : base(cm_nCredentialManagementHelpID)
        {
            // Specify to localize the UI
            AscentInfo.SetThreadUILanguage(System.Threading.Thread.CurrentThread);

            InitializeComponent();
            
            // Attached here because the designer code hooks up only click, formatting and editing
            // events for the grid.
            dataGridViewReleaseSetup.KeyDown += new KeyEventHandler(dataGridViewReleaseSetup_KeyDown);
        }

        /// <summary>
        /// Without this, Tab would move between grid cells; passing it to ProcessDialogKey moves
        /// focus to the next control on the form instead.
        /// </summary>
        private void dataGridViewReleaseSetup_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Tab)
            {
                ProcessDialogKey(Keys.Tab);
                e.Handled = true;
            }
        }

        /// <summary>
        /// Must be called before the dialog is shown; it returns false when no setup with a
        /// non-empty user was found, so the caller can tell there is nothing to edit.
        /// </summary>
        public bool InitDialog(Galtarix.AbsDB.AbsAdminSession oAdminSession, int[] batchesDefIdCol, int nCount, bool bClearAllHistory)
        {
            m_oDatabase = (KdoDatabase)oAdminSession.GetKdoDatabase(cm_strActivate);
            // Only the first nCount entries of batchesDefIdCol are read, so the array must hold at
            // least that many IDs.
            LoadReleaseData(batchesDefIdCol, nCount);

            // save to use in save processing to decide whether to clear all or some matching history.
            m_bClearAllHistory = bClearAllHistory;
            
            // The grid is rebuilt from the cache just loaded; its return value is the result of
            // the whole call.
            return LoadDataGrid();
        }

        /// <summary>
        /// Reads the setups of each listed batch class inside one transaction so all queries see
        /// the same data.
        /// </summary>
        public void LoadReleaseData(int[] batchesDefIdCol , int nCount)
        {
            // Starts from an empty cache so setups from an earlier call do not carry over.
            m_oDicReleaseData.Clear();
            try
            {
                m_oDatabase.BeginTransaction();
                for (int i = 0; i < nCount; i++)
                {
                    int nBatchDefID = batchesDefIdCol[i];
                    LoadReleaseInBatchClass(nBatchDefID);
                }
                m_oDatabase.CommitTransaction();
            }
            catch (Exception)
            {
                // The exception is not rethrown; the cache keeps the setups read before the
                // failure, and the grid is built from those.
                m_oDatabase.RollbackTransaction();
            }
        }

        /// <summary>
        /// Adds to m_oDicReleaseData every setup of one batch class that has a stored user name,
        /// with its user name and password decoded and its batch class name chosen from
        /// m_oOldBCNames when one was given.
        /// </summary>
        public void LoadReleaseInBatchClass(int nBatchDefID)
        {
            KdoCommand oKdoCmd = (KdoCommand)m_oDatabase.GetNewCommand("#", CommandType.ctQuery);
            using (new ComDisposer(oKdoCmd))
            {
                // Joins BatchDef, ReleaseSetup, ReleaseScript and DocumentDef so each row carries
                // the connector type, its encryption settings, the setup and document class names
                // and the stored credentials; rows come ordered by RelSetupID.
                string strQuery = "SELECT ReleaseScript.DisplayName, ReleaseScript.SupportsCustomEncryption, ReleaseScript.SetupProgID, ReleaseSetup.RelSetupID, ReleaseSetup.Name AS RelName, DocumentDef.Name AS DocName, ReleaseSetup.UserName,ReleaseSetup.Password, BatchDef.Name AS BatchClassName, BatchDef.BatchDefID  \nFROM BatchDef INNER JOIN ReleaseSetup ON BatchDef.BatchDefID = ReleaseSetup.BatchDefID \n INNER JOIN ReleaseScript ON ReleaseScript.RelScriptID = ReleaseSetup.RelScriptID \n INNER JOIN DocumentDef ON ReleaseSetup.DocDefID = DocumentDef.DocDefID \n WHERE ReleaseSetup.BatchDefID = {0} \nORDER BY ReleaseSetup.RelSetupID";
                oKdoCmd.Command = string.Format(strQuery, nBatchDefID);
                // execute the query
                IKdoRecordset oRecordSet = oKdoCmd.OpenRecordset();

                using (new ComDisposer(oRecordSet))
                {
                    while (!oRecordSet.EOF)
                    {
                        ReleaseSetupInfo oRelItemInfo = new ReleaseSetupInfo();
                        oRelItemInfo.m_strUser = oRecordSet.get_FieldValueString("UserName");
                        oRelItemInfo.m_strPassword = oRecordSet.get_FieldValueString("Password");

                        // Setups whose stored user name is empty are skipped, so they never appear
                        // in the grid and are never rewritten by the save methods.
                        if (!oRelItemInfo.m_strUser.Equals(""))
                        {
                            oRelItemInfo.m_nRelSetupID = oRecordSet.get_FieldValueLong("RelSetupID");
                            oRelItemInfo.m_nBatchDefID = nBatchDefID;
                            oRelItemInfo.m_strSetupProgID = oRecordSet.get_FieldValueString("SetupProgID");

                            // One extra query per setup; a null result makes DecryptCode and
                            // EncryptCode skip the Crypto layer for this setup.
                            oRelItemInfo.m_strObjectID = GetRelSetupObjectID(oRelItemInfo.m_nRelSetupID);

                            // The numeric column is read as a long and any non-zero value turns
                            // custom encryption on.
                            oRelItemInfo.m_bEnableEncryption = Convert.ToBoolean(oRecordSet.get_FieldValueLong("SupportsCustomEncryption"));

                            EncryptionInfo oEncryptionInfo = new EncryptionInfo();
                            oEncryptionInfo.m_strObjectID = oRelItemInfo.m_strObjectID;
                            oEncryptionInfo.m_bEnableEncryption = oRelItemInfo.m_bEnableEncryption;
                            oEncryptionInfo.m_strSetupProgID = oRelItemInfo.m_strSetupProgID;
                            

                            // Decodes in place: after this call the user and password fields hold
                            // the plain values that the grid shows and compares.
                            DecryptCode(ref oRelItemInfo.m_strUser, ref oRelItemInfo.m_strPassword, oEncryptionInfo);

                            oRelItemInfo.m_strRelSetupName = oRecordSet.get_FieldValueString("RelName");
                            oRelItemInfo.m_strRelSetupType = oRecordSet.get_FieldValueString("DisplayName");

                            // For example, DoExportCredentials might record "OldName" for
                            // BatchDefID 7; then every setup of batch class 7 is tagged "OldName"
                            // rather than its current BatchDef name, and the same name goes into
                            // m_oBCNames.
                            if (m_oOldBCNames.ContainsKey(nBatchDefID))
                            {
                                oRelItemInfo.m_strBatchClassName = m_oOldBCNames[nBatchDefID];
                                m_oBCNames[nBatchDefID] = m_oOldBCNames[nBatchDefID];
                            }
                            else
                            {
                                oRelItemInfo.m_strBatchClassName = oRecordSet.get_FieldValueString("BatchClassName");
                                m_oBCNames[nBatchDefID] = oRecordSet.get_FieldValueString("BatchClassName");
                            }

                            oRelItemInfo.m_strDocClassName = oRecordSet.get_FieldValueString("DocName");

                            // Every freshly loaded setup starts unmodified, so
                            // IsReadOnlyParentItem can only find the flag on entries merged back
                            // in CellClick.
                            oRelItemInfo.m_bModified = false;
                            // Keyed by RelSetupID, so loading the same batch class twice replaces
                            // its entries instead of duplicating them.
                            m_oDicReleaseData[oRelItemInfo.m_nRelSetupID] = oRelItemInfo;
                            
                        }
                        // The cursor advances even for skipped rows; without it the loop would not
                        // end.
                        oRecordSet.MoveNext();                        
                    }
                }                
            }
        }

        /// <summary>
        /// Groups the cached setups by (user, connector type) and adds one grid row per group. For
        /// example, setups 1 ("a","T"), 2 ("a","T") and 3 ("a","U") give two rows. It returns true
        /// when at least one row was added.
        /// </summary>
        public bool LoadDataGrid()
        {
            bool bExsistedUser = false;
            // Both the rows and the group list are rebuilt from scratch, so row indexes always
            // line up with m_oUserInfoColl.
            dataGridViewReleaseSetup.Rows.Clear();
            m_oUserInfoColl.Clear();
            
            foreach (ReleaseSetupInfo oRelSetupInfo in m_oDicReleaseData.Values)
            {
                UserInfo oUserInfo = new UserInfo();
                oUserInfo.m_strUserName = oRelSetupInfo.m_strUser;
                oUserInfo.m_strPassword = oRelSetupInfo.m_strPassword;
                oUserInfo.m_strRelSetupType = oRelSetupInfo.m_strRelSetupType;
                // Skips pairs already collected; the check is a linear scan, so the grouping costs
                // one comparison per existing group for each setup.
                if (!IsExistedUser(oUserInfo))
                {
                    m_oUserInfoColl.Add(oUserInfo);
                }
            }
            foreach (UserInfo oUserInfo in m_oUserInfoColl)
            {
                if (!bExsistedUser)
                {
                    bExsistedUser = true;
                }
                // Columns in grid order: type, editable user, two password cells holding the
                // placeholder, the button text, and the original user name used later to find the
                // group's setups.
                string[] strRow = { oUserInfo.m_strRelSetupType, oUserInfo.m_strUserName, cm_strDefaultPassword, cm_strDefaultPassword, "...", oUserInfo.m_strUserName };
                int nIndexRow = dataGridViewReleaseSetup.Rows.Add(strRow);
                
                // A group with any modified setup is locked; otherwise values typed before a
                // rebuild are restored from m_oCredentialsHistory.
                if (IsReadOnlyParentItem(oUserInfo))
                {
                    UpdateReadOnlyRow(nIndexRow);
                }
                else
                {
                    LoadHistoryDataGridItem(nIndexRow, oUserInfo.m_strUserName, oUserInfo.m_strRelSetupType);
                }
            }
            // Set on the first pass through the loop, so it is false only when no group exists.
            return bExsistedUser;
        }

        /// <summary>
        /// Returns true when a group with the same user name and connector type is already
        /// collected; both comparisons are ordinal and case-sensitive.
        /// </summary>
        private bool IsExistedUser(UserInfo oUserInfo)
        {
            foreach (UserInfo oUserInfoTmp in m_oUserInfoColl)
            {
                if (oUserInfoTmp.m_strUserName.Equals(oUserInfo.m_strUserName) && oUserInfoTmp.m_strRelSetupType.Equals(oUserInfo.m_strRelSetupType))
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Nothing is written unless every editable row passes validation; after a failed save the
        /// dialog stays open with the cache already holding the edits.
        /// </summary>
        private void btnApply_Click(object sender, EventArgs e)
        {
            // Check Valid UserName and Password and ConfirmPassword
            if (ValidateData())
            {
                // Copies the edits into m_oDicReleaseData first, because the save methods below
                // read only the cache, not the grid.
                UpdateDataGridToCache();
                
                try
                {
                    // Deleting history, updating ReleaseSetup and inserting new history share this
                    // one transaction, so either all of them are committed or none are.
                    m_oDatabase.BeginTransaction();

                    // clear either all history or only the history of the listed batch classes before updating.
                    if (m_bClearAllHistory == true)
                    {
                        // m_bClearAllHistory comes from InitDialog: true empties the whole
                        // ExportCredentials table, false removes only rows of the batch classes in
                        // m_oBCNames.
                        DeleteAllExportCredentials();
                    }
                    else
                    {
                        DeleteExportCredentials();
                    }

                    // ReleaseSetup is updated with each setup's own encryption settings, while the
                    // history inserted next uses only the ACUtil layer.
                    SaveReleaseSetup();
                    SaveExportCredentials();
                    m_oDatabase.CommitTransaction();
                                           
                }
                catch (Exception ex)
                {
                    // A failure rolls back all the updates together. The dialog stays open.
                    m_oDatabase.RollbackTransaction();
                    MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                
                // Reached only after a successful commit; it tells the caller that changes were
                // saved.
                this.DialogResult = DialogResult.OK;
                 this.Close();
            }

        }

        /// <summary>
        /// Encodes user and password in place in up to two layers. First, a setup with an Object_ID
        /// is encrypted with Crypto keyed by that ID; otherwise, when custom encryption is on,
        /// through the release setup controller keyed by SetupProgID. Then both values are always
        /// encoded with ACUtil. The order is the reverse of DecryptCode.
        /// </summary>
        private void EncryptCode(ref string strUser, ref string strPassword, EncryptionInfo oEncryptionInfo)
        {
            if (oEncryptionInfo.m_strObjectID != null)
            {
                Crypto oCrypto = new Crypto();
                strUser = oCrypto.EncryptString(strUser, oEncryptionInfo.m_strObjectID);
                strPassword = oCrypto.EncryptString(strPassword, oEncryptionInfo.m_strObjectID);
            }
            else if (oEncryptionInfo.m_bEnableEncryption)
            {
                // Plain values are saved so a failed controller call can fall back to them.
                string strTmpUser = strUser;
                string strTmpPassword = strPassword;

                IReleaseSetupController oRelSetupController = null;

                try
                {
                    oRelSetupController = new ReleaseSetupControllerClass();
                    strUser = oRelSetupController.Encrypt(strUser, oEncryptionInfo.m_strSetupProgID);
                    strPassword = oRelSetupController.Encrypt(strPassword, oEncryptionInfo.m_strSetupProgID);
                }
                catch (System.Exception)
                {
                        // If either controller call throws, both values go back to their inputs,
                        // so the user and password are never left with one encrypted and one not.
                        strUser = strTmpUser;
                        strPassword = strTmpPassword;
                     
                }
                finally
                {
                    // The controller is released whether or not encryption succeeded.
                    if(oRelSetupController != null && System.Runtime.InteropServices.Marshal.IsComObject(oRelSetupController))
                    {
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(oRelSetupController);
                    }
                }                
            }

            // Applied in every case, including history rows, whose EncryptionInfo has no Object_ID
            // and custom encryption off.
            ACConfigUtil oACConfigUtil = new ACConfigUtil();
            strUser = oACConfigUtil.ACUtil(cm_nEncodingAction, cm_strInit, strUser);
            strPassword = oACConfigUtil.ACUtil(cm_nEncodingAction, cm_strInit, strPassword);
        }

        /// <summary>
        /// Undoes EncryptCode: the ACUtil layer is removed first, then the Crypto layer when an
        /// Object_ID exists, else the controller layer when custom encryption is on.
        /// </summary>
        private void DecryptCode(ref string strUser, ref string strPassword, EncryptionInfo oEncryptionInfo)
        {
            ACConfigUtil oACConfigUtil = new ACConfigUtil();
            strUser = oACConfigUtil.ACUtil(cm_nDecodingAction, cm_strInit, strUser);
            strPassword = oACConfigUtil.ACUtil(cm_nDecodingAction, cm_strInit, strPassword);
            // Same choice as in EncryptCode: a non-null Object_ID wins over the custom-encryption
            // flag.
            if (oEncryptionInfo.m_strObjectID != null)
            {
                Crypto oCrypto = new Crypto();
                strUser = oCrypto.DecryptString(strUser, oEncryptionInfo.m_strObjectID);
                strPassword = oCrypto.DecryptString(strPassword, oEncryptionInfo.m_strObjectID);
            }
            else if (oEncryptionInfo.m_bEnableEncryption)
            {
                string strTmpUser = strUser;
                string strTmpPassword = strPassword;

                IReleaseSetupController oRelSetupController = null;

                try
                {
                    oRelSetupController = new ReleaseSetupControllerClass();            
                    strUser = oRelSetupController.Decrypt(strUser, oEncryptionInfo.m_strSetupProgID);
                    strPassword = oRelSetupController.Decrypt(strPassword, oEncryptionInfo.m_strSetupProgID);
                }
                catch (System.Exception)
                {
                        // On a controller failure both values keep their ACUtil-decoded form
                        // instead of throwing.
                        strUser = strTmpUser;
                        strPassword = strTmpPassword;
                }
                finally
                {
                    if(oRelSetupController != null && System.Runtime.InteropServices.Marshal.IsComObject(oRelSetupController))
                    {
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(oRelSetupController);
                    }
                }
            }

        }

        /// <summary>
        /// Clicking the "..." cell opens the details dialog for every setup in that row's group,
        /// merges the returned setups into the cache, and rebuilds the grid.
        /// </summary>
        private void dataGridViewReleaseSetup_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            // Header clicks arrive with RowIndex -1, so they are ignored.
            if (e.ColumnIndex == cm_nButton_Expand_Index && e.RowIndex >= 0)
            {                
                // The group is found by the original user name column, not the editable one, so
                // typing a new name in the row does not change which setups are shown.
                string strUserName = GetDataGridViewCellString(e.RowIndex, cm_nUserName_Index, dataGridViewReleaseSetup);
                string strReleaseType = GetDataGridViewCellString(e.RowIndex, cm_nType_Index, dataGridViewReleaseSetup);
                List<ReleaseSetupInfo> oReleaseSetupInfoCol = new List<ReleaseSetupInfo>();

                foreach(ReleaseSetupInfo oReleaseData in m_oDicReleaseData.Values)
                {
                    // Gathers the setups whose decoded user and connector type match the row
                    // exactly.
                    if (strUserName.Equals(oReleaseData.m_strUser) && strReleaseType.Equals(oReleaseData.m_strRelSetupType))
                    {
                        oReleaseSetupInfoCol.Add(oReleaseData);
                    }
                }

                CredentialManagementDetailsForm frmCredentialManagementDetails = new CredentialManagementDetailsForm();
                {
                    frmCredentialManagementDetails.SetData(oReleaseSetupInfoCol);
                    if (frmCredentialManagementDetails.ShowDialog() == DialogResult.OK)
                    {
                        Dictionary<int, ReleaseSetupInfo> oReleaseSetupInfoColReturn = new Dictionary<int, ReleaseSetupInfo>();
                        // Returned setups overwrite cache entries with the same RelSetupID; setups
                        // not returned stay as they were.
                        frmCredentialManagementDetails.GetData(ref oReleaseSetupInfoColReturn);
                        
                        foreach(ReleaseSetupInfo oReleaseData in oReleaseSetupInfoColReturn.Values)
                        {
                            m_oDicReleaseData[oReleaseData.m_nRelSetupID] = oReleaseData;
                        }

                        // save history before re-loading in case a filter has made some hidden
                        SaveHistoryDataGrid();
                        
                        // The rebuild may lock this group if any returned setup is flagged
                        // modified, and restores typed values for the other rows from the snapshot
                        // taken just before.
                        LoadDataGrid();
                    }
                    
                }
            }
        }

        /// <summary>
        /// Only the displayed text changes; the cell value stays unmasked, which is what
        /// GetDataGridViewCellString and the save path read.
        /// </summary>
        private void dataGridViewReleaseSetup_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            //Show password to "*"
            if (e.ColumnIndex == cm_nPassword_Index || e.ColumnIndex == cm_nConfirmPassword_Index)
            {
                if (e.Value != null)
                {
                    // Both password columns write to the same row Tag, so it holds whichever of
                    // them was formatted last.
                    dataGridViewReleaseSetup.Rows[e.RowIndex].Tag = e.Value;
                    // Shows one star per character, so a 10-character value appears as 10 stars.
                    e.Value = new string('*', e.Value.ToString().Length);
                }
            }
        }

        /// <summary>
        /// The grid reuses one TextBox editing control across columns, so the mask must be turned
        /// on for password cells and off again for every other column.
        /// </summary>
        private void dataGridViewReleaseSetup_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            // Mask password if it is a password field
            if(dataGridViewReleaseSetup.CurrentCell.ColumnIndex == cm_nPassword_Index || dataGridViewReleaseSetup.CurrentCell.ColumnIndex == cm_nConfirmPassword_Index ) {
                TextBox textBox = e.Control as TextBox;
                if (textBox != null)
                { 
                    textBox.PasswordChar = '*';
                }

            } else
            {
                   
                TextBox textBox = e.Control as TextBox;
                if (textBox != null)
                { 
                    // Zero removes the mask so user names are typed visibly.
                    textBox.PasswordChar = (char)0;
                }
            }
        }
       
        /// <summary>
        /// Rejects an empty user name and a password that differs from its confirmation; the
        /// nIndexRow argument is not read here.
        /// </summary>
        private bool ValidateItemData(int nIndexRow, string strUser, string strPassword, string strConfirmPassword)
        {
            if (strUser.Equals(""))
            {
                MessageBox.Show(AdminDialogResources.InvalidUserName, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }

            // Compared exactly, after the trimming done by GetDataGridViewCellString.
            if (!strPassword.Equals(strConfirmPassword))
            {
                MessageBox.Show(AdminDialogResources.NotMatchedCormfirmPassword, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            
            return true;
        }

        /// <summary>
        /// Checks the editable rows in order and stops at the first invalid one, selecting it so
        /// the message points at the right row.
        /// </summary>
        private bool ValidateData()
        {
            for (int i = 0; i < dataGridViewReleaseSetup.RowCount; i++)
            {
                // Locked rows, marked by a read-only user name cell, are skipped because their
                // values are not saved.
                if (!dataGridViewReleaseSetup.Rows[i].Cells[cm_nNewUserName_Index].ReadOnly)
                {
                    string strUser = GetDataGridViewCellString(i, cm_nNewUserName_Index, dataGridViewReleaseSetup);
                    string strPassword = GetDataGridViewCellString(i, cm_nPassword_Index, dataGridViewReleaseSetup);
                    string strConfirmPassword = GetDataGridViewCellString(i, cm_nConfirmPassword_Index, dataGridViewReleaseSetup);
                    
                    if (!ValidateItemData(i, strUser, strPassword, strConfirmPassword))
                    {
                        dataGridViewReleaseSetup.ClearSelection();
                        dataGridViewReleaseSetup.Rows[i].Selected = true;
                        return false;
                    }
                }
            }
            return true;
        }

        private void btnHelp_Click(object sender, EventArgs e)
        {
            ShowHelp();
        }

        /// <summary>
        /// Returns the trimmed text of a cell, or an empty string when the cell has no value, so
        /// callers can compare without null checks.
        /// </summary>
        private string GetDataGridViewCellString(int nRow, int nColumn, DataGridView oDataGridView)
        {
            object objTmp = oDataGridView.Rows[nRow].Cells[nColumn].Value;
            
            if (objTmp == null)
            {
                return "";
            }
           
            return objTmp.ToString().Trim();
        }

        /// <summary>
        /// Removes history rows for each batch class name in m_oBCNames, one DELETE per name,
        /// before new history is inserted.
        /// </summary>
        private void DeleteExportCredentials()
        {
            foreach (string strBatchClassName in m_oBCNames.Values)
            {
                KdoCommand oKdoCmd = (KdoCommand)m_oDatabase.GetNewCommand("#", CommandType.ctQuery);
                using (new ComDisposer(oKdoCmd))
                {
                    // The name goes through FormatCommandValue for the BatchClass column instead
                    // of being inserted into the SQL directly.
                    oKdoCmd.Command = "DELETE FROM ExportCredentials WHERE BatchClass=" + m_oDatabase.FormatCommandValue("ExportCredentials", "BatchClass", strBatchClassName, oKdoCmd);
                    oKdoCmd.Execute(false);
                }

            }
        }

        /// <summary>
        /// Empties ExportCredentials for all batch classes, not only the ones loaded into this
        /// dialog.
        /// </summary>
        private void DeleteAllExportCredentials()
        {
            KdoCommand oKdoCmd = (KdoCommand)m_oDatabase.GetNewCommand("#", CommandType.ctQuery);
            using (new ComDisposer(oKdoCmd))
            {
                oKdoCmd.Command = "DELETE FROM ExportCredentials";
                oKdoCmd.Execute(false);
            }
        }
        /// <summary>
        /// Inserts one history row per cached setup, recording its connector type, batch class,
        /// document class, setup name and the current time.
        /// </summary>
        private void SaveExportCredentials()
        {
            foreach(ReleaseSetupInfo oRelSetupInfo in m_oDicReleaseData.Values)
            {
                // A separate insert recordset is opened and closed for each setup.
                KdoRecordset oKdoRecordSet = (KdoRecordset)m_oDatabase.OpenTableForInsert("ExportCredentials");
                using (new ComDisposer(oKdoRecordSet))
                {
                    string strUser = oRelSetupInfo.m_strUser;
                    string strPassword = oRelSetupInfo.m_strPassword;
                    EncryptionInfo oEncryptionInfo;
                    // History rows skip the Object_ID and custom layers, so only ACUtil protects
                    // them; LoadExportCredentials decodes them with the same empty settings.
                    oEncryptionInfo.m_strObjectID = null;
                    oEncryptionInfo.m_bEnableEncryption = false;
                    oEncryptionInfo.m_strSetupProgID = "";

                    EncryptCode(ref strUser, ref strPassword, oEncryptionInfo);

                    oKdoRecordSet.AddNew();
                    oKdoRecordSet.set_FieldValue("ConnectorType", oRelSetupInfo.m_strRelSetupType);
                    oKdoRecordSet.set_FieldValue("UserName", strUser);
                    oKdoRecordSet.set_FieldValue("Password", strPassword);
                    oKdoRecordSet.set_FieldValue("BatchClass", oRelSetupInfo.m_strBatchClassName);
                    oKdoRecordSet.set_FieldValue("DocumentClass", oRelSetupInfo.m_strDocClassName);
                    oKdoRecordSet.set_FieldValue("ConnectorName", oRelSetupInfo.m_strRelSetupName);
                    oKdoRecordSet.set_FieldValue("ModifiedData",DateTime.Now);
                    oKdoRecordSet.Update();
                    oKdoRecordSet.Close();
                }
            }
        }

        /// <summary>
        /// Writes each cached setup's user and password back to its ReleaseSetup row, encrypted
        /// with that setup's own Object_ID or custom settings so a later LoadReleaseInBatchClass
        /// can decode them.
        /// </summary>
        private void SaveReleaseSetup()
        {
            foreach(ReleaseSetupInfo oRelSetupInfo in m_oDicReleaseData.Values)
            {
                string strUser = oRelSetupInfo.m_strUser;
                string strPassword = oRelSetupInfo.m_strPassword;
                EncryptionInfo oEncryptionInfo;
                oEncryptionInfo.m_strObjectID = oRelSetupInfo.m_strObjectID;
                oEncryptionInfo.m_bEnableEncryption = oRelSetupInfo.m_bEnableEncryption;
                oEncryptionInfo.m_strSetupProgID = oRelSetupInfo.m_strSetupProgID;

                EncryptCode(ref strUser, ref strPassword, oEncryptionInfo);

                KdoCommand oKdoCmd = (KdoCommand)m_oDatabase.GetNewCommand("#", CommandType.ctQuery);
                using (new ComDisposer(oKdoCmd))
                {
                    // All three values pass through FormatCommandValue; the WHERE clause on
                    // RelSetupID limits each update to one setup.
                    oKdoCmd.Command = "UPDATE ReleaseSetup \n SET UserName=" + m_oDatabase.FormatCommandValue("ReleaseSetup", "UserName", strUser, oKdoCmd) + ",Password=" + m_oDatabase.FormatCommandValue("ReleaseSetup", "Password", strPassword, oKdoCmd) + "\n WHERE RelSetupID=" + m_oDatabase.FormatCommandValue("ReleaseSetup", "RelSetupID", oRelSetupInfo.m_nRelSetupID, oKdoCmd) + ";";
                    oKdoCmd.Execute(false);
                }
            }
        }

        /// <summary>
        /// Adds the history rows of one batch class to m_oExportCredentialsCol.
        /// </summary>
        private void LoadExportCredentials(string strBatchClassName)
        {
            KdoCommand oKdoCmd = (KdoCommand)m_oDatabase.GetNewCommand("#", CommandType.ctQuery);
            using (new ComDisposer(oKdoCmd))
            {
                oKdoCmd.Command = "SELECT *  \nFROM  ExportCredentials \n WHERE ExportCredentials.BatchClass = " + m_oDatabase.FormatCommandValue("ExportCredentials", "BatchClass", strBatchClassName, oKdoCmd) + " \n";
                // execute the query
                IKdoRecordset oRecordSet = oKdoCmd.OpenRecordset();
                using (new ComDisposer(oRecordSet))
                {
                    while (!oRecordSet.EOF)
                    {
                        // Stored values are decoded with the same empty EncryptionInfo
                        // SaveExportCredentials used to encode them.
                        string strUser = oRecordSet.get_FieldValueString("UserName");
                        string strPassword = oRecordSet.get_FieldValueString("Password");
                        EncryptionInfo oEncryptionInfo;
                        oEncryptionInfo.m_strObjectID = null;
                        oEncryptionInfo.m_bEnableEncryption = false;
                        oEncryptionInfo.m_strSetupProgID = "";                        

                        DecryptCode(ref strUser, ref strPassword, oEncryptionInfo);

                        ExportCredentialsInfo oExportCredentialsInfo = new ExportCredentialsInfo();
                        oExportCredentialsInfo.m_nExportCredentialsID = oRecordSet.get_FieldValueLong("ExportCredentialsID");
                        oExportCredentialsInfo.m_strBatchClass = strBatchClassName;
                        oExportCredentialsInfo.m_strUserName = strUser;
                        oExportCredentialsInfo.m_strPassword = strPassword;
                        oExportCredentialsInfo.m_strConnectorType = oRecordSet.get_FieldValueString("ConnectorType");
                        oExportCredentialsInfo.m_strConnectorName = oRecordSet.get_FieldValueString("ConnectorName");
                        // Rows are appended, so calling this for several batch classes builds one
                        // combined list.
                        m_oExportCredentialsCol.Add(oExportCredentialsInfo);
                        oRecordSet.MoveNext();
                    }
                }
            }
        }
        /// <summary>
        /// Applies saved history to setups without showing the grid. For each batch class it
        /// records the name from strOldBCNames, loads the setups under that name and reads that
        /// name's history; setups with a matching history row get those credentials, and history
        /// and ReleaseSetup are then rewritten in one transaction.
        /// </summary>
        public void DoExportCredentials(AbsAdminSession oAdSession, int[] nBatchIDs, string[] strOldBCNames, int nBatchClassCount)
        {
            m_oDatabase = (KdoDatabase)oAdSession.GetKdoDatabase(cm_strActivate);

            // All three collections are cleared so data from an earlier InitDialog or call is not
            // mixed in; m_oBCNames is not cleared here.
            m_oDicReleaseData.Clear();
            m_oOldBCNames.Clear();
            m_oExportCredentialsCol.Clear();

            try
            {
                m_oDatabase.BeginTransaction();
                for (int i = 0; i < nBatchClassCount; i++)
                {
                    int nBatchID = nBatchIDs[i];
                    // Must be set before LoadReleaseInBatchClass, which reads it to tag the setups
                    // and to fill m_oBCNames.
                    m_oOldBCNames[nBatchID] = strOldBCNames[i];

                    LoadReleaseInBatchClass(nBatchID);

                    LoadExportCredentials(m_oOldBCNames[nBatchID]);
                }
                
                // Narrows the cache to setups that have a matching history row, so only those are
                // deleted, updated and re-inserted below.
                UpdateExportCredentials();
                // Old history for these batch class names is removed before the fresh rows are
                // inserted, so each setup ends up with a single history row.
                DeleteExportCredentials();

                SaveReleaseSetup();

                SaveExportCredentials();

                m_oDatabase.CommitTransaction();
                
            }
            catch (Exception)
            {
                // Any failure undoes all the writes, and the exception is not passed to the
                // caller.
                m_oDatabase.RollbackTransaction();
            }
            
        }

        /// <summary>
        /// Rebuilds m_oDicReleaseData from history: a setup is kept only if a history row has the
        /// same batch class, setup name and connector type, and it takes that row's user and
        /// password. For example, two setups with one matching row leave one cache entry.
        /// </summary>
        private void UpdateExportCredentials()
        {
            Dictionary<int, ReleaseSetupInfo> oDicReleaseDataTmp = new Dictionary<int, ReleaseSetupInfo>();
            foreach(ReleaseSetupInfo oReleaseSetupInfoOriginal in m_oDicReleaseData.Values)
            {
                ReleaseSetupInfo oReleaseSetupInfoTmp = new ReleaseSetupInfo();
                oReleaseSetupInfoTmp.m_nRelSetupID = oReleaseSetupInfoOriginal.m_nRelSetupID;
                oReleaseSetupInfoTmp.m_nBatchDefID = oReleaseSetupInfoOriginal.m_nBatchDefID;
                oReleaseSetupInfoTmp.m_strRelSetupName = oReleaseSetupInfoOriginal.m_strRelSetupName;
                oReleaseSetupInfoTmp.m_strRelSetupType = oReleaseSetupInfoOriginal.m_strRelSetupType;
                oReleaseSetupInfoTmp.m_strBatchClassName = oReleaseSetupInfoOriginal.m_strBatchClassName;
                oReleaseSetupInfoTmp.m_strDocClassName = oReleaseSetupInfoOriginal.m_strDocClassName;
                // SupportsCustomEncryption and SetupProgID are copied, so SaveReleaseSetup
                // encrypts these setups the same way later loads decrypt them.
                oReleaseSetupInfoTmp.m_strObjectID = oReleaseSetupInfoOriginal.m_strObjectID;
                oReleaseSetupInfoTmp.m_bEnableEncryption = oReleaseSetupInfoOriginal.m_bEnableEncryption;
                oReleaseSetupInfoTmp.m_strSetupProgID = oReleaseSetupInfoOriginal.m_strSetupProgID;
                
                // Walks history in load order, so the first matching row wins.
                foreach (ExportCredentialsInfo oExportCrdsInf in m_oExportCredentialsCol)
                {                   
                    if (oReleaseSetupInfoOriginal.m_strBatchClassName == oExportCrdsInf.m_strBatchClass &&
                        oReleaseSetupInfoOriginal.m_strRelSetupName == oExportCrdsInf.m_strConnectorName &&
                        oReleaseSetupInfoOriginal.m_strRelSetupType == oExportCrdsInf.m_strConnectorType)
                    {
                        oReleaseSetupInfoTmp.m_strUser = oExportCrdsInf.m_strUserName;
                        oReleaseSetupInfoTmp.m_strPassword = oExportCrdsInf.m_strPassword;
                        // Setups with no matching row are never added, and drop out of the cache
                        // below.
                        oDicReleaseDataTmp[oReleaseSetupInfoTmp.m_nRelSetupID] = oReleaseSetupInfoTmp;
                        break;
                    }
                }
            }
            // The replacement holds only the matched setups, each with the history credentials.
            m_oDicReleaseData.Clear();
            m_oDicReleaseData = new Dictionary<int,ReleaseSetupInfo>(oDicReleaseDataTmp);
        }

        /// <summary>
        /// True when any cached setup of this user and connector type is flagged modified;
        /// LoadDataGrid then locks the whole row.
        /// </summary>
        private bool IsReadOnlyParentItem(UserInfo oUserInfo)
        {
             foreach (ReleaseSetupInfo oRelSetupInfo in m_oDicReleaseData.Values)
            {
                if (oRelSetupInfo.m_bModified && oRelSetupInfo.m_strUser.Equals(oUserInfo.m_strUserName) && oRelSetupInfo.m_strRelSetupType.Equals(oUserInfo.m_strRelSetupType))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Locks the type, user and both password cells and greys them out; ValidateData and
        /// UpdateDataGridToCache treat a read-only user cell as a locked row and skip it.
        /// </summary>
        private void UpdateReadOnlyRow(int nIndex)
        {
            dataGridViewReleaseSetup.Rows[nIndex].Cells[cm_nType_Index].ReadOnly = true;
            dataGridViewReleaseSetup.Rows[nIndex].Cells[cm_nType_Index].Style.BackColor = System.Drawing.Color.LightGray;
            dataGridViewReleaseSetup.Rows[nIndex].Cells[cm_nType_Index].Style.ForeColor = System.Drawing.Color.DarkGray;
            dataGridViewReleaseSetup.Rows[nIndex].Cells[cm_nNewUserName_Index].ReadOnly = true;
            dataGridViewReleaseSetup.Rows[nIndex].Cells[cm_nNewUserName_Index].Style.BackColor = System.Drawing.Color.LightGray;
            dataGridViewReleaseSetup.Rows[nIndex].Cells[cm_nNewUserName_Index].Style.ForeColor = System.Drawing.Color.DarkGray;
            dataGridViewReleaseSetup.Rows[nIndex].Cells[cm_nPassword_Index].ReadOnly = true;
            dataGridViewReleaseSetup.Rows[nIndex].Cells[cm_nPassword_Index].Style.BackColor = System.Drawing.Color.LightGray;
            dataGridViewReleaseSetup.Rows[nIndex].Cells[cm_nPassword_Index].Style.ForeColor = System.Drawing.Color.DarkGray;
            dataGridViewReleaseSetup.Rows[nIndex].Cells[cm_nConfirmPassword_Index].ReadOnly = true;
            dataGridViewReleaseSetup.Rows[nIndex].Cells[cm_nConfirmPassword_Index].Style.BackColor = System.Drawing.Color.LightGray;
            dataGridViewReleaseSetup.Rows[nIndex].Cells[cm_nConfirmPassword_Index].Style.ForeColor = System.Drawing.Color.DarkGray;
        }

        /// <summary>
        /// Copies each editable row into the cache; locked rows keep their cached values.
        /// </summary>
        private void UpdateDataGridToCache()
        {
            for (int i = 0; i < dataGridViewReleaseSetup.RowCount; i++)
            {
                if (!dataGridViewReleaseSetup.Rows[i].Cells[cm_nNewUserName_Index].ReadOnly)
                {
                    UpdateDataGridRowToCache(i);
                }
            }
        }

        /// <summary>
        /// Puts back the user and password cells typed before the last rebuild for the row whose
        /// original user and connector type match a snapshot entry.
        /// </summary>
        private void LoadHistoryDataGridItem(int nIndexRow, string strUser, string strConnectorType)
        {
            foreach (CredentialsManagementFormHistory oCredentialsManagementFormHistory in m_oCredentialsHistory)
            {
                // Matches on the original user name column, which does not change when the user is
                // edited.
                if (oCredentialsManagementFormHistory.m_strUserName.Equals(strUser) && oCredentialsManagementFormHistory.m_strRelSetupType.Equals(strConnectorType))
                {    
                    dataGridViewReleaseSetup.Rows[nIndexRow].Cells[cm_nNewUserName_Index].Value = oCredentialsManagementFormHistory.m_strUserNameHistory;
                    dataGridViewReleaseSetup.Rows[nIndexRow].Cells[cm_nPassword_Index].Value = oCredentialsManagementFormHistory.m_strPasswordHistory;
                    dataGridViewReleaseSetup.Rows[nIndexRow].Cells[cm_nConfirmPassword_Index].Value = oCredentialsManagementFormHistory.m_strConfirmPasswordHistory;
                }
            }
        }

        /// <summary>
        /// Captures every row, locked ones included, so LoadDataGrid can restore typed values after
        /// the rows are cleared.
        /// </summary>
        private void SaveHistoryDataGrid()
        {
            m_oCredentialsHistory.Clear();
            for (int i = 0; i < dataGridViewReleaseSetup.RowCount; i++)
            {
                CredentialsManagementFormHistory oCredentialsManagementFormHistory;
                oCredentialsManagementFormHistory = new CredentialsManagementFormHistory();

                oCredentialsManagementFormHistory.m_strUserName = GetDataGridViewCellString(i, cm_nUserName_Index, dataGridViewReleaseSetup);
                oCredentialsManagementFormHistory.m_strRelSetupType = GetDataGridViewCellString(i, cm_nType_Index, dataGridViewReleaseSetup);
                oCredentialsManagementFormHistory.m_strUserNameHistory = GetDataGridViewCellString(i, cm_nNewUserName_Index, dataGridViewReleaseSetup);
                oCredentialsManagementFormHistory.m_strPasswordHistory = GetDataGridViewCellString(i, cm_nPassword_Index, dataGridViewReleaseSetup);
                oCredentialsManagementFormHistory.m_strConfirmPasswordHistory = GetDataGridViewCellString(i, cm_nConfirmPassword_Index, dataGridViewReleaseSetup);

                m_oCredentialsHistory.Add(oCredentialsManagementFormHistory);
            }
        }

        /// <summary>
        /// Applies one row to every cached setup whose decoded user and connector type match the
        /// row's original values. For example, a row built from "a" and "T" and edited to "b"
        /// changes all such setups to user "b", keeping their passwords while the password cell
        /// still holds the placeholder.
        /// </summary>
        private void UpdateDataGridRowToCache(int nIndex)
        {
            // The original user name column finds the setups; the editable column supplies the new
            // name.
            string strUserName = GetDataGridViewCellString(nIndex, cm_nUserName_Index, dataGridViewReleaseSetup);
            string strReleaseType = GetDataGridViewCellString(nIndex, cm_nType_Index, dataGridViewReleaseSetup);
            string strUser = GetDataGridViewCellString(nIndex, cm_nNewUserName_Index, dataGridViewReleaseSetup);
            string strPassword = GetDataGridViewCellString(nIndex, cm_nPassword_Index, dataGridViewReleaseSetup);
            GetDataGridViewCellString(nIndex, cm_nConfirmPassword_Index, dataGridViewReleaseSetup);

            Dictionary<int, ReleaseSetupInfo> oDicReleaseDataTmp = new Dictionary<int, ReleaseSetupInfo>();
            foreach (ReleaseSetupInfo oRelSetupInfo in m_oDicReleaseData.Values)
            {
                // Matches are collected first and written back after the loop, so the dictionary
                // is not changed while it is being enumerated.
                if(oRelSetupInfo.m_strUser.Equals(strUserName) && oRelSetupInfo.m_strRelSetupType.Equals(strReleaseType))
                {
                    ReleaseSetupInfo oReleaseSetupInfoTmp = oRelSetupInfo;
                    oReleaseSetupInfoTmp.m_strUser = strUser;
                    
                    // A password equal to the placeholder is treated as untouched, so stored
                    // passwords are kept unless the user typed a different one.
                    if(!strPassword.Equals(cm_strDefaultPassword)) 
                    {
                        oReleaseSetupInfoTmp.m_strPassword = strPassword;
                    }
                    
                    oDicReleaseDataTmp[oRelSetupInfo.m_nRelSetupID] = oReleaseSetupInfoTmp;
                }
            }
            foreach(ReleaseSetupInfo oRelSetupInfo in oDicReleaseDataTmp.Values)
            {
                m_oDicReleaseData[oRelSetupInfo.m_nRelSetupID] = oRelSetupInfo;
            }
        }
        
        /// <summary>
        /// Returns the Value of the Object_ID custom property of a release setup, or null when it
        /// has none; null turns off the Crypto layer in EncryptCode and DecryptCode.
        /// </summary>
        private string GetRelSetupObjectID(int nReleaseSetupID)
        {
            KdoCommand oKdoCmd = (KdoCommand)m_oDatabase.GetNewCommand("#", CommandType.ctQuery);
            using (new ComDisposer(oKdoCmd))
            {
                string strQuery = "SELECT *  \nFROM  CustomProperty \n WHERE CustomProperty.RelSetupID = '{0}' AND  CustomProperty.Name = 'Object_ID' \n";
                oKdoCmd.Command = string.Format(strQuery, nReleaseSetupID);
                // execute the query
                IKdoRecordset oRecordSet = oKdoCmd.OpenRecordset();
                using (new ComDisposer(oRecordSet))
                {
                    
                        // Only the first matching row is read; any further rows are ignored.
                        if (!oRecordSet.EOF)
                        {
                            return oRecordSet.get_FieldValueString("Value");                            
                        }                    
                }
            }
            // Reached when the recordset is empty.
            return null;
        }
        
    }
}
