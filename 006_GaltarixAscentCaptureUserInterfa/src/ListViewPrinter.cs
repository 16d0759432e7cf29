/*
 * Prints a details list view through one PrintDocument that page setup, preview and printing all
 * share, so settings chosen in page setup carry over to preview and print. BeginPrint rewinds the
 * row and page counters. Each PrintPage call then draws the title, the column headers and as many
 * rows as fit above a reserved footer band, and asks for another page while rows remain. RowHeight
 * and DrawRow measure and draw a row with the same widths and format, so the fit check matches
 * what is drawn.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Galtarix.AscentCapture.UserInterface
{
    /// <summary>
    /// Prints the columns and rows of a details list view under a title, page by page, with a
    /// footer that carries the page number ({0} in Footer).
    /// </summary>
    [ComVisible(false)]
    public partial class ListViewPrinter : IDisposable
    {
        private ListView m_oListView;
        private string m_strTitle;
        private PrintDocument m_oDocument;
        private Font m_oTitleFont;
        private Font m_oHeaderFont;
        /// <summary>
        /// Index of the next list item to print. It carries over between PrintPage calls, so each
        /// page continues where the last one stopped.
        /// </summary>
        private int m_nNextRow;
        private int m_nPage;

        public ListViewPrinter(ListView oListView, string strTitle)
        {
            m_oListView = oListView;
            m_strTitle = strTitle;
            m_oDocument = new PrintDocument();
            m_oDocument.DocumentName = strTitle;
            // Each preview or print run raises BeginPrint again, which resets the counters so that
            // a print after a preview starts again at row 0 and page 1.
            m_oDocument.BeginPrint += new PrintEventHandler(Document_BeginPrint);
            m_oDocument.PrintPage += new PrintPageEventHandler(Document_PrintPage);
            // The title uses the list font at one and a half times its size, in bold, so a 10 pt
            // list font gives 15 pt. Both fonts are created here and freed in Dispose.
            m_oTitleFont = new Font(oListView.Font.FontFamily, oListView.Font.Size * 1.5f, FontStyle.Bold);
            m_oHeaderFont = new Font(oListView.Font, FontStyle.Bold);
            Footer = string.Empty;
        }

        /// <summary>Shrinks the columns so that all of them fit the page width.</summary>
        public bool FitToPage { get; set; }

        /// <summary>Wraps a cell's text within its column instead of cutting it off.</summary>
        public bool EnableWordWrap { get; set; }

        /// <summary>Text under each page; {0} is replaced by the page number.</summary>
        public string Footer { get; set; }

        public void PageSetup()
        {
            CheckPrinter();
            using (PageSetupDialog oDialog = new PageSetupDialog())
            {
                oDialog.Document = m_oDocument;
                oDialog.ShowDialog(m_oListView.FindForm());
            }
        }

        public void PrintPreview()
        {
            CheckPrinter();
            using (PrintPreviewDialog oDialog = new PrintPreviewDialog())
            {
                oDialog.Document = m_oDocument;
                oDialog.ShowDialog(m_oListView.FindForm());
            }
        }

        public void Print()
        {
            CheckPrinter();
            using (PrintDialog oDialog = new PrintDialog())
            {
                oDialog.Document = m_oDocument;
                oDialog.UseEXDialog = true;
                if (oDialog.ShowDialog(m_oListView.FindForm()) == DialogResult.OK)
                {
                    m_oDocument.Print();
                }
            }
        }

        public void Dispose()
        {
            // Only the objects created here are disposed; the list view belongs to the caller.
            m_oDocument.Dispose();
            m_oTitleFont.Dispose();
            m_oHeaderFont.Dispose();
        }

        /// <summary>
        /// Page settings, preview and print all need a printer: without one the printing system's
        /// InvalidPrinterException is raised before any dialog opens.
        /// </summary>
        private void CheckPrinter()
        {
            if (!m_oDocument.PrinterSettings.IsValid)
            {
                throw new InvalidPrinterException(m_oDocument.PrinterSettings);
            }
        }

        private void Document_BeginPrint(object sender, PrintEventArgs e)
        {
            m_nNextRow = 0;
            m_nPage = 0;
        }

        private void Document_PrintPage(object sender, PrintPageEventArgs e)
        {
            Graphics g = e.Graphics;
            Rectangle rcBounds = e.MarginBounds;
            Font oFont = m_oListView.Font;
            // The page is counted before drawing, so the first page's footer shows 1.
            m_nPage++;

            int nColumns = m_oListView.Columns.Count;
            float[] afWidths = new float[nColumns];
            float fTotal = 0;
            for (int i = 0; i < nColumns; i++)
            {
                afWidths[i] = m_oListView.Columns[i].Width;
                fTotal += afWidths[i];
            }
            // Widths only shrink, and all by one common factor. Columns of 300, 500 and 200 (total
            // 1000) on a 650-wide page become 195, 325 and 130; tables narrower than the page keep
            // their widths.
            if (FitToPage && fTotal > rcBounds.Width)
            {
                for (int i = 0; i < nColumns; i++)
                {
                    afWidths[i] = afWidths[i] * rcBounds.Width / fTotal;
                }
            }

            StringFormat oFormat = new StringFormat();
            // Without wrapping, a cell stays on one line and overlong text ends in an ellipsis.
            // With wrapping, the default format breaks the text within the column.
            if (!EnableWordWrap)
            {
                oFormat.FormatFlags = StringFormatFlags.NoWrap;
                oFormat.Trimming = StringTrimming.EllipsisCharacter;
            }

            // Two lines of the list font are kept free at the bottom for the footer. Rows stop at
            // fBottom, and the footer text sits in the lower half of that band.
            float fFooterHeight = oFont.GetHeight(g) * 2;
            float fBottom = rcBounds.Bottom - fFooterHeight;
            float y = rcBounds.Top;

            g.DrawString(m_strTitle, m_oTitleFont, Brushes.Black, rcBounds.Left, y);
            y += m_oTitleFont.GetHeight(g) * 1.5f;

            string[] astrHeaders = new string[nColumns];
            for (int i = 0; i < nColumns; i++)
            {
                astrHeaders[i] = m_oListView.Columns[i].Text;
            }
            // The headers are repeated in bold on every page, followed by a rule across the margin
            // width.
            y += DrawRow(g, astrHeaders, m_oHeaderFont, afWidths, rcBounds.Left, y, oFormat);
            g.DrawLine(Pens.Black, rcBounds.Left, y, rcBounds.Right, y);

            int nRowsOnPage = 0;
            while (m_nNextRow < m_oListView.Items.Count)
            {
                ListViewItem oItem = m_oListView.Items[m_nNextRow];
                string[] astrCells = new string[nColumns];
                for (int i = 0; i < nColumns; i++)
                {
                    // SubItems[0] is the item's own text. A row with fewer sub-items than columns
                    // prints empty cells.
                    astrCells[i] = i < oItem.SubItems.Count ? oItem.SubItems[i].Text : string.Empty;
                }

                // A row that does not fit goes to the next page, unless it is the page's first.
                if (nRowsOnPage > 0 && y + RowHeight(g, astrCells, oFont, afWidths, oFormat) > fBottom)
                {
                    // Breaking leaves m_nNextRow on this row, so the next page starts with it.
                    // Always drawing a page's first row keeps printing moving: a row taller than
                    // the page would otherwise be deferred forever, and HasMorePages would never
                    // turn false.
                    break;
                }
                y += DrawRow(g, astrCells, oFont, afWidths, rcBounds.Left, y, oFormat);
                m_nNextRow++;
                nRowsOnPage++;
            }

            if (!string.IsNullOrEmpty(Footer))
            {
                StringFormat oCenter = new StringFormat();
                oCenter.Alignment = StringAlignment.Center;
                // Footer is a format string, so "Page {0}" on the third page prints "Page 3".
                g.DrawString(String.Format(Footer, m_nPage), oFont, Brushes.Black,
                    new RectangleF(rcBounds.Left, fBottom + fFooterHeight / 2, rcBounds.Width, fFooterHeight / 2), oCenter);
            }

            // An empty list still gives one page, with the title and headers and nothing more.
            e.HasMorePages = m_nNextRow < m_oListView.Items.Count;
        }

        private float RowHeight(Graphics g, string[] astrCells, Font oFont, float[] afWidths, StringFormat oFormat)
        {
            // Without wrapping, every row is one line of the font high, whatever its text.
            float fHeight = oFont.GetHeight(g);
            if (EnableWordWrap)
            {
                for (int i = 0; i < astrCells.Length; i++)
                {
                    // With wrapping, the row takes the height of its tallest cell, measured at the
                    // column width cut down to whole units.
                    fHeight = Math.Max(fHeight, g.MeasureString(astrCells[i], oFont, (int)afWidths[i], oFormat).Height);
                }
            }
            return fHeight;
        }

        private float DrawRow(Graphics g, string[] astrCells, Font oFont, float[] afWidths, float x, float y, StringFormat oFormat)
        {
            // Every cell of the row gets a rectangle of the same height, and returning that height
            // lets the caller advance y.
            float fHeight = RowHeight(g, astrCells, oFont, afWidths, oFormat);
            for (int i = 0; i < astrCells.Length; i++)
            {
                g.DrawString(astrCells[i], oFont, Brushes.Black, new RectangleF(x, y, afWidths[i], fHeight), oFormat);
                x += afWidths[i];
            }
            return fHeight;
        }
    }
}
