// Stand-in for a SharePoint server: the client object model's endpoint (_vti_bin/client.svc/ProcessQuery) as
// the client stand-in (stubs/SharePointClient) calls it. A request lists Load, AddItem, UpdateItem,
// DeleteItem and UpdateFolder actions on objects named by paths; they run in order and the loaded objects
// come back, or an Error (code, type, message) at the first action that fails.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SharePointServer
{
    public class ClientService
    {
        static readonly XNamespace Sp = SiteModel.Sp;
        const int AlreadyExists = unchecked((int)0x8107090D);
        const int NotFound = unchecked((int)0x80070002);
        const int PathNotFound = unchecked((int)0x80070003);

        class ServerError : Exception
        {
            public ServerError(string message, int code) : base(message) { Code = code; }
            public int Code { get; }
        }

        readonly SiteModel _model;
        readonly Dictionary<string, (XElement List, XElement Item)> _new = new Dictionary<string, (XElement, XElement)>();

        public ClientService(SiteModel model) { _model = model; }

        public string Handle(string request)
        {
            var response = new XElement("Response");
            lock (_model.Lock)
            {
                foreach (var action in XElement.Parse(request).Elements())
                {
                    try
                    {
                        var result = Run(action);
                        if (result != null) response.Add(new XElement("Result", new XAttribute("ref", (string)action.Attribute("ref")), result));
                    }
                    catch (ServerError e)
                    {
                        // Every error is reported here with the type SPException, while SharePoint
                        // gives the name of the exception that actually occurred, which differs
                        // from one error to another.
                        response.Add(new XElement("Error", new XAttribute("code", e.Code), new XAttribute("type", "Microsoft.SharePoint.SPException"), e.Message));
                        break;
                    }
                }
            }
            // The answer is XML in this stub's own form, whereas SharePoint's ProcessQuery answers
            // in JSON.
            return response.ToString(SaveOptions.DisableFormatting);
        }

        XElement Run(XElement action)
        {
            var target = action.Elements().FirstOrDefault(e => e.Name.LocalName != "F");
            switch (action.Name.LocalName)
            {
                case "Load": return Load(target);
                case "AddItem":
                    {
                        var list = List(target);
                        var leaf = (string)action.Attribute("leafName");
                        var fileRef = SiteModel.Join(SiteModel.ListPath(list), leaf);
                        if (SiteModel.Items(list).Any(i => SiteModel.Same(SiteModel.FileRef(i), fileRef)))
                            throw new ServerError("A file or folder with the name " + fileRef + " already exists.", AlreadyExists);
                        var parts = SiteModel.Split(fileRef);
                        var dir = string.Join("/", parts.Take(parts.Length - 1));
                        if (!SiteModel.Same(dir, SiteModel.ListPath(list)) && !SiteModel.Items(list).Any(i => (string)i.Attribute("FSObjType") == "1" && SiteModel.Same(SiteModel.FileRef(i), dir)))
                            throw new ServerError("The system cannot find the path specified.", PathNotFound);
                        var item = SiteModel.NewItem(list);
                        item.Add(new XAttribute("FSObjType", (string)action.Attribute("objectType") == "1" ? "1" : "0"), new XAttribute("FileLeafRef", parts.Last()),
                            new XAttribute("FileDirRef", dir));
                        SetFields(list, item, action);
                        _new[(string)action.Attribute("ref")] = (list, item);
                        return ItemElement(list, item);
                    }
                case "UpdateItem":
                    {
                        var (list, item) = Item(target);
                        SetFields(list, item, action);
                        return null;
                    }
                case "DeleteItem":
                    {
                        var (list, item) = Item(target);
                        var path = SiteModel.FileRef(item);
                        SiteModel.Items(list).Where(i => SiteModel.Same(SiteModel.FileRef(i), path)
                            || ((string)i.Attribute("FileDirRef") ?? "").StartsWith(path + "/", StringComparison.OrdinalIgnoreCase)).ToList().ForEach(i => i.Remove());
                        return null;
                    }
                case "UpdateFolder":
                    {
                        var folder = Folder(target);
                        folder.SetAttributeValue("UniqueContentTypeOrder", string.Join(";", action.Element("UniqueContentTypeOrder").Elements("Id").Select(i => i.Value)));
                        return null;
                    }
                default: throw new ServerError("Unknown action " + action.Name.LocalName, -1);
            }
        }

        static void SetFields(XElement list, XElement item, XElement action)
        {
            foreach (var f in action.Elements("F"))
            {
                var name = (string)f.Attribute("name");
                var field = SiteModel.FindField(list, name);
                if (field == null && name != "ContentTypeId")
                    throw new ServerError("Column '" + name + "' does not exist. It may have been deleted by another user.", unchecked((int)0x80070057));
                // Values are stored as sent, with no check against the column's type, whereas
                // SharePoint rejects, for example, text that is not a number in a Number column.
                item.SetAttributeValue((string)field?.Attribute("Name") ?? name, f.Value);
            }
        }

        XElement Web(XElement path)
        {
            if ((string)path.Attribute("root") == "true") return _model.RootWeb;
            var web = _model.FindWeb(new Uri((string)path.Attribute("url")).AbsolutePath, out var exact);
            if (!exact) throw new ServerError("The web does not exist.", NotFound);
            return web;
        }

        XElement List(XElement path)
        {
            if (path.Name.LocalName != "List") throw new ServerError("Not a list: " + path.Name.LocalName, -1);
            var title = (string)path.Attribute("title");
            return SiteModel.FindList(Web(path.Element("Web")), title)
                ?? throw new ServerError("List '" + title + "' does not exist at site with URL '" + (string)path.Element("Web").Attribute("url") + "'.", NotFound);
        }

        (XElement List, XElement Item) Item(XElement path)
        {
            switch (path.Name.LocalName)
            {
                case "NewItem": return _new[(string)path.Attribute("ref")];
                case "Item":
                    {
                        var list = List(path.Element("List"));
                        var item = SiteModel.Items(list).FirstOrDefault(i => (string)i.Attribute("ID") == (string)path.Attribute("id"))
                            ?? throw new ServerError("Item does not exist. It may have been deleted by another user.", NotFound);
                        return (list, item);
                    }
                case "FileItem":
                    {
                        var url = (string)path.Element("File").Attribute("url");
                        var item = _model.FindItem(url, out var list) ?? throw new ServerError("File Not Found: " + url, NotFound);
                        return (list, item);
                    }
                default: throw new ServerError("Not an item: " + path.Name.LocalName, -1);
            }
        }

        /// <summary>A folder: a list's root folder (the list element) or a folder item.</summary>
        XElement Folder(XElement path)
        {
            if (path.Name.LocalName == "RootFolder") return List(path.Element("List"));
            var url = (string)path.Attribute("url");
            var list = _model.ListOfPath(url + "/x");
            if (list != null && SiteModel.Same(SiteModel.ListPath(list), string.Join("/", SiteModel.Split(url)))) return list;
            return _model.FindItem(url, out _) ?? throw new ServerError("File Not Found: " + url, NotFound);
        }

        static XElement FolderElement(XElement folder)
        {
            var isList = folder.Name == Sp + "List";
            var url = "/" + (isList ? SiteModel.ListPath(folder) : SiteModel.FileRef(folder));
            var order = isList ? folder.Element(Sp + "ContentTypes").Elements().Select(c => (string)c.Attribute("ID"))
                : ((string)folder.Attribute("UniqueContentTypeOrder") ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            var unique = isList ? Enumerable.Empty<string>() : order;
            return new XElement("Folder", new XAttribute("ServerRelativeUrl", url),
                new XElement("ContentTypeOrder", order.Select(i => new XElement("Id", i))),
                new XElement("UniqueContentTypeOrder", unique.Select(i => new XElement("Id", i))));
        }

        static XElement ItemElement(XElement list, XElement item)
        {
            var values = SiteModel.Values(list, item);
            values["FileRef"] = "/" + values["FileRef"];
            return new XElement("Item", new XAttribute("Id", values["ID"]),
                values.Where(v => v.Key != "Content").Select(v => new XElement("F", new XAttribute("name", v.Key), v.Value)));
        }

        /// <summary>The schema of a model element as the client sees it: the same XML without the SOAP namespace.</summary>
        static string Schema(XElement e)
        {
            var copy = new XElement(e);
            foreach (var x in copy.DescendantsAndSelf())
            {
                if (x.Name.Namespace == Sp) x.Name = x.Name.LocalName;
                x.Attributes().Where(a => a.IsNamespaceDeclaration && a.Value == Sp.NamespaceName).ToList().ForEach(a => a.Remove());
            }
            return copy.ToString(SaveOptions.DisableFormatting);
        }

        XElement Load(XElement path)
        {
            switch (path.Name.LocalName)
            {
                case "Web":
                    var web = Web(path);
                    return new XElement("Web", new XAttribute("Title", (string)web.Attribute("Title")), new XAttribute("ServerRelativeUrl", "/" + SiteModel.WebPath(web)));
                case "List":
                    var list = List(path);
                    var schema = new XElement(list);
                    schema.Element(Sp + "Items")?.Remove();
                    return new XElement("List", new XAttribute("Title", (string)list.Attribute("Title")), new XAttribute("Id", new Guid((string)list.Attribute("ID")).ToString()),
                        new XElement("SchemaXml", Schema(schema)), FolderElement(list));
                case "RootFolder":
                case "Folder":
                    return FolderElement(Folder(path));
                case "ContentType":
                    var id = (string)path.Attribute("id");
                    var type = SiteModel.FindContentType(List(path.Element("List")), id)
                        ?? throw new ServerError("Invalid content type id " + id, unchecked((int)0x80070057));
                    return new XElement("ContentType", new XAttribute("Name", (string)type.Attribute("Name")), new XAttribute("Id", (string)type.Attribute("ID")),
                        new XElement("SchemaXml", Schema(type)));
                case "Items":
                    var itemsList = List(path.Element("List"));
                    var view = XElement.Parse("<V>" + (string)path.Element("ViewXml") + "</V>");
                    // Both Recursive and RecursiveAll take every item of the whole list, folders
                    // included, and ignore the folder; in SharePoint, Recursive gives only files
                    // and RecursiveAll gives files and folders, both below the folder of the
                    // query.
                    var recursive = ((string)view.Descendants("View").FirstOrDefault()?.Attribute("Scope") ?? "").StartsWith("Recursive");
                    var folder = (string)path.Attribute("folder");
                    var rowLimit = (int?)view.Descendants("RowLimit").FirstOrDefault() ?? 0;
                    return new XElement("Items", Caml.Query(itemsList, view.Descendants("Query").FirstOrDefault(), folder, recursive, rowLimit).Select(i => ItemElement(itemsList, i)));
                case "Item":
                case "NewItem":
                case "FileItem":
                    var (l, item) = Item(path);
                    return ItemElement(l, item);
                case "Text":
                    var (tl, ti) = Item(path.Elements().First());
                    return new XElement("Text", ItemElement(tl, ti).Elements());
                case "File":
                    var url = (string)path.Attribute("url");
                    if (_model.ReadFile(url) == null) throw new ServerError("File Not Found: " + url, NotFound);
                    return new XElement("File", new XAttribute("Name", SiteModel.Split(url).Last()), new XAttribute("ServerRelativeUrl", url));
                default: throw new ServerError("Cannot load " + path.Name.LocalName, -1);
            }
        }
    }
}
