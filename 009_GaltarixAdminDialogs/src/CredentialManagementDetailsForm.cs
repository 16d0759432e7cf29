/*
 * Dialog for editing the credentials of individual release setups in a grid, with one row per
 * setup in list order. SetData fills the rows from a copy of the given list, and the user edits
 * the user name and password columns. OK checks every row before closing, and GetData then
 * compares each row with its setup to report the changes. Row index and list index must match,
 * which is why rows cannot be added or deleted in the grid.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Galtarix.AdminDialogs
{
    /// <summary>
    /// The release setups behind one row of the Credential Management dialog, one row each, so
    /// that each setup can get its own user name and password. GetData returns the setups changed
    /// here, marked modified.
    /// </summary>
    public class CredentialManagementDetailsForm : Form
    {
        /// <summary>
        /// Column positions, fixed by the header order built in the constructor.
        /// </summary>
        const int cm_nUser_Index = 3;
        const int cm_nPassword_Index = 4;
        const int cm_nConfirmPassword_Index = 5;

        private DataGridView dataGridViewDetails;
        private Button btnOK;
        private Button btnCancel;
        private List<ReleaseSetupInfo> m_oReleaseSetupInfoCol = new List<ReleaseSetupInfo>();

        public CredentialManagementDetailsForm()
        {
            dataGridViewDetails = new DataGridView();
            dataGridViewDetails.SetBounds(12, 12, 660, 200);
            dataGridViewDetails.AllowUserToAddRows = false;
            dataGridViewDetails.AllowUserToDeleteRows = false;
            dataGridViewDetails.RowHeadersVisible = false;
            dataGridViewDetails.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            foreach (string strHeader in new string[] { "Batch Class", "Document Class", "Connector Name", "User Name", "Password", "Confirm Password" })
            {
                DataGridViewTextBoxColumn oColumn = new DataGridViewTextBoxColumn();
                oColumn.HeaderText = strHeader;
                // The count before each Add is the new column's index. Columns 0 to 2 (batch
                // class, document class, connector) are therefore read-only, and columns 3 onward
                // can be edited.
                oColumn.ReadOnly = dataGridViewDetails.Columns.Count < cm_nUser_Index;
                dataGridViewDetails.Columns.Add(oColumn);
            }
            dataGridViewDetails.CellFormatting += dataGridViewDetails_CellFormatting;
            dataGridViewDetails.EditingControlShowing += dataGridViewDetails_EditingControlShowing;

            btnOK = new Button();
            btnOK.Text = "OK";
            btnOK.SetBounds(516, 224, 75, 23);
            btnOK.Click += btnOK_Click;
            btnCancel = new Button();
            btnCancel.Text = "Cancel";
            btnCancel.SetBounds(597, 224, 75, 23);
            // Cancel closes the dialog through DialogResult. OK has its own handler, so validation
            // can keep the dialog open.
            btnCancel.DialogResult = DialogResult.Cancel;

            Text = "Credential Management Details";
            ClientSize = new System.Drawing.Size(684, 259);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowIcon = false;
            ShowInTaskbar = false;
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { dataGridViewDetails, btnOK, btnCancel });
        }

        public void SetData(List<ReleaseSetupInfo> oReleaseSetupInfoCol)
        {
            m_oReleaseSetupInfoCol = new List<ReleaseSetupInfo>(oReleaseSetupInfoCol);
            foreach (ReleaseSetupInfo oInfo in m_oReleaseSetupInfoCol)
            {
                // Confirm Password starts as the stored password, so a row left untouched passes
                // the OK check.
                dataGridViewDetails.Rows.Add(oInfo.m_strBatchClassName, oInfo.m_strDocClassName, oInfo.m_strRelSetupName,
                    oInfo.m_strUser, oInfo.m_strPassword, oInfo.m_strPassword);
            }
        }

        /// <summary>Adds each setup whose user name or password was changed, keyed by RelSetupID.</summary>
        public void GetData(ref Dictionary<int, ReleaseSetupInfo> oReleaseSetupInfoCol)
        {
            // ReleaseSetupInfo is a struct, so oInfo is a copy. The list keeps the values from
            // SetData, and each call compares against those.
            for (int i = 0; i < m_oReleaseSetupInfoCol.Count; i++)
            {
                ReleaseSetupInfo oInfo = m_oReleaseSetupInfoCol[i];
                string strUser = CellString(i, cm_nUser_Index);
                string strPassword = CellString(i, cm_nPassword_Index);
                // Cells are trimmed, so a stored user name " admin" that reads back as "admin"
                // also counts as a change.
                if (strUser != oInfo.m_strUser || strPassword != oInfo.m_strPassword)
                {
                    oInfo.m_strUser = strUser;
                    oInfo.m_strPassword = strPassword;
                    oInfo.m_bModified = true;
                    // An entry with the same RelSetupID is overwritten. Setups without changes are
                    // left out of the dictionary.
                    oReleaseSetupInfoCol[oInfo.m_nRelSetupID] = oInfo;
                }
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            for (int i = 0; i < dataGridViewDetails.RowCount; i++)
            {
                string strMessage = null;
                // Rows are checked in order, and the first failure stops the loop. A row fails on
                // an empty or blank user name, or else on a password that differs from its
                // confirmation. The failing row is selected and the dialog stays open.
                if (CellString(i, cm_nUser_Index) == "")
                    strMessage = AdminDialogResources.InvalidUserName;
                else if (CellString(i, cm_nPassword_Index) != CellString(i, cm_nConfirmPassword_Index))
                    strMessage = AdminDialogResources.NotMatchedCormfirmPassword;
                if (strMessage != null)
                {
                    MessageBox.Show(strMessage, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    dataGridViewDetails.ClearSelection();
                    dataGridViewDetails.Rows[i].Selected = true;
                    return;
                }
            }
            DialogResult = DialogResult.OK;
            Close();
        }

        private void dataGridViewDetails_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            // Only the display is masked, with one asterisk per character; the cell value keeps
            // the real text.
            if ((e.ColumnIndex == cm_nPassword_Index || e.ColumnIndex == cm_nConfirmPassword_Index) && e.Value != null)
            {
                e.Value = new string('*', e.Value.ToString().Length);
            }
        }

        private void dataGridViewDetails_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            TextBox textBox = e.Control as TextBox;
            if (textBox != null)
            {
                int nColumn = dataGridViewDetails.CurrentCell.ColumnIndex;
                // The grid may reuse one editing TextBox across columns, so the mask is cleared
                // again for the other columns.
                textBox.PasswordChar = (nColumn == cm_nPassword_Index || nColumn == cm_nConfirmPassword_Index) ? '*' : (char)0;
            }
        }

        private string CellString(int nRow, int nColumn)
        {
            object oValue = dataGridViewDetails.Rows[nRow].Cells[nColumn].Value;
            // Empty cells read as an empty string and all values are trimmed, so GetData and the
            // OK check compare like with like.
            return oValue == null ? "" : oValue.ToString().Trim();
        }
    }
}
