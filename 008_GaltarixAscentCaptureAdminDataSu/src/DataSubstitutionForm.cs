/*
 * Shows a grid of substitution pairs. Each row holds a current item, a replacement the user can
 * type, and a button that opens the item's descriptions. The caller fills the grid through
 * SetData, which also records each pair's loaded replacement and description list.
 * GetSubstitutionData later returns only rows whose replacement differs from both the current item
 * and that loaded value. Save runs SaveConfig, which merges those rows into
 * /ACConfig/AdminDataSubstitution as Replace rules, writes the document back and closes the dialog
 * with OK. F1 and the Help button reach the same COM help call.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using Galtarix.ACConfiguration;
using Galtarix.RENLETEC.Configuration;
using Galtarix.KHelpFinder;
using System.Xml;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Collections.Specialized;
using System.Threading;
using System.Diagnostics;


namespace Galtarix.AscentCapture.AdminDataSubstitution
{
    public partial class DataSubstitutionForm : Form
    {
        /// <summary>
        /// Replacement text of each current item as loaded, keyed by current item.
        /// GetSubstitutionData compares against it to drop rows the user left unchanged.
        /// </summary>
        private Dictionary<string, string> m_oInitData = new Dictionary<string,string>();
        /// <summary>
        /// Column positions. They match the order in which the designer adds CurrentItem, NewItem
        /// and Description to the grid.
        /// </summary>
        private const int cm_nCurrentItemIndex = 0;
        private const int cm_nNewItemIndex = 1;
        private const int cm_nButtonIndex = 2;
        /// <summary>
        /// Topic number passed to the help viewer along with the module path.
        /// </summary>
        private const int cm_nDataSubstitutionHelpID = 135317;

        /// <summary>
        /// Description list for each current item. LoadDataGridView fills it, and it is read when
        /// that row's button cell is clicked.
        /// </summary>
        public Dictionary<string, List<SubstitutionDescription>> m_oDicDescription = new Dictionary<string, List<SubstitutionDescription>>();

        public DataSubstitutionForm()
        {
            // Runs before InitializeComponent, so any UI language it sets on the thread is already
            // in effect when the designer code loads resources.
            AscentInfo.SetThreadUILanguage(Thread.CurrentThread);
            InitializeComponent();
            dataGridViewListPaths.KeyDown += new KeyEventHandler(dataGridViewListPaths_KeyDown);
        }

        void dataGridViewListPaths_KeyDown(object sender, KeyEventArgs e)
        {
            // Inside the grid, Tab would otherwise move between cells. Handing it to the form
            // moves focus to the next control, and Handled keeps the grid from acting on it too.
            if (e.KeyCode == Keys.Tab)
            {
                this.ProcessDialogKey(Keys.Tab);
                e.Handled = true;
            }
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            // If SaveConfig throws, DialogResult is never set to OK and the dialog stays open.
            SaveConfig();
            DialogResult = DialogResult.OK;
            Close();
        }

        public List<SubstitutionItem> GetData()
        {
            return GetSubstitutionData();
        }

        public void SetData(ref Dictionary<string, SubstitutionItem> oPairItemsColl)
        {
            LoadDataGridView(oPairItemsColl);
        }

        private void LoadDataGridView(Dictionary<string, SubstitutionItem> oPairItemsColl)
        {
            // Rows are added in dictionary value order. When two items share a current item,
            // Dictionary.Add on m_oInitData throws ArgumentException, while the description map
            // keeps the last list.
            foreach (SubstitutionItem item in oPairItemsColl.Values)
            {
                string[] strRow = new string[3];
                strRow[cm_nCurrentItemIndex] = item.m_strCurrentItem;
                strRow[cm_nNewItemIndex] = item.m_strNewItem;
                // Text of the button cell that opens the description dialog.
                strRow[cm_nButtonIndex] = "...";
                dataGridViewListPaths.Rows.Add(strRow);

                m_oDicDescription[item.m_strCurrentItem] = item.m_oDescriptionColl;
                m_oInitData.Add(item.m_strCurrentItem, item.m_strNewItem);
            }
        }

        public List<SubstitutionItem> GetSubstitutionData()
        {
            List<SubstitutionItem> oReturn = new List<SubstitutionItem>();
            for (int nIndex = 0; nIndex < dataGridViewListPaths.RowCount; nIndex++)
            {
                SubstitutionItem oReplacePair = new SubstitutionItem();
                oReplacePair.m_strCurrentItem = GetDataGridViewCellString(nIndex, cm_nCurrentItemIndex, dataGridViewListPaths);
                oReplacePair.m_strNewItem = GetDataGridViewCellString(nIndex, cm_nNewItemIndex, dataGridViewListPaths);

                // A row is skipped when the trimmed replacement equals the current item, is empty,
                // or is still the loaded value. Example: a row loaded as A→B is skipped while it
                // reads B, and returned once the user types C.
                if (oReplacePair.m_strCurrentItem == oReplacePair.m_strNewItem ||
                    oReplacePair.m_strNewItem == "" ||
                    oReplacePair.m_strNewItem == m_oInitData[oReplacePair.m_strCurrentItem])
                {
                    continue;
                }

                oReturn.Add(oReplacePair);
            }
            return oReturn;
        }

        private void dataGridViewListPaths_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            // RowIndex is -1 for the column header, which has no description list.
            if(e.ColumnIndex == cm_nButtonIndex && e.RowIndex != -1)
            {
                string strCurrentItem = GetDataGridViewCellString(e.RowIndex, cm_nCurrentItemIndex, dataGridViewListPaths);

                SubstitutionDesForm oForm = new SubstitutionDesForm();
                oForm.SetData(m_oDicDescription[strCurrentItem]);
                oForm.ShowDialog();
            }
        }

        private void SaveConfig()
        {
            // Existing rules keyed by Old and compared case-insensitively. An edit to C:\Data
            // therefore updates a rule stored as c:\data instead of adding a second one.
            Hashtable oOldReplaceTable = CollectionsUtil.CreateCaseInsensitiveHashtable();

            XmlDocument oDoc = new XmlDocument();
            // With no resolver, loading the text fetches no external entities or DTDs.
            oDoc.XmlResolver = null;
            IACConfig oConfig = new ACConfig();
            
			oConfig.Initialize(null, null);

            oDoc.LoadXml(oConfig.Read());
            XmlNode oAdminNode = oDoc.SelectSingleNode("//ACConfig");

            // Without the ACConfig root, nothing is changed or written.
            if (oAdminNode == null)
            {
                return;
            }

            XmlNode oDataSubRuleNode = oDoc.SelectSingleNode("//ACConfig/AdminDataSubstitution");
            if (oDataSubRuleNode == null)
            {
                oDataSubRuleNode = oDoc.CreateNode(XmlNodeType.Element, "AdminDataSubstitution", null);
                oAdminNode.AppendChild(oDataSubRuleNode);
            }

            // Collects only rules whose Old and New are both non-empty. These same nodes are
            // rewritten in place further down.
            XmlNodeList oReplaceNodes = oDoc.SelectNodes("/ACConfig/AdminDataSubstitution/Replace[@Old != '' and @New != '']");
            foreach (XmlNode tempNode in oReplaceNodes)
            {
                string strOldValue = tempNode.Attributes["Old"].Value;
                string strNewValue = tempNode.Attributes["New"].Value;
                oOldReplaceTable[strOldValue] = strNewValue;
            }

            List<SubstitutionItem> oSource = GetSubstitutionData();

            foreach (SubstitutionItem oPair in oSource)
            {
                string strOld = oPair.m_strCurrentItem.Trim();
                string strNew = oPair.m_strNewItem.Trim();
                if (strOld == strNew || strNew == "")
                {
                    continue;
                }
                // When a rule for this Old value exists, only the table changes here, and the
                // node's New attribute is rewritten in the later loop. Otherwise a new Replace
                // element is appended at once.
                if (oOldReplaceTable.Contains(strOld))
                {
                    oOldReplaceTable[strOld] = strNew;
                }
                else
                {
                    XmlNode oElement = oDoc.CreateElement("Replace");
                    XmlAttribute idOld = oDoc.CreateAttribute("Old");
                    idOld.Value = strOld;

                    XmlAttribute idNew = oDoc.CreateAttribute("New");
                    idNew.Value = strNew;

                    oElement.Attributes.Append(idOld);
                    oElement.Attributes.Append(idNew);

                    oDataSubRuleNode.AppendChild(oElement);
                }
            }

            // Nothing is written when no row changed, so a newly created AdminDataSubstitution
            // element is not saved either.
            if (oSource.Count > 0)
            {
                foreach (XmlNode tempNode in oReplaceNodes)
                {
                    string strOldValue = tempNode.Attributes["Old"].Value;
                    // Every collected node's Old value was added as a table key above, so this
                    // lookup always finds an entry.
                    if (tempNode.Attributes["New"].Value != oOldReplaceTable[strOldValue].ToString())
                    {
                        tempNode.Attributes["New"].Value = oOldReplaceTable[strOldValue].ToString();

                        try
                        {
                            // Changing New also sets the rule's UseRegex to "0". On a node without
                            // a UseRegex attribute the indexer returns null, and the exception is
                            // swallowed, so the attribute stays absent.
                            tempNode.Attributes["UseRegex"].Value = "0";
                        }
                        catch { }
                    }
                }

                // The whole document, including rules this form did not touch, is serialized to a
                // string and handed back to the config object.
                StringWriter oStringWriter = new StringWriter();
                XmlTextWriter oXmlTextWriter = new XmlTextWriter(oStringWriter);
                oDoc.WriteTo(oXmlTextWriter);
                string strXmlContent = oStringWriter.ToString();

                oConfig.Write(strXmlContent);
            }
        }

        private void DataSubstitutionForm_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            ShowHelp();
            // Mark the event as handled, so the help is not displayed twice.
            hlpevent.Handled = true;
        }

        private void btnHelp_Click(object sender, EventArgs e)
        {
            ShowHelp();
        }

        protected void ShowHelp()
        {
            // Using COM object for HTML help.
            KChmHlp kchmHlp = new KChmHlpClass();
            try
            {
                string modulePath = string.Empty;
                Assembly currentAssembly = Assembly.GetEntryAssembly();
                // GetEntryAssembly returns null when the process was started from unmanaged code.
                // The main module's file name is used instead, and the path stays empty if that is
                // unavailable too.
                if (currentAssembly == null)
                {
                    Process thisProcess = Process.GetCurrentProcess();
                    if (thisProcess != null)
                    {
                        ProcessModule curModule = thisProcess.MainModule;
                        if (curModule != null)
                        {
                            modulePath = curModule.FileName;
                        }
                    }
                }
                else
                {
                    modulePath = currentAssembly.Location;
                }
                ((IKChmHlp)kchmHlp).ShowHelp(modulePath, cm_nDataSubstitutionHelpID);
            }
            finally
            {
                // Runs in finally, so the COM object is released even when ShowHelp throws.
                Marshal.ReleaseComObject(kchmHlp);
            }
        }

        private string GetDataGridViewCellString(int nRow, int nColumn, DataGridView oDataGridView)
        {
            // A never-edited cell reads as an empty string. Other values are trimmed, so
            // surrounding spaces never count as a change.
            if (oDataGridView.Rows[nRow].Cells[nColumn].Value == null)
            {
                return "";
            }
            
            return oDataGridView.Rows[nRow].Cells[nColumn].Value.ToString().Trim();
        }
    }
}
