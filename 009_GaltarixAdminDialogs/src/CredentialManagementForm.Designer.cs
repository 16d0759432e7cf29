 using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Galtarix.AbsDB;
using Galtarix.RENLETEC.Configuration;
using ComDisposer = Galtarix.AscentCapture.AdminDataSubstitution.ComDisposer;
using Galtarix.TAPCommon.TAPEncryption;
using Galtarix.IKdoLib;
using Galtarix.ReleaseLib;


namespace Galtarix.AdminDialogs
{
    partial class CredentialManagementForm
    {
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.DataGridView dataGridViewReleaseSetup;
        private Button btnApply;
        private Button btnCancel;
        private Button btnHelp;
       

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            if (m_oDatabase != null && System.Runtime.InteropServices.Marshal.IsComObject(m_oDatabase))
            {
                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oDatabase);
                m_oDatabase = null;
            }
            
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle3 = new DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CredentialManagementForm));
            DataGridViewCellStyle dataGridViewCellStyle4 = new DataGridViewCellStyle();
            this.dataGridViewReleaseSetup = new System.Windows.Forms.DataGridView();
            this.btnApply = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnHelp = new System.Windows.Forms.Button();
            this.ConnectorType = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.UserName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Password = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ConfirmPassword = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Description = new System.Windows.Forms.DataGridViewButtonColumn();
            this.OldUser = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewReleaseSetup)).BeginInit();
            this.SuspendLayout();
            // 
            // dataGridViewReleaseSetup
            // 
            this.dataGridViewReleaseSetup.AllowUserToAddRows = false;
            this.dataGridViewReleaseSetup.AllowUserToDeleteRows = false;
            this.dataGridViewReleaseSetup.AllowUserToResizeRows = false;
            this.dataGridViewReleaseSetup.BackgroundColor = System.Drawing.Color.White;
            this.dataGridViewReleaseSetup.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dataGridViewReleaseSetup.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dataGridViewReleaseSetup.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewReleaseSetup.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.ConnectorType,
            this.UserName,
            this.Password,
            this.ConfirmPassword,
            this.Description,
            this.OldUser});
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dataGridViewReleaseSetup.DefaultCellStyle = dataGridViewCellStyle1;
            this.dataGridViewReleaseSetup.GridColor = System.Drawing.SystemColors.ActiveBorder;
            resources.ApplyResources(this.dataGridViewReleaseSetup, "dataGridViewReleaseSetup");
            this.dataGridViewReleaseSetup.Name = "dataGridViewReleaseSetup";
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dataGridViewReleaseSetup.RowHeadersDefaultCellStyle = dataGridViewCellStyle2;
            this.dataGridViewReleaseSetup.RowHeadersVisible = false;
            this.dataGridViewReleaseSetup.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewReleaseSetup_CellClick);
            this.dataGridViewReleaseSetup.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dataGridViewReleaseSetup_CellFormatting);
            this.dataGridViewReleaseSetup.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dataGridViewReleaseSetup_EditingControlShowing);
            // 
            // btnApply
            // 
            resources.ApplyResources(this.btnApply, "btnApply");
            this.btnApply.Name = "btnApply";
            this.btnApply.UseVisualStyleBackColor = true;
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnHelp
            // 
            resources.ApplyResources(this.btnHelp, "btnHelp");
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.UseVisualStyleBackColor = true;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // ConnectorType
            // 
            this.ConnectorType.FillWeight = 200F;
            resources.ApplyResources(this.ConnectorType, "ConnectorType");
            this.ConnectorType.Name = "ConnectorType";
            this.ConnectorType.ReadOnly = true;
            this.ConnectorType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // UserName
            // 
            this.UserName.FillWeight = 200F;
            resources.ApplyResources(this.UserName, "UserName");
            this.UserName.Name = "UserName";
            // 
            // Password
            // 
            this.Password.FillWeight = 120F;
            resources.ApplyResources(this.Password, "Password");
            this.Password.Name = "Password";
            // 
            // ConfirmPassword
            // 
            this.ConfirmPassword.FillWeight = 120F;
            resources.ApplyResources(this.ConfirmPassword, "ConfirmPassword");
            this.ConfirmPassword.Name = "ConfirmPassword";
            // 
            // Description
            // 
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control;
            this.Description.DefaultCellStyle = dataGridViewCellStyle4;
            this.Description.FillWeight = 50F;
            resources.ApplyResources(this.Description, "Description");
            this.Description.Name = "Description";
            this.Description.ReadOnly = true;
            this.Description.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            // 
            // OldUser
            // 
            resources.ApplyResources(this.OldUser, "OldUser");
            this.OldUser.Name = "OldUser";
            this.OldUser.ReadOnly = true;
            // 
            // CredentialManagementForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnApply);
            this.Controls.Add(this.dataGridViewReleaseSetup);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CredentialManagementForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewReleaseSetup)).EndInit();
            this.ResumeLayout(false);

        }

         private DataGridViewTextBoxColumn ConnectorType;
        private DataGridViewTextBoxColumn UserName;
        private DataGridViewTextBoxColumn Password;
        private DataGridViewTextBoxColumn ConfirmPassword;
        private DataGridViewButtonColumn Description;
        private DataGridViewTextBoxColumn OldUser;
    }
}
