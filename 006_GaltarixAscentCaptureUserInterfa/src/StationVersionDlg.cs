/*
 * Shows a modal dialog that lists one row for each file in a versions folder under
 * AscentInfo.ServerPath, taken from each file's first line. The files are read on a worker thread,
 * and each row is marshalled back to the UI thread with Invoke before it is added to the list
 * view. A shared ListViewColumnSorter orders the rows. Column clicks change that sorter, redraw
 * the header arrows through Win32 header messages, and store the column and direction through
 * AscentInfo. On load, the stored sort is restored before the worker starts. The context menu
 * copies the selected rows as tab- or comma-separated text with a header line, or hands the list
 * to a ListViewPrinter; closing the form aborts the worker if it is still running.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Windows.Forms;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;
using Galtarix.AscentCapture.UserInterface.Properties;
using System.Text;
using System.Drawing;
using System.Drawing.Printing;
using System.Runtime.InteropServices;
using System.Threading;
using System.IO;
using System.Globalization;

namespace Galtarix.AscentCapture.UserInterface
{
    [ClassInterface(ClassInterfaceType.None), ComVisible(true), ProgId("ACUI.StationVersionDlg"),
    Guid("18096ED8-6BBE-4755-876E-633006628215")]
    public class StationVersionDlg : HelpForm, IStationVersionDlg
    {
        /// Specifies that the fmt member of the header item is valid
        const int HDI_FORMAT = 0x0004;
        /// Alignment for a new column. The value 0 denotes left aligned text
        const int HDF_LEFT = 0;
        /// Specifies that the header item contains a string
        const int HDF_STRING = 0x4000;
        /// Specifies that the header item shows the sort order is ascending. This value must be combined with the HDF_STRING and HDF_IMAGE
        const int HDF_SORTUP = 0x0400;
        /// Specifies that the header item shows the sort order is descending.  This value must be combined with the HDF_STRING and HDF_IMAGE
        const int HDF_SORTDOWN = 0x0200;
        /// Retrieves the handle of the header control used by the list view
        const int LVM_GETHEADER = 0x1000 + 31;
        /// <summary>
        /// Header-control messages that read and write one column's HDITEM; wParam carries the
        /// zero-based column index, as SetSortIcon passes it.
        /// </summary>
        const int HDM_GETITEM = 0x1200 + 11;
        const int HDM_SETITEM = 0x1200 + 12;

        /// <summary>
        /// Sub-key and value names handed to AscentInfo to keep the sort column and direction
        /// between sessions; LoadSortSetting and SaveSortSettingToReg must use the same names.
        /// </summary>
        const string cm_strRegStationVersion = "Station Versions";
        const string cm_strRegSortKey = "SortKey";
        const string cm_strRegSortDirection = "SortDirection";

        /// <summary>
        /// Used only with LVM_GETHEADER, to get the handle of the list view's header control.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        static extern System.IntPtr SendMessage(IntPtr hWnd, uint Msg, IntPtr wParam, IntPtr lParam);

        /// <summary>
        /// Overload that passes HDITEM by reference, so an HDM_GETITEM call can fill in fmt and the
        /// same struct can then be sent back with HDM_SETITEM.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        static extern IntPtr SendMessageITEM(IntPtr Handle, int msg, IntPtr wParam, ref HDITEM lParam);

        /// <summary>
        /// The one sorter behind the list view; column clicks, LoadSortSetting and
        /// SaveSortSettingToReg all read or change its SortColumn and Order.
        /// </summary>
        private ListViewColumnSorter m_lvwColumnSorter;

        /// This structure contains information about a header item
        public struct HDITEM
        {
            /// A set of flags that specify which members of the structure contain data or need to be filled. This member can be a combination of the following values:
            public int mask;
            /// The width of the item, in pixels
            public int cxy;
            /// The address of a null-terminated string that contains the item text
            [MarshalAs(UnmanagedType.LPTStr)]
            public String pszText;
            /// The bitmap being sent or received.
            public IntPtr hbm;
            /// The size of the buffer pointed to by the pszText member
            public int cchTextMax;
            /// The format of the item.
            public int fmt;
            /// Application-defined 32-bit value
            public int lParam;
            /// Zero-based index of the item image within the image list
            public int iImage;
            /// Order value used to sort columns
            public int iOrder;
        }

        /// <summary>
        /// Lets the worker thread re-enter AddRowThreadSafe on the list view's UI thread.
        /// </summary>
        private delegate void AddRowThreadSafeDelegate(string strItems);
        private ListViewPrinter m_oListViewPrinter;
        /// <summary>
        /// Set by LoadVersionInfo and aborted and cleared in StationVersionDlg_FormClosing if it is
        /// still alive.
        /// </summary>
        private Thread m_threadLoadVersionInfor = null;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ListView lstViewVersions;
        private System.Windows.Forms.Button cmdClose;
        private System.Windows.Forms.Button cmdHelp;
        private System.Windows.Forms.ColumnHeader clmnHdrSiteName;
        private System.Windows.Forms.ColumnHeader clmnHdrMachineName;
        private System.Windows.Forms.ColumnHeader clmnHdrVersion;
        private System.Windows.Forms.ColumnHeader clmnHdrDate;
        private System.Windows.Forms.ContextMenuStrip ctxMenuStrip;
        private System.Windows.Forms.ToolStripMenuItem selectAllToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem copyToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem copyTextInCSVFormatToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem printPreviewToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem printToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem pageSetupToolStripMenuItem;

        /// <summary>
        /// The sorter is created before InitializeComponent but attached to lstViewVersions only
        /// after it, because the list view exists only once InitializeComponent has run.
        /// </summary>
        public StationVersionDlg()
            : base(135316)
        {
            // Runs before InitializeComponent, whose ComponentResourceManager picks resources by
            // the current thread's UI culture.
            AscentInfo.SetThreadUILanguage(Thread.CurrentThread);

            m_lvwColumnSorter = new ListViewColumnSorter();
            InitializeComponent();

            lstViewVersions.ListViewItemSorter = m_lvwColumnSorter;
            // The printer gets the list view and its title, with product tokens replaced; the
            // footer text comes from the page-number resource.
            m_oListViewPrinter = new ListViewPrinter(this.lstViewVersions, DorvolinResourceManager.ReplaceProductTokens(Resources.strStationVersion));
            m_oListViewPrinter.FitToPage = true;
            m_oListViewPrinter.EnableWordWrap = true;
            m_oListViewPrinter.Footer = Resources.strPageNum;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The printer is disposed whether or not disposing is true; the designer components
            // are disposed only when it is.
            m_oListViewPrinter.Dispose();
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Returns the DialogResult as an int: OK (1) when the Close button is used, and Cancel (2)
        /// when the form is closed some other way while shown modally.
        /// </summary>
        public int ShowStationVersions()
        {
            DialogResult nRet = this.ShowDialog();
            return (int)nRet;
        }

        private void AddRowThreadSafe(string strItems)
        {
            // Invoke blocks the worker until the row has been added on the UI thread, then calls
            // this same method again there.
            if (this.lstViewVersions.InvokeRequired)
            {
                this.lstViewVersions.Invoke(new AddRowThreadSafeDelegate(AddRowThreadSafe), strItems);
                return;
            }

            // Null or empty input, such as the null from reading an empty file, adds no row. A
            // line with fewer than four comma-separated fields is also skipped.
            if (!string.IsNullOrEmpty(strItems))
            {
                string strRow = strItems.Trim();
                string[] asRowFields = strRow.Split(new char[] { ',' });
                if (asRowFields.Length >= 4)
                {
                    string[] asFields = new string[4];
                    Array.Copy(asRowFields, asFields, 4);
                    // Every field from the fourth onward is joined back with commas into the
                    // fourth column. For example, "S,M,V,D,x" gives the columns S, M, V and "D,x".
                    if (asRowFields.Length > 4)
                    {
                        string strVal = String.Join(",", asRowFields, 3, asRowFields.Length - 3);
                        asFields[3] = strVal;
                    }
                    ListViewItem lviNew = new ListViewItem(asFields);
                    this.lstViewVersions.Items.Add(lviNew);
                }
            }
        }

        /// <summary>
        /// Report the seriousError in the UI
        /// </summary>
        /// <param name="oException">Exception Instance</param>
        private delegate void ReportBackgroundThreadErrorDelegate(Exception oException);

        /// <summary>
        /// Can be called from the worker thread. If the form is already disposed when Invoke runs,
        /// the ObjectDisposedException is swallowed and no message is shown.
        /// </summary>
        private void ReportBackgroundThreadError(Exception oException)
        {
            if (InvokeRequired)
            {
                try
                {
                    Invoke(new ReportBackgroundThreadErrorDelegate(ReportBackgroundThreadError), oException);
                }
                catch (ObjectDisposedException)
                {
                }
                return;
            }

            // Shows the exception message in a warning box titled with the dialog's product-token
            // title.
            string strCaption = DorvolinResourceManager.ReplaceProductTokens(Resources.strStationVersion);
            MessageBox.Show(oException.Message, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        private void cmdClose_Click(object sender, EventArgs e)
        {
            this.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.Close();
        }

        private void cmdHelp_Click(object sender, System.EventArgs e)
        {
            ShowHelp();
        }

        /// <summary>
        /// The three print menu handlers each send any exception from the printer to
        /// HandlePrintingException instead of letting it propagate.
        /// </summary>
        private void pageSetupToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                m_oListViewPrinter.PageSetup();
            }
            catch (Exception ex)
            {
                HandlePrintingException(ex);
            }
        }

        private void printPreviewToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                m_oListViewPrinter.PrintPreview();
            }
            catch (Exception ex)
            {
                HandlePrintingException(ex);
            }
        }

        private void printToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                m_oListViewPrinter.Print();
            }
            catch (Exception ex)
            {
                HandlePrintingException(ex);
            }
        }

        /// <summary>
        /// Exceptions are checked by type in order: InvalidPrinterException gives the no-printer
        /// message, ArgumentException gives the cannot-start message, and any other exception gives
        /// the aborted-or-error message.
        /// </summary>
        private void HandlePrintingException(Exception oPrintEx)
        {
            string strErr = "";
            if (oPrintEx is InvalidPrinterException)
                strErr = Resources.strNoPrinterWereFound;
            else if (oPrintEx is ArgumentException)
                strErr = Resources.strCannotStartPrinting;
            else
                strErr = Resources.strPrintingAbortedOrError;

            string strCaption = DorvolinResourceManager.ReplaceProductTokens(Resources.strStationVersion);
            MessageBox.Show(strErr, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        /// <summary>
        /// Clicking the sorted column flips the direction, and clicking another column sorts it
        /// ascending. Because Order starts at None and SortColumn at 0, a first click on column 0
        /// goes from None to Ascending rather than to Descending.
        /// </summary>
        private void lstViewVersions_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
        {
            if (e.Column == m_lvwColumnSorter.SortColumn)
            {
                if (m_lvwColumnSorter.Order == SortOrder.Ascending)
                {
                    m_lvwColumnSorter.Order = SortOrder.Descending;
                }
                else
                {
                    m_lvwColumnSorter.Order = SortOrder.Ascending;
                }
            }
            else
            {
                m_lvwColumnSorter.SortColumn = e.Column;
                m_lvwColumnSorter.Order = SortOrder.Ascending;
            }

            lstViewVersions.Sort();

            // Every column's arrow is rewritten, so that only the sorted column shows one. If the
            // header handle is zero, the arrows are left unchanged but the sort is still saved.
            System.IntPtr hColHeader = SendMessage(lstViewVersions.Handle, LVM_GETHEADER, IntPtr.Zero, IntPtr.Zero);

            if (hColHeader != IntPtr.Zero)
            {
                for (int i = 0; i < lstViewVersions.Columns.Count; i++)
                {
                    if (i == m_lvwColumnSorter.SortColumn)
                    {
                        SetSortIcon(i, hColHeader, m_lvwColumnSorter.Order);
                    }
                    else
                    {
                        SetSortIcon(i, hColHeader, SortOrder.None);
                    }
                }
            }

            // The new column and direction are saved after every click.
            SaveSortSettingToReg();
        }

        /// <summary>
        /// Reads the column's current fmt first and changes only the sort-arrow bits, so that
        /// alignment and string flags survive the write back. Setting one arrow clears the other,
        /// and None clears both.
        /// </summary>
        private void SetSortIcon(int colIndex, System.IntPtr hColHeader, SortOrder order)
        {
            HDITEM hditem = new HDITEM();
            System.IntPtr columnIndex = new System.IntPtr(colIndex);

            hditem.mask = HDI_FORMAT;
            StationVersionDlg.SendMessageITEM(hColHeader, HDM_GETITEM, columnIndex, ref hditem);

            if (order == SortOrder.Ascending)
            {
                hditem.fmt = hditem.fmt & ~HDF_SORTDOWN;
                hditem.fmt = hditem.fmt | HDF_SORTUP;
            }
            else if (order == SortOrder.Descending)
            {
                hditem.fmt = hditem.fmt & ~HDF_SORTUP;
                hditem.fmt = hditem.fmt | HDF_SORTDOWN;
            }
            else if (order == SortOrder.None)
            {
                hditem.fmt = hditem.fmt & ~(HDF_SORTDOWN | HDF_SORTUP);
            }
            StationVersionDlg.SendMessageITEM(hColHeader, HDM_SETITEM, columnIndex, ref hditem);
        }

        /// <summary>
        /// The stored sort is applied before the worker starts adding rows.
        /// </summary>
        private void StationVersionDlg_Load(object sender, EventArgs e)
        {
            this.LoadSortSetting();
            this.LoadVersionInfo();
        }

        private void LoadVersionInfo()
        {
            // The worker is a foreground thread, since IsBackground is not set.
            m_threadLoadVersionInfor = new Thread(new ThreadStart(this.LoadVersionInfoThread));
            m_threadLoadVersionInfor.Start();
        }

        private void LoadVersionInfoThread()
        {
            try
            {
                // If the folder is missing, the list stays empty and no error is shown.
                string strFolder = AscentInfo.ServerPath + "\\Customization Deployment\\Logs\\Versions";
                if (Directory.Exists(strFolder))
                {
                    string[] strFiles = Directory.GetFiles(strFolder);
                    // The catch sits outside this loop, so the first file that throws stops the
                    // remaining files from being read, and one error is reported.
                    foreach (string strFile in strFiles)
                    {
                        this.ReadVersionInfoFromFile(strFile);
                    }
                }
            }
            catch (Exception ex)
            {
                ReportBackgroundThreadError(ex);
            }
        }

        private void ReadVersionInfoFromFile(string strFilePath)
        {
            if (File.Exists(strFilePath))
            {
                // Only the first line of each file is used, and the encoding is taken from a
                // byte-order mark when there is one.
                using (StreamReader reader = new StreamReader(strFilePath, true))
                {
                    string content = reader.ReadLine();
                    AddRowThreadSafe(content);
                }
            }
        }

        private void ctxMenuStrip_Opening(object sender, CancelEventArgs e)
        {
            // With an empty list, both counts are 0, so "select all" is disabled; the copy items
            // are enabled only while a row is selected.
            bool bHasSelection = this.lstViewVersions.SelectedItems.Count > 0;
            bool bAllSelected = this.lstViewVersions.SelectedItems.Count == this.lstViewVersions.Items.Count;

            this.selectAllToolStripMenuItem.Enabled = !bAllSelected;
            this.copyToolStripMenuItem.Enabled = this.copyTextInCSVFormatToolStripMenuItem.Enabled = bHasSelection;
        }

        private void selectAllToolStripMenuItem_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem item in this.lstViewVersions.Items)
            {
                item.Selected = true;
            }
        }

        private void copyToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Tab separates columns for the plain copy, and a comma separates them for the CSV
            // copy. In both, rows end in CRLF.
            string content = this.GetSelectContent("\t");
            if (!string.IsNullOrEmpty(content))
            {
                Clipboard.SetText(content);
            }
        }

        private void copyTextInCSVFormatToolStripMenuItem_Click(object sender, EventArgs e)
        {
            string content = this.GetSelectContent(",");
            if (!string.IsNullOrEmpty(content))
            {
                Clipboard.SetText(content);
            }
        }

        /// <summary>
        /// Builds a header line from the column texts, then one line for each selected row in
        /// SelectedItems order, with no separator after the last cell. For example, one selected
        /// row with the separator "," gives "Site,Machine,Version,Date\r\nS,M,V,D\r\n", using the
        /// header texts set by the resources. No quoting is added.
        /// </summary>
        private string GetSelectContent(string columSep, string rowSep = "\r\n")
        {
            StringBuilder builder = new StringBuilder();
            foreach (ColumnHeader colHeader in this.lstViewVersions.Columns)
            {
                builder.Append(colHeader.Text);
                if (colHeader.Index < this.lstViewVersions.Columns.Count - 1)
                {
                    builder.Append(columSep);
                }
            }
            builder.Append(rowSep);

            foreach (ListViewItem item in this.lstViewVersions.SelectedItems)
            {
                for (int i = 0; i < item.SubItems.Count; i++)
                {
                    string content = (i == 0 ? item.Text : item.SubItems[i].Text);
                    builder.Append(content);
                    if (i < item.SubItems.Count - 1)
                    {
                        builder.Append(columSep);
                    }
                }
                builder.Append(rowSep);
            }

            return builder.ToString();
        }

        private void LoadSortSetting()
        {
            try
            {
                // Both values must be present. Any failure here, such as a conversion error, is
                // swallowed and leaves the sorter at column 0 with no order.
                object oSortKey = AscentInfo.GetSubKeyValue(cm_strRegStationVersion, cm_strRegSortKey, true);
                object oSortDirection = AscentInfo.GetSubKeyValue(cm_strRegStationVersion, cm_strRegSortDirection, true);
                if (oSortKey != null && oSortDirection != null)
                {
                    int nSortColumn = Convert.ToInt32(oSortKey);
                    // Stored directions are one less than the SortOrder value, so 0 is restored as
                    // Ascending (1) and 1 as Descending (2). A stored -1 gives None.
                    int nSortOrder = Convert.ToInt32(oSortDirection) + 1;
                    m_lvwColumnSorter.SortColumn = nSortColumn;
                    m_lvwColumnSorter.Order = (SortOrder)nSortOrder;
                    lstViewVersions.Sort();

                    System.IntPtr hColHeader = SendMessage(lstViewVersions.Handle, LVM_GETHEADER, IntPtr.Zero, IntPtr.Zero);

                    if (hColHeader != IntPtr.Zero)
                    {
                        // Only the restored column gets an arrow, since the others have none yet.
                        SetSortIcon(m_lvwColumnSorter.SortColumn, hColHeader, m_lvwColumnSorter.Order);
                    }
                }
            }
            catch
            {
            }
        }

        private void SaveSortSettingToReg()
        {
            AscentInfo.SetSubKeyValue(cm_strRegStationVersion, cm_strRegSortKey, m_lvwColumnSorter.SortColumn, true);
            // Maps Ascending to 0, Descending to 1 and None to -1, the reverse of the +1 applied
            // in LoadSortSetting.
            AscentInfo.SetSubKeyValue(cm_strRegStationVersion, cm_strRegSortDirection, ((int)m_lvwColumnSorter.Order - 1), true);
        }

        private void StationVersionDlg_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                // Aborts the worker if it is still reading files when the form closes, and
                // swallows any exception from doing so.
                if (m_threadLoadVersionInfor != null && m_threadLoadVersionInfor.IsAlive)
                {
                    m_threadLoadVersionInfor.Abort();
                    m_threadLoadVersionInfor = null;
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Sorting is set to Ascending here, but the row order comes from the ListViewColumnSorter
        /// that the constructor attaches afterwards. Its Compare returns 0 while Order is None.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StationVersionDlg));
            this.lstViewVersions = new System.Windows.Forms.ListView();
            this.clmnHdrSiteName = new System.Windows.Forms.ColumnHeader();
            this.clmnHdrMachineName = new System.Windows.Forms.ColumnHeader();
            this.clmnHdrVersion = new System.Windows.Forms.ColumnHeader();
            this.clmnHdrDate = new System.Windows.Forms.ColumnHeader();
            this.ctxMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.selectAllToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.copyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.copyTextInCSVFormatToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem1 = new System.Windows.Forms.ToolStripSeparator();
            this.pageSetupToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.printPreviewToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.printToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.cmdClose = new System.Windows.Forms.Button();
            this.cmdHelp = new System.Windows.Forms.Button();
            this.ctxMenuStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // lstViewVersions
            // 
            resources.ApplyResources(this.lstViewVersions, "lstViewVersions");
            this.lstViewVersions.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.clmnHdrSiteName,
            this.clmnHdrMachineName,
            this.clmnHdrVersion,
            this.clmnHdrDate});
            this.lstViewVersions.ContextMenuStrip = this.ctxMenuStrip;
            this.lstViewVersions.FullRowSelect = true;
            this.lstViewVersions.HideSelection = false;
            this.lstViewVersions.Name = "lstViewVersions";
            this.lstViewVersions.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lstViewVersions.UseCompatibleStateImageBehavior = false;
            this.lstViewVersions.View = System.Windows.Forms.View.Details;
            this.lstViewVersions.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lstViewVersions_ColumnClick);
            // 
            // clmnHdrSiteName
            // 
            resources.ApplyResources(this.clmnHdrSiteName, "clmnHdrSiteName");
            // 
            // clmnHdrMachineName
            // 
            resources.ApplyResources(this.clmnHdrMachineName, "clmnHdrMachineName");
            // 
            // clmnHdrVersion
            // 
            resources.ApplyResources(this.clmnHdrVersion, "clmnHdrVersion");
            // 
            // clmnHdrDate
            // 
            resources.ApplyResources(this.clmnHdrDate, "clmnHdrDate");
            // 
            // ctxMenuStrip
            // 
            this.ctxMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.selectAllToolStripMenuItem,
            this.copyToolStripMenuItem,
            this.copyTextInCSVFormatToolStripMenuItem,
            this.toolStripMenuItem1,
            this.pageSetupToolStripMenuItem,
            this.printPreviewToolStripMenuItem,
            this.printToolStripMenuItem});
            this.ctxMenuStrip.Name = "ctxMenuStrip";
            resources.ApplyResources(this.ctxMenuStrip, "ctxMenuStrip");
            this.ctxMenuStrip.Opening += new System.ComponentModel.CancelEventHandler(this.ctxMenuStrip_Opening);
            // 
            // selectAllToolStripMenuItem
            // 
            this.selectAllToolStripMenuItem.Name = "selectAllToolStripMenuItem";
            resources.ApplyResources(this.selectAllToolStripMenuItem, "selectAllToolStripMenuItem");
            this.selectAllToolStripMenuItem.Click += new System.EventHandler(this.selectAllToolStripMenuItem_Click);
            // 
            // copyToolStripMenuItem
            // 
            this.copyToolStripMenuItem.Name = "copyToolStripMenuItem";
            resources.ApplyResources(this.copyToolStripMenuItem, "copyToolStripMenuItem");
            this.copyToolStripMenuItem.Click += new System.EventHandler(this.copyToolStripMenuItem_Click);
            // 
            // copyTextInCSVFormatToolStripMenuItem
            // 
            this.copyTextInCSVFormatToolStripMenuItem.Name = "copyTextInCSVFormatToolStripMenuItem";
            resources.ApplyResources(this.copyTextInCSVFormatToolStripMenuItem, "copyTextInCSVFormatToolStripMenuItem");
            this.copyTextInCSVFormatToolStripMenuItem.Click += new System.EventHandler(this.copyTextInCSVFormatToolStripMenuItem_Click);
            // 
            // toolStripMenuItem1
            // 
            this.toolStripMenuItem1.Name = "toolStripMenuItem1";
            resources.ApplyResources(this.toolStripMenuItem1, "toolStripMenuItem1");
            // 
            // pageSetupToolStripMenuItem
            // 
            this.pageSetupToolStripMenuItem.Name = "pageSetupToolStripMenuItem";
            resources.ApplyResources(this.pageSetupToolStripMenuItem, "pageSetupToolStripMenuItem");
            this.pageSetupToolStripMenuItem.Click += new System.EventHandler(this.pageSetupToolStripMenuItem_Click);
            // 
            // printPreviewToolStripMenuItem
            // 
            this.printPreviewToolStripMenuItem.Name = "printPreviewToolStripMenuItem";
            resources.ApplyResources(this.printPreviewToolStripMenuItem, "printPreviewToolStripMenuItem");
            this.printPreviewToolStripMenuItem.Click += new System.EventHandler(this.printPreviewToolStripMenuItem_Click);
            // 
            // printToolStripMenuItem
            // 
            this.printToolStripMenuItem.Name = "printToolStripMenuItem";
            resources.ApplyResources(this.printToolStripMenuItem, "printToolStripMenuItem");
            this.printToolStripMenuItem.Click += new System.EventHandler(this.printToolStripMenuItem_Click);
            // 
            // cmdClose
            // 
            resources.ApplyResources(this.cmdClose, "cmdClose");
            this.cmdClose.Name = "cmdClose";
            this.cmdClose.UseVisualStyleBackColor = true;
            this.cmdClose.Click += new System.EventHandler(this.cmdClose_Click);
            // 
            // cmdHelp
            // 
            resources.ApplyResources(this.cmdHelp, "cmdHelp");
            this.cmdHelp.Name = "cmdHelp";
            this.cmdHelp.UseVisualStyleBackColor = true;
            this.cmdHelp.Click += new System.EventHandler(this.cmdHelp_Click);
            // 
            // StationVersionDlg
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.cmdHelp);
            this.Controls.Add(this.cmdClose);
            this.Controls.Add(this.lstViewVersions);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "StationVersionDlg";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.StationVersionDlg_FormClosing);
            this.Load += new System.EventHandler(this.StationVersionDlg_Load);
            this.ctxMenuStrip.ResumeLayout(false);
            this.ResumeLayout(false);
        }

    }
}
