// Stand-in for the SharePoint client object model (Microsoft.SharePoint.Client): webs, lists, items, folders,
// files and content types. Each object knows the path by which the server finds it (see ClientContext).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Microsoft.SharePoint.Client
{
    public class Site : ClientObject
    {
        internal Site(ClientContext c) : base(c) { RootWeb = new Web(c, new XElement("Web", new XAttribute("url", c.Url), new XAttribute("root", "true"))); }
        public Web RootWeb { get; }
        internal override XElement Path() => new XElement("Site", new XAttribute("url", Context.Url));
    }

    public class Web : ClientObject
    {
        readonly XElement _path;
        internal Web(ClientContext c, XElement path) : base(c) { _path = path; Lists = new ListCollection(this); }
        public ListCollection Lists { get; }
        public string Title { get; private set; }
        public string ServerRelativeUrl { get; private set; }
        internal override XElement Path() => new XElement(_path);
        internal override void Fill(XElement e) { Title = (string)e.Attribute("Title"); ServerRelativeUrl = (string)e.Attribute("ServerRelativeUrl"); }
        public Folder GetFolderByServerRelativeUrl(string serverRelativeUrl) => new Folder(Context, new XElement("Folder", new XAttribute("url", serverRelativeUrl), Path()));
        public File GetFileByServerRelativeUrl(string serverRelativeUrl) => new File(Context, new XElement("File", new XAttribute("url", serverRelativeUrl), Path()));
    }

    public class ListCollection
    {
        readonly Web _web;
        internal ListCollection(Web web) { _web = web; }
        public List GetByTitle(string title) => new List(_web.Context, new XElement("List", new XAttribute("title", title), _web.Path()));
    }

    public class List : ClientObject
    {
        readonly XElement _path;
        internal List(ClientContext c, XElement path) : base(c)
        {
            _path = path;
            RootFolder = new Folder(c, new XElement("RootFolder", Path()));
            ContentTypes = new ContentTypeCollection(this);
        }
        public string Title { get; private set; }
        public Guid Id { get; private set; }
        public string SchemaXml { get; private set; }
        public Folder RootFolder { get; }
        public ContentTypeCollection ContentTypes { get; }
        internal override XElement Path() => new XElement(_path);
        internal override void Fill(XElement e)
        {
            Title = (string)e.Attribute("Title");
            Id = new Guid((string)e.Attribute("Id"));
            SchemaXml = (string)e.Element("SchemaXml");
            if (e.Element("Folder") != null) RootFolder.Fill(e.Element("Folder"));
        }
        public ListItemCollection GetItems(CamlQuery query) =>
            new ListItemCollection(Context, new XElement("Items", new XAttribute("folder", query.FolderServerRelativeUrl ?? ""), new XElement("ViewXml", query.ViewXml), Path()));
        public ListItem AddItem(ListItemCreationInformation info) => new ListItem(Context, this, info);
    }

    public class CamlQuery
    {
        public string ViewXml { get; set; }
        public string FolderServerRelativeUrl { get; set; }
    }

    public class ListItemCreationInformation
    {
        public FileSystemObjectType UnderlyingObjectType { get; set; }
        public string LeafName { get; set; }
        public string FolderUrl { get; set; }
    }

    public class ListItem : ClientObject
    {
        readonly Dictionary<string, object> _values = new Dictionary<string, object>();
        readonly Dictionary<string, object> _changes = new Dictionary<string, object>();
        readonly XElement _path;
        readonly List _newIn;
        readonly ListItemCreationInformation _creation;

        internal ListItem(ClientContext c, XElement path) : base(c) { _path = path; FieldValuesAsText = new FieldStringValues(c, this); }

        internal ListItem(ClientContext c, List list, ListItemCreationInformation creation) : base(c)
        {
            _newIn = list;
            _creation = creation;
            FieldValuesAsText = new FieldStringValues(c, this);
        }

        public int Id { get; private set; }
        public FieldStringValues FieldValuesAsText { get; }

        public object this[string fieldName]
        {
            get => _values.TryGetValue(fieldName, out var v) ? v : null;
            set { _values[fieldName] = value; _changes[fieldName] = value; }
        }

        internal override XElement Path()
        {
            if (_path != null) return new XElement(_path);
            if (Id > 0) return new XElement("Item", new XAttribute("id", Id), _newIn.Path());
            return new XElement("NewItem", new XAttribute("ref", Context.Ref(this)));
        }

        public void Update()
        {
            var fields = _changes.Select(c => new XElement("F", new XAttribute("name", c.Key), Text(c.Value))).ToList();
            _changes.Clear();
            if (_newIn != null && Id == 0 && _path == null)
                Context.Add(new XElement("AddItem", new XAttribute("ref", Context.Ref(this)),
                    new XAttribute("leafName", _creation.LeafName ?? ""), new XAttribute("objectType", (int)_creation.UnderlyingObjectType),
                    _newIn.Path(), fields));
            else
                Context.Add(new XElement("UpdateItem", Path(), fields));
        }

        public void DeleteObject() => Context.Add(new XElement("DeleteItem", Path()));

        static string Text(object v) =>
            v is IEnumerable<ContentTypeId> ids ? string.Join(";", ids) : Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture);

        internal override void Fill(XElement e)
        {
            Id = (int?)e.Attribute("Id") ?? Id;
            // Every value is kept as the text the server sent, so a number or a date reads back as
            // a string here, whereas the client object model gives typed values such as int or
            // DateTime.
            foreach (var f in e.Elements("F")) _values[(string)f.Attribute("name")] = f.Value;
        }
    }

    public class FieldStringValues : ClientObject
    {
        readonly ListItem _item;
        readonly Dictionary<string, string> _values = new Dictionary<string, string>();
        internal FieldStringValues(ClientContext c, ListItem item) : base(c) { _item = item; }
        public string this[string fieldName] => _values.TryGetValue(fieldName, out var v) ? v : null;
        internal override XElement Path() => new XElement("Text", _item.Path());
        internal override void Fill(XElement e) { foreach (var f in e.Elements("F")) _values[(string)f.Attribute("name")] = f.Value; }
    }

    public class ListItemCollection : ClientObject, IEnumerable<ListItem>
    {
        readonly XElement _path;
        readonly List<ListItem> _items = new List<ListItem>();
        internal ListItemCollection(ClientContext c, XElement path) : base(c) { _path = path; }
        internal override XElement Path() => new XElement(_path);
        internal override void Fill(XElement e)
        {
            _items.Clear();
            foreach (var i in e.Elements("Item"))
            {
                var item = new ListItem(Context, new XElement("Item", new XAttribute("id", (string)i.Attribute("Id")), _path.Elements().Last()));
                item.Fill(i);
                _items.Add(item);
            }
        }
        public int Count => _items.Count;
        public ListItem this[int index] => _items[index];
        public IEnumerator<ListItem> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
    }

    public class Folder : ClientObject
    {
        readonly XElement _path;
        internal Folder(ClientContext c, XElement path) : base(c) { _path = path; }
        public string ServerRelativeUrl { get; private set; }
        public IList<ContentTypeId> ContentTypeOrder { get; private set; } = new List<ContentTypeId>();
        public IList<ContentTypeId> UniqueContentTypeOrder { get; set; } = new List<ContentTypeId>();
        internal override XElement Path() => new XElement(_path);
        internal override void Fill(XElement e)
        {
            ServerRelativeUrl = (string)e.Attribute("ServerRelativeUrl");
            ContentTypeOrder = Ids(e.Element("ContentTypeOrder"));
            UniqueContentTypeOrder = Ids(e.Element("UniqueContentTypeOrder"));
        }
        static IList<ContentTypeId> Ids(XElement e) =>
            e == null ? new List<ContentTypeId>() : e.Elements("Id").Select(i => new ContentTypeId(i.Value)).ToList();
        public void Update() =>
            Context.Add(new XElement("UpdateFolder", Path(), new XElement("UniqueContentTypeOrder", UniqueContentTypeOrder.Select(i => new XElement("Id", i.StringValue)))));
    }

    public class File : ClientObject
    {
        readonly XElement _path;
        internal File(ClientContext c, XElement path) : base(c) { _path = path; ListItemAllFields = new ListItem(c, new XElement("FileItem", Path())); }
        public string Name { get; private set; }
        public string ServerRelativeUrl { get; private set; }
        public ListItem ListItemAllFields { get; }
        internal override XElement Path() => new XElement(_path);
        internal override void Fill(XElement e) { Name = (string)e.Attribute("Name"); ServerRelativeUrl = (string)e.Attribute("ServerRelativeUrl"); }

        public static FileInformation OpenBinaryDirect(ClientContext context, string serverRelativeUrl) =>
            new FileInformation(new MemoryStream(context.GetBytes(context.Host + serverRelativeUrl)));

        public static void SaveBinaryDirect(ClientContext context, string serverRelativeUrl, Stream stream, bool overwriteIfExists)
        {
            using (var m = new MemoryStream())
            {
                stream.CopyTo(m);
                context.Send("PUT", context.Host + serverRelativeUrl + (overwriteIfExists ? "" : "?overwrite=false"), m.ToArray(), "application/octet-stream");
            }
        }
    }

    public class FileInformation : IDisposable
    {
        internal FileInformation(Stream stream) { Stream = stream; }
        public Stream Stream { get; }
        public void Dispose() => Stream.Dispose();
    }

    public class ContentTypeCollection
    {
        readonly List _list;
        internal ContentTypeCollection(List list) { _list = list; }
        public ContentType GetById(string contentTypeId) => new ContentType(_list.Context, new XElement("ContentType", new XAttribute("id", contentTypeId), _list.Path()));
    }

    public class ContentType : ClientObject
    {
        readonly XElement _path;
        internal ContentType(ClientContext c, XElement path) : base(c) { _path = path; }
        public string Name { get; private set; }
        public ContentTypeId Id { get; private set; }
        public string SchemaXml { get; private set; }
        internal override XElement Path() => new XElement(_path);
        internal override void Fill(XElement e)
        {
            Name = (string)e.Attribute("Name");
            Id = new ContentTypeId((string)e.Attribute("Id"));
            SchemaXml = (string)e.Element("SchemaXml");
        }
    }

    public class ContentTypeId
    {
        public ContentTypeId(string id) { StringValue = id; }
        public string StringValue { get; }
        public override string ToString() => StringValue;
    }
}
