/*
 * A shared base for the workflow's read-only lists. Each subclass gives the base a snapshot of its
 * items and a key test, and its indexer calls Find, which treats a string as a key and anything
 * else as a 1-based position. ACWorkflowSites adds the central, creation and current sites
 * alongside the list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Galtarix.Capture.SDK.Workflow;

namespace Galtarix.Capture.ACWFLib
{
    /// <summary>
    /// The engine's collections: an item is found by its 1-based position or by a string key
    /// (name, ID or GUID); null when there is none.
    /// </summary>
    public abstract class ACWorkflowCollection<T> : IEnumerable, IDisposable where T : class
    {
        private readonly List<T> m_oItems;
        private readonly Func<T, string, bool> m_oMatches;

        protected ACWorkflowCollection(IEnumerable<T> oItems, Func<T, string, bool> oMatches)
        {
            // Copies the items, so later changes to the source list don't show here; null gives an
            // empty collection.
            m_oItems = new List<T>(oItems ?? new T[0]);
            m_oMatches = oMatches;
        }

        public int Count => m_oItems.Count;

        protected T Find(object vntIndexKey)
        {
            // Returns the first item in list order whose key test passes.
            if (vntIndexKey is string strKey)
                return m_oItems.Find(o => m_oMatches(o, strKey));
            // Non-string keys go through Convert.ToInt32, so a null key becomes 0 and, like any
            // position outside 1..Count, yields null; with three items, 3 returns the last and 4
            // returns null.
            int nIndex = Convert.ToInt32(vntIndexKey);
            return nIndex >= 1 && nIndex <= m_oItems.Count ? m_oItems[nIndex - 1] : null;
        }

        public IEnumerator GetEnumerator() => m_oItems.GetEnumerator();

        /// <summary>
        /// Clears only this collection's own copy of the items.
        /// </summary>
        public void Dispose() => m_oItems.Clear();
    }

    public class ACWorkflowStates : ACWorkflowCollection<IACWorkflowState>, IACWorkflowStates
    {
        public ACWorkflowStates() : this(null)
        {
        }

        internal ACWorkflowStates(IEnumerable<IACWorkflowState> oStates)
            : base(oStates, (o, k) => string.Equals(o.Name, k, StringComparison.OrdinalIgnoreCase))
        {
        }

        public IACWorkflowState this[object vntIndexKey] => Find(vntIndexKey);
    }

    public class ACWorkflowModules : ACWorkflowCollection<IACWorkflowModule>, IACWorkflowModules
    {
        public ACWorkflowModules() : this(null)
        {
        }

        /// <summary>
        /// A module's key may be its ID or its name, both compared without case, so a name equal to
        /// another module's ID finds whichever comes first.
        /// </summary>
        internal ACWorkflowModules(IEnumerable<IACWorkflowModule> oModules)
            : base(oModules, (o, k) => string.Equals(o.ID, k, StringComparison.OrdinalIgnoreCase) || string.Equals(o.Name, k, StringComparison.OrdinalIgnoreCase))
        {
        }

        public IACWorkflowModule this[object vntIndexKey] => Find(vntIndexKey);
    }

    public class ACWorkflowCentralSites : ACWorkflowCollection<IACWorkflowSite>, IACWorkflowCentralSites
    {
        public ACWorkflowCentralSites() : this(null)
        {
        }

        internal ACWorkflowCentralSites(IEnumerable<IACWorkflowSite> oSites) : base(oSites, SiteMatches)
        {
        }

        /// <summary>
        /// Shared with ACWorkflowSites so both collections look up a site by GUID or name without
        /// regard to case.
        /// </summary>
        internal static bool SiteMatches(IACWorkflowSite oSite, string strKey)
        {
            return string.Equals(oSite.SiteGUID, strKey, StringComparison.OrdinalIgnoreCase) || string.Equals(oSite.Name, strKey, StringComparison.OrdinalIgnoreCase);
        }

        public IACWorkflowSite this[object vntIndexKey] => Find(vntIndexKey);
    }

    public class ACWorkflowSites : ACWorkflowCollection<IACWorkflowSite>, IACWorkflowSites
    {
        public ACWorkflowSites() : this(null, null, null, null)
        {
        }

        /// <summary>
        /// The three named sites are held apart from the list and may be null when the caller has
        /// none.
        /// </summary>
        internal ACWorkflowSites(IEnumerable<IACWorkflowSite> oSites, IACWorkflowSite oCentralSite, IACWorkflowSite oBatchCreationSite, IACWorkflowSite oCurrentSite)
            : base(oSites, ACWorkflowCentralSites.SiteMatches)
        {
            CentralSite = oCentralSite;
            BatchCreationSite = oBatchCreationSite;
            CurrentSite = oCurrentSite;
        }

        public IACWorkflowSite this[object vntIndexKey] => Find(vntIndexKey);

        public IACWorkflowSite CentralSite { get; }

        public IACWorkflowSite BatchCreationSite { get; }

        public IACWorkflowSite CurrentSite { get; }

        /// <summary>
        /// Batches are rescanned where they were created.
        /// </summary>
        public IACWorkflowSite RescanSite => BatchCreationSite;
    }
}
