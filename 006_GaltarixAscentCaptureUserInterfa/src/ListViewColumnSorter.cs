using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Collections;

namespace Galtarix.AscentCapture.UserInterface
{
    /// <summary>
    /// This class is an implementation of the 'IComparer' interface.
    /// </summary>
    [ComVisible(false)]
    public class ListViewColumnSorter : IComparer
    {
        /// <summary>
        /// Specifies the column to be sorted
        /// </summary>
        private int m_nColumnToSort;
        /// <summary>
        /// Specifies the order in which to sort (i.e. 'Ascending').
        /// </summary>
        private SortOrder m_eSortOrder;
        /// <summary>
        /// Case insensitive comparer object
        /// </summary>
        private CaseInsensitiveComparer m_oObjectCompare;

        /// <summary>
        /// Class constructor.  Initializes various elements
        /// </summary>
        public ListViewColumnSorter()
        {
            // Initialize the column to '0'
            m_nColumnToSort = 0;

            // Initialize the sort order to 'none'
            m_eSortOrder = SortOrder.None;

            // Initialize the CaseInsensitiveComparer object
            m_oObjectCompare = new CaseInsensitiveComparer();
        }

        /// <summary>
        /// This method is inherited from the IComparer interface.  It compares the two objects passed using a case insensitive comparison.
        /// </summary>
        /// <param name="x">First object to be compared.</param>
        /// <param name="y">Second object to be compared.</param>
        /// <returns></returns>
        public int Compare(Object x, Object y)
        {
            // Non-generic entry point that ListView calls. A non-ListViewItem argument throws
            // InvalidCastException.
            ListViewItem oListviewX, oListviewY;

            // Cast the objects to be compared to ListViewItem objects
            oListviewX = (ListViewItem)x;
            oListviewY = (ListViewItem)y;

            // Compare the two items
            return Compare(oListviewX, oListviewY);
        }

        /// <summary>
        /// Compares the sorted column of two items as dates when possible, otherwise as text, and applies the sort order.
        /// </summary>
        public int Compare(ListViewItem x, ListViewItem y)
        {
            int nCompareResult;
            try
            {
                // Both cells are tried as dates first, so a date column sorts in time order rather
                // than by its text.
                DateTime dateX = Convert.ToDateTime(x.SubItems[m_nColumnToSort].Text);
                DateTime dateY = Convert.ToDateTime(y.SubItems[m_nColumnToSort].Text);
                nCompareResult = m_oObjectCompare.Compare(dateX, dateY);
            }
            catch
            {
                // If either cell fails to parse as a date, both cells are compared as
                // case-insensitive text.
                nCompareResult = m_oObjectCompare.Compare(x.SubItems[m_nColumnToSort].Text, y.SubItems[m_nColumnToSort].Text);
            }

            // Calculate correct return value based on object comparison
            if (m_eSortOrder == SortOrder.Descending)
            {
                // Descending sort is selected, return negative result of compare operation
                nCompareResult = (-nCompareResult);
            }
            else if (m_eSortOrder == SortOrder.None)
            {
                // With SortOrder.None every pair compares equal, so a sort leaves the order
                // unchanged.
                nCompareResult = 0;
            }

            return nCompareResult;
        }

        /// <summary>
        /// Gets or sets the number of the column to which to apply the sorting operation (Defaults to '0').
        /// </summary>
        public int SortColumn
        {
            set
            {
                // The value is not range-checked. An index beyond an item's subitems makes Compare
                // throw.
                m_nColumnToSort = value;
            }
            get
            {
                return m_nColumnToSort;
            }
        }

        /// <summary>
        /// Gets or sets the order of sorting to apply (for example, 'Ascending' or 'Descending').
        /// </summary>
        public SortOrder Order
        {
            set
            {
                m_eSortOrder = value;
            }
            get
            {
                return m_eSortOrder;
            }
        }
    }
}
