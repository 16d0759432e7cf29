// Stand-in for a SharePoint server: the site model it serves, loaded from an XML file (SiteModel.xml):
// webs, lists and libraries with their fields, content types and items (folders, document sets, files),
// site columns and content types, loose files (templates) and a term store. Kept in memory while it runs.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SharePointServer
{
    public class SiteModel
    {
        public static readonly XNamespace Sp = "http://schemas.microsoft.com/sharepoint/soap/";
        public readonly XElement Root;
        public readonly object Lock = new object();

        public SiteModel(XElement root) { Root = root; }

        public static SiteModel Load(string file) => new SiteModel(XElement.Load(file));

        public XElement RootWeb => Root.Element(Sp + "Web");
        public XElement TermStore => Root.Element(Sp + "TermStore");

        /// <summary>Server relative path of a web, without leading or trailing slash ("" for the root web).</summary>
        public static string WebPath(XElement web)
        {
            var parts = web.AncestorsAndSelf(Sp + "Web").Reverse().Select(w => (string)w.Attribute("Url")).Where(u => !string.IsNullOrEmpty(u));
            return string.Join("/", parts);
        }

        /// <summary>The deepest web whose path begins the server relative path.</summary>
        public XElement FindWeb(string path, out bool exact)
        {
            var segments = Split(path);
            var web = RootWeb;
            int used = 0;
            while (used < segments.Length)
            {
                var sub = web.Elements(Sp + "Web").FirstOrDefault(w => Same((string)w.Attribute("Url"), segments[used]));
                if (sub == null) break;
                web = sub;
                used++;
            }
            exact = used == segments.Length;
            return web;
        }

        public static string[] Split(string path) => (path ?? "").Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries).Select(Uri.UnescapeDataString).ToArray();

        public static bool Same(string a, string b) => string.Equals(a?.Trim('/'), b?.Trim('/'), StringComparison.OrdinalIgnoreCase);

        public static IEnumerable<XElement> Lists(XElement web) => web.Elements(Sp + "List");

        /// <summary>A list of the web by title, id or root folder name.</summary>
        public static XElement FindList(XElement web, string name)
        {
            name = (name ?? "").Trim();
            return Lists(web).FirstOrDefault(l => Same((string)l.Attribute("Title"), name) || Same(Id(l), name) || Same((string)l.Attribute("RootFolder"), name)
                || Same(Id(l), "{" + name + "}"));
        }

        static string Id(XElement e) => (string)e.Attribute("ID");

        /// <summary>Server relative path of a list's root folder, without leading slash.</summary>
        public static string ListPath(XElement list) => Join(WebPath(list.Parent), (string)list.Attribute("RootFolder"));

        public static string Join(string a, string b) => string.IsNullOrEmpty(a) ? b : string.IsNullOrEmpty(b) ? a : a + "/" + b;

        public static IEnumerable<XElement> Items(XElement list) => list.Element(Sp + "Items")?.Elements(Sp + "Item") ?? Enumerable.Empty<XElement>();

        public static string FileRef(XElement item) => Join((string)item.Attribute("FileDirRef"), (string)item.Attribute("FileLeafRef"));

        /// <summary>A list's field of the name (internal, static or display name).</summary>
        public static XElement FindField(XElement list, string name) =>
            list.Element(Sp + "Fields")?.Elements(Sp + "Field").FirstOrDefault(f => (string)f.Attribute("Name") == name || (string)f.Attribute("StaticName") == name
                || (string)f.Attribute("DisplayName") == name);

        public static XElement NewItem(XElement list)
        {
            var items = list.Element(Sp + "Items");
            if (items == null) list.Add(items = new XElement(Sp + "Items"));
            var id = Items(list).Select(i => (int)i.Attribute("ID")).DefaultIfEmpty(0).Max() + 1;
            var item = new XElement(Sp + "Item", new XAttribute("ID", id), new XAttribute("UniqueId", Guid.NewGuid().ToString("B")),
                new XAttribute("Created", DateTime.UtcNow.ToString("s") + "Z"));
            items.Add(item);
            return item;
        }

        /// <summary>The item (file or folder) at the server relative path, and its list.</summary>
        public XElement FindItem(string serverRelativeUrl, out XElement list)
        {
            var path = string.Join("/", Split(serverRelativeUrl));
            foreach (var l in Root.Descendants(Sp + "List"))
            {
                var item = Items(l).FirstOrDefault(i => Same(FileRef(i), path));
                if (item != null) { list = l; return item; }
            }
            list = null;
            return null;
        }

        /// <summary>The list whose root folder holds the server relative path.</summary>
        public XElement ListOfPath(string serverRelativeUrl)
        {
            var path = string.Join("/", Split(serverRelativeUrl));
            return Root.Descendants(Sp + "List").Where(l => path.StartsWith(ListPath(l) + "/", StringComparison.OrdinalIgnoreCase))
                .OrderByDescending(l => ListPath(l).Length).FirstOrDefault();
        }

        /// <summary>The list's content type of the id, or the list's copy of the site content type of that id.</summary>
        public static XElement FindContentType(XElement scope, string id)
        {
            var types = scope.Element(Sp + "ContentTypes")?.Elements(Sp + "ContentType") ?? Enumerable.Empty<XElement>();
            return types.FirstOrDefault(c => string.Equals((string)c.Attribute("ID"), id, StringComparison.OrdinalIgnoreCase))
                ?? types.FirstOrDefault(c => ((string)c.Attribute("ID")).StartsWith(id + "00", StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>Contents of a loose file of a web (a template) or a file item.</summary>
        public byte[] ReadFile(string serverRelativeUrl)
        {
            var item = FindItem(serverRelativeUrl, out _);
            var content = item?.Element(Sp + "Content") ?? Root.Descendants(Sp + "File").FirstOrDefault(f =>
                Same(Join(WebPath(f.Parent.Parent), (string)f.Attribute("Url")), string.Join("/", Split(serverRelativeUrl))));
            if (content == null) return null;
            return (string)content.Attribute("Encoding") == "base64" ? Convert.FromBase64String(content.Value) : System.Text.Encoding.UTF8.GetBytes(content.Value);
        }

        /// <summary>
        /// Values of an item as SharePoint names them: its attributes, FileRef, the content type name and,
        /// for a document set, its HTML file type.
        /// </summary>
        public static Dictionary<string, string> Values(XElement list, XElement item)
        {
            var values = item.Attributes().ToDictionary(a => a.Name.LocalName, a => a.Value);
            values["FileRef"] = FileRef(item);
            values["FileDirRef"] = (string)item.Attribute("FileDirRef") ?? "";
            values["FSObjType"] = (string)item.Attribute("FSObjType") ?? "0";
            if (values["FSObjType"] == "0") values["DocIcon"] = System.IO.Path.GetExtension(values["FileLeafRef"]).TrimStart('.');
            var ct = (string)item.Attribute("ContentTypeId");
            if (ct != null)
            {
                values["ContentType"] = (string)FindContentType(list, ct)?.Attribute("Name") ?? "";
                if (ct.StartsWith("0x0120D520", StringComparison.OrdinalIgnoreCase)) values["HTML_x0020_File_x0020_Type"] = "SharePoint.DocumentSet";
            }
            return values;
        }
    }
}
