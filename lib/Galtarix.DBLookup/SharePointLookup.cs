using System;
using System.Xml.Linq;

namespace Galtarix.DBLookup
{
    /// <summary>Lookups in a SharePoint list (database type SharePoint): the site is the settings' Connection.</summary>
    internal static class SharePointLookup
    {
        internal static string Lookup(XElement oSettings, string strValue)
        {
            throw new NotSupportedException("SharePoint lookups are not available.");
        }
    }
}
