// Stand-in for a SharePoint server: evaluation of the CAML queries the clients send (Where with And, Or,
// Eq, Neq, IsNull, IsNotNull, BeginsWith, Contains, In) and of their folder scope.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SharePointServer
{
    public static class Caml
    {
        /// <summary>
        /// Items of the list that the query's Where accepts: those directly in the folder (the root folder when
        /// none is given), or the whole list for a recursive scope.
        /// </summary>
        public static IEnumerable<XElement> Query(XElement list, XElement query, string folder, bool recursive, int rowLimit)
        {
            var where = query?.Descendants().FirstOrDefault(e => e.Name.LocalName == "Where");
            var root = SiteModel.ListPath(list);
            var scope = string.IsNullOrEmpty(folder) ? root : string.Join("/", SiteModel.Split(folder));
            // A folder is named relative to the web; one that is no folder of the list is taken relative to its root folder.
            if (!string.IsNullOrEmpty(folder) && !scope.StartsWith(root, StringComparison.OrdinalIgnoreCase))
            {
                scope = SiteModel.Join(SiteModel.WebPath(list.Parent), scope);
                if (!SiteModel.Same(scope, root) && !SiteModel.Items(list).Any(i => SiteModel.Same(SiteModel.FileRef(i), scope)))
                    scope = SiteModel.Join(root, string.Join("/", SiteModel.Split(folder)));
            }
            return SiteModel.Items(list)
                .Where(i => recursive || SiteModel.Same((string)i.Attribute("FileDirRef"), scope))
                .Where(i => where == null || !where.Elements().Any() || Test(where.Elements().First(), SiteModel.Values(list, i)))
                .Take(rowLimit > 0 ? rowLimit : int.MaxValue);
        }

        static bool Test(XElement e, Dictionary<string, string> values)
        {
            var children = e.Elements().ToList();
            string Field() => (string)children.First(c => c.Name.LocalName == "FieldRef").Attribute("Name");
            string Value(string name) => values.TryGetValue(name, out var v) ? v : null;
            string Wanted() => children.FirstOrDefault(c => c.Name.LocalName == "Value")?.Value ?? "";
            switch (e.Name.LocalName)
            {
                case "And": return children.All(c => Test(c, values));
                case "Or": return children.Any(c => Test(c, values));
                case "Eq": return string.Equals(Value(Field()), Wanted(), StringComparison.OrdinalIgnoreCase);
                case "Neq": return !string.Equals(Value(Field()), Wanted(), StringComparison.OrdinalIgnoreCase);
                case "IsNull": return string.IsNullOrEmpty(Value(Field()));
                case "IsNotNull": return !string.IsNullOrEmpty(Value(Field()));
                case "BeginsWith": return (Value(Field()) ?? "").StartsWith(Wanted(), StringComparison.OrdinalIgnoreCase);
                case "Contains": return (Value(Field()) ?? "").IndexOf(Wanted(), StringComparison.OrdinalIgnoreCase) >= 0;
                case "In":
                    var list = children.First(c => c.Name.LocalName == "Values").Elements().Select(v => v.Value);
                    return list.Contains(Value(Field()) ?? "", StringComparer.OrdinalIgnoreCase);
                default: throw new NotSupportedException("CAML " + e.Name.LocalName);
            }
        }
    }
}
