// Stand-in for a SharePoint server: its term store (managed metadata) as the taxonomy web service shows it.
// A term is answered as <T a9="id"><LS><TL a32="label" a31="true"/></LS><TMS><TM a24="term set id"
// a12="term set name" a40="path" a25="parent id" [a69="true" in the keywords set]/></TMS></T>.
using System;
using System.Linq;
using System.Xml.Linq;

namespace SharePointServer
{
    public static class Taxonomy
    {
        static readonly XNamespace Sp = SiteModel.Sp;

        static XElement TermElement(XElement term)
        {
            var set = term.Ancestors(Sp + "TermSet").First();
            var parent = term.Parent.Name == Sp + "Term" ? (string)term.Parent.Attribute("ID") : "";
            var path = string.Join(":", term.AncestorsAndSelf(Sp + "Term").Reverse().Select(t => (string)t.Attribute("Name")));
            var tm = new XElement("TM", new XAttribute("a24", (string)set.Attribute("ID")), new XAttribute("a12", (string)set.Attribute("Name")),
                new XAttribute("a40", path), new XAttribute("a25", parent));
            if ((string)set.Attribute("Keywords") == "true") tm.Add(new XAttribute("a69", "true"));
            return new XElement("T", new XAttribute("a9", (string)term.Attribute("ID")),
                new XElement("LS", new XElement("TL", new XAttribute("a32", (string)term.Attribute("Name")), new XAttribute("a31", "true"))),
                new XElement("TMS", tm));
        }

        public static XElement GetTermsByLabel(XElement store, string label, string matchOption, int size, bool addIfNotFound)
        {
            bool Match(XElement t) => matchOption == "StartsWith"
                ? ((string)t.Attribute("Name")).StartsWith(label, StringComparison.OrdinalIgnoreCase)
                : string.Equals((string)t.Attribute("Name"), label, StringComparison.OrdinalIgnoreCase);
            var terms = store.Descendants(Sp + "Term").Where(Match).Take(size > 0 ? size : int.MaxValue).ToList();
            var keywords = store.Elements(Sp + "TermSet").FirstOrDefault(s => (string)s.Attribute("Keywords") == "true");
            if (terms.Count == 0 && addIfNotFound && keywords != null)
            {
                var term = new XElement(Sp + "Term", new XAttribute("ID", Guid.NewGuid().ToString()), new XAttribute("Name", label));
                keywords.Add(term);
                terms.Add(term);
            }
            return new XElement("TermStore", terms.Select(TermElement));
        }

        public static XElement GetTermSets(XElement store, XElement termSetIds)
        {
            var ids = termSetIds.Elements().Select(e => e.Value.Trim());
            var sets = store.Elements(Sp + "TermSet").Where(s => ids.Contains((string)s.Attribute("ID"), StringComparer.OrdinalIgnoreCase));
            return new XElement("Container", new XElement("TermStore", sets.SelectMany(s =>
                new[] { new XElement("TS", new XAttribute("a9", (string)s.Attribute("ID")), new XAttribute("a12", (string)s.Attribute("Name")),
                    new XAttribute("a16", (string)s.Attribute("Open") ?? "false")) }
                .Concat(s.Descendants(Sp + "Term").Select(TermElement)))));
        }

        public static XElement AddTerms(XElement store, string termSetId, XElement newTerms)
        {
            var set = store.Elements(Sp + "TermSet").First(s => string.Equals((string)s.Attribute("ID"), termSetId, StringComparison.OrdinalIgnoreCase));
            var added = new XElement("TermStore");
            foreach (var n in newTerms.Elements("newTerm"))
            {
                var parentId = (string)n.Attribute("parentTermId");
                var parent = set.Descendants(Sp + "Term").FirstOrDefault(t => string.Equals((string)t.Attribute("ID"), parentId, StringComparison.OrdinalIgnoreCase)) ?? set;
                // Each new term gets a fresh id with no check of its label against its siblings,
                // whereas a SharePoint term store refuses a second term with the same label under
                // one parent.
                var term = new XElement(Sp + "Term", new XAttribute("ID", Guid.NewGuid().ToString()), new XAttribute("Name", (string)n.Attribute("label")));
                parent.Add(term);
                added.Add(TermElement(term));
            }
            return added;
        }

        public static XElement GetTermsByIds(XElement store, XElement termIds)
        {
            var ids = termIds.Elements().Select(e => e.Value.Trim()).ToList();
            return new XElement("TermStore", store.Descendants(Sp + "Term").Where(t => ids.Contains((string)t.Attribute("ID"), StringComparer.OrdinalIgnoreCase)).Select(TermElement));
        }
    }
}
