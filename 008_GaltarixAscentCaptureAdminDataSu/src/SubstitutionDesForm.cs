/*
 * Shows a read-only, two-column dialog that lists each substitution property beside a one-line
 * summary of where it applies. A caller creates the form, passes the descriptions to SetData and
 * then shows it. The constructor sets the UI language before the controls are built, and a KeyDown
 * handler lets Tab leave the grid.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Threading;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.AscentCapture.AdminDataSubstitution
{
    /// <summary>
    /// Display the all of substitution expressions of Admin Data Substitution.
    /// </summary>
    public class SubstitutionDesForm : Form
    {
        private System.ComponentModel.IContainer components;
        private DataGridView dataGridViewDescriptions;
        private DataGridViewTextBoxColumn PropertyName;
        private DataGridViewTextBoxColumn Description;
        private Button btnOK;

        public SubstitutionDesForm()
        {
            //Change to current language before you initialize controls.
            AscentInfo.SetThreadUILanguage(Thread.CurrentThread);
            
            // The thread UI language must be set before this call, because the resources applied
            // here are loaded for the thread's current UI culture.
            InitializeComponent();
            //To support key tab for grid view
            this.dataGridViewDescriptions.KeyDown += new KeyEventHandler(dataGridViewDescriptions_KeyDown);
        }

        /// <summary>
        /// Handle KeyDown event of dataGridView
        /// </summary>
        /// <param name="sender">The object which triggered this event</param>
        /// <param name="e">KeyEventArgs</param>
        private void dataGridViewDescriptions_KeyDown(object sender, KeyEventArgs e)
        {
            // By default the grid uses Tab to move between cells. Here Tab goes to the form's own
            // focus handling instead, so focus moves on to the OK button.
            if (e.KeyCode == Keys.Tab)
            {
                this.ProcessDialogKey(Keys.Tab);
                // Marking the key handled stops the grid from also moving to the next cell.
                e.Handled = true;
            }
        }

        /// <summary>
        /// Each call appends rows and does not clear existing ones, so calling it twice lists every
        /// entry twice.
        /// </summary>
        public void SetData(List<SubstitutionDescription> oDescriptionColl)
        {
            string strBaClass;
            string strDocClass;
            string strConnType;
            string strConnName;
            string strType;
            string strDescription;
            int nIndex;

            // Each non-empty field adds a labelled part that ends in " | ". The parts are joined
            // in this order: Type, Batch Class, Document, Connector Type, Connector Name.
            foreach (SubstitutionDescription oSubDescValue in oDescriptionColl)
            {
                strBaClass = "";
                strDocClass = "";
                strConnType = "";
                strConnName = "";
                strType = "";

                if (oSubDescValue.m_strBatchClass != "")
                {
                    strBaClass = "Batch Class: " + oSubDescValue.m_strBatchClass + " | ";
                }

                if (oSubDescValue.m_strDocClass != "")
                {
                    strDocClass = "Document: " + oSubDescValue.m_strDocClass + " | ";
                }

                if (oSubDescValue.m_strConnectorType != "")
                {
                    strConnType = "Connector Type: " + oSubDescValue.m_strConnectorType + " | ";
                }

                if (oSubDescValue.m_strConnectorName != "")
                {
                    strConnName = "Connector Name: " + oSubDescValue.m_strConnectorName + " | ";
                }

                if (oSubDescValue.m_strType != "")
                {
                    strType = "Type: " + oSubDescValue.m_strType + " | ";
                }

                // For example, Type "A" and Batch Class "B" give "Type: A | Batch Class: B | ".
                strDescription = strType + strBaClass + strDocClass + strConnType + strConnName;
                if (strDescription != "")
                {
                    nIndex = strDescription.Length;
                    // Dropping the last three characters removes the trailing " | ", leaving
                    // "Type: A | Batch Class: B". When every field is empty the description stays
                    // empty.
                    strDescription = strDescription.Substring(0, nIndex - 3);
                }

                string[] strRow = { oSubDescValue.m_strProperty, strDescription };
                dataGridViewDescriptions.Rows.Add(strRow);
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed;
        /// otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // The components container is released only on an explicit dispose.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SubstitutionDesForm));
            this.dataGridViewDescriptions = new System.Windows.Forms.DataGridView();
            this.PropertyName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Description = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.btnOK = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewDescriptions)).BeginInit();
            this.SuspendLayout();
            // 
            // dataGridViewDescriptions
            // 
            this.dataGridViewDescriptions.AllowUserToAddRows = false;
            this.dataGridViewDescriptions.AllowUserToDeleteRows = false;
            this.dataGridViewDescriptions.AllowUserToResizeRows = false;
            this.dataGridViewDescriptions.BackgroundColor = System.Drawing.Color.White;
            this.dataGridViewDescriptions.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.dataGridViewDescriptions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewDescriptions.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.PropertyName,
            this.Description});
            this.dataGridViewDescriptions.GridColor = System.Drawing.SystemColors.ActiveBorder;
            resources.ApplyResources(this.dataGridViewDescriptions, "dataGridViewDescriptions");
            this.dataGridViewDescriptions.Name = "dataGridViewDescriptions";
            this.dataGridViewDescriptions.ReadOnly = true;
            this.dataGridViewDescriptions.RowHeadersVisible = false;
            // 
            // PropertyName
            // 
            this.PropertyName.FillWeight = 200F;
            resources.ApplyResources(this.PropertyName, "PropertyName");
            this.PropertyName.Name = "PropertyName";
            this.PropertyName.ReadOnly = true;
            // 
            // Description
            // 
            this.Description.FillWeight = 600F;
            resources.ApplyResources(this.Description, "Description");
            this.Description.Name = "Description";
            this.Description.ReadOnly = true;
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Name = "btnOK";
            this.btnOK.UseVisualStyleBackColor = true;
            // 
            // SubstitutionDesForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnOK;
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.dataGridViewDescriptions);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SubstitutionDesForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewDescriptions)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
