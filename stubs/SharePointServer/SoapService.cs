// Stand-in for a SharePoint server: the SOAP web services the connector's clients call
// (_vti_bin/Webs.asmx, Lists.asmx, TaxonomyClientService.asmx), answered from the site model.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace SharePointServer
{
    public class SoapFault : Exception
    {
        public SoapFault(string message, string code) : base(message) { Code = code; }
        public string Code { get; }
    }

    public class SoapService
    {
        static readonly XNamespace Sp = SiteModel.Sp;
        static readonly XNamespace Tax = "http://schemas.microsoft.com/sharepoint/taxonomy/soap/";
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        static readonly XNamespace Rs = "urn:schemas-microsoft-com:rowset";
        static readonly XNamespace Z = "#RowsetSchema";
        const string ListNotFound = "0x82000006";
        const string WebNotFound = "0x82000001";

        readonly SiteModel _model;
        readonly string _host;
        readonly XElement _web;

        public SoapService(SiteModel model, string host, XElement web) { _model = model; _host = host; _web = web; }

        /// <summary>Answers one SOAP request: the envelope of the operation's response, or of a fault (with the status 500).</summary>
        public string Handle(string request, out int status)
        {
            var body = XElement.Parse(request).Element(Soap + "Body").Elements().First();
            var args = body.Elements().ToDictionary(e => e.Name.LocalName, e => e);
            XElement response;
            status = 200;
            try
            {
                lock (_model.Lock) response = Call(body.Name, args);
            }
            catch (SoapFault f)
            {
                status = 500;
                response = new XElement(Soap + "Fault", new XElement("faultcode", "soap:Server"),
                    new XElement("faultstring", "Exception of type 'Microsoft.SharePoint.SoapServer.SoapServerException' was thrown."),
                    new XElement("detail", new XElement(Sp + "errorstring", f.Message), new XElement(Sp + "errorcode", f.Code)));
            }
            return new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap), new XElement(Soap + "Body", response))
                .ToString(SaveOptions.DisableFormatting);
        }

        XElement Call(XName op, Dictionary<string, XElement> args)
        {
            string S(string n) => args.TryGetValue(n, out var e) ? e.Value : null;
            XElement X(string n) => args.TryGetValue(n, out var e) ? e.Elements().FirstOrDefault() : null;
            object result;
            switch (op.LocalName)
            {
                case "GetWeb": result = GetWeb(S("webUrl")); break;
                case "GetWebCollection": result = new XElement(Sp + "Webs", _web.Elements(Sp + "Web").Select(WebElement)); break;
                case "GetContentTypes": result = new XElement(Sp + "ContentTypes", SiteTypes().Select(Summary)); break;
                case "GetContentType": result = Full(SiteTypes().FirstOrDefault(c => (string)c.Attribute("ID") == S("contentTypeId"))); break;
                case "GetColumns": result = new XElement(Sp + "Fields", _web.AncestorsAndSelf(Sp + "Web").SelectMany(w => w.Elements(Sp + "Fields").Elements())); break;
                case "GetList": result = ListElement(List(S("listName")), true); break;
                case "GetListCollection": result = new XElement(Sp + "Lists", SiteModel.Lists(_web).Select(l => ListElement(l, false))); break;
                case "GetListContentTypes":
                    result = new XElement(Sp + "ContentTypes", List(S("listName")).Element(Sp + "ContentTypes").Elements().Select(Summary)); break;
                case "GetListContentType": result = Full(SiteModel.FindContentType(List(S("listName")), S("contentTypeId"))); break;
                case "GetListItems": result = GetListItems(List(S("listName")), X("query"), X("queryOptions"), S("rowLimit")); break;
                case "UpdateListItems": result = UpdateListItems(List(S("listName")), X("updates")); break;
                case "GetTermsByLabel":
                    result = Taxonomy.GetTermsByLabel(_model.TermStore, S("label"), S("matchOption"), int.Parse(S("resultCollectionSize")), S("addIfNotFound") == "true"); break;
                case "GetTermSets": result = Taxonomy.GetTermSets(_model.TermStore, XElement.Parse(S("termSetIds"))); break;
                case "AddTerms": result = Taxonomy.AddTerms(_model.TermStore, S("termSetId"), XElement.Parse(S("newTerms"))); break;
                case "GetKeywordTermsByGuids": result = Taxonomy.GetTermsByIds(_model.TermStore, XElement.Parse(S("termIds"))); break;
                // Only the operations above are answered, and any other gives this fault;
                // SharePoint's Lists.asmx also serves operations such as AddList and DeleteList.
                default: throw new SoapFault("Operation " + op.LocalName + " is not served.", "0x80004001");
            }
            var ns = op.Namespace;
            return new XElement(ns + (op.LocalName + "Response"), new XElement(ns + (op.LocalName + "Result"),
                result is XElement x && ns == Tax ? (object)x.ToString(SaveOptions.DisableFormatting) : result));
        }

        string Url(XElement web) => _host + "/" + SiteModel.WebPath(web);

        XElement WebElement(XElement web) => new XElement(Sp + "Web", new XAttribute("Title", (string)web.Attribute("Title")), new XAttribute("Url", Url(web)));

        XElement GetWeb(string webUrl)
        {
            if (string.IsNullOrEmpty(webUrl) || webUrl == ".") return WebElement(_web);
            var web = _model.FindWeb(new Uri(webUrl).AbsolutePath, out var exact);
            if (!exact) throw new SoapFault("The web does not exist.", WebNotFound);
            return WebElement(web);
        }

        IEnumerable<XElement> SiteTypes() => _web.AncestorsAndSelf(Sp + "Web").SelectMany(w => w.Elements(Sp + "ContentTypes").Elements());

        static XElement Summary(XElement ct) => new XElement(Sp + "ContentType", ct.Attributes());

        static XElement Full(XElement ct)
        {
            if (ct == null) throw new SoapFault("Value does not fall within the expected range.", "0x80070057");
            return new XElement(ct);
        }

        XElement List(string name) => SiteModel.FindList(_web, name)
            ?? throw new SoapFault("List does not exist. The page you selected contains a list that does not exist.", ListNotFound);

        static XElement ListElement(XElement list, bool fields)
        {
            var e = new XElement(Sp + "List", list.Attributes().Where(a => a.Name.LocalName != "RootFolder"),
                new XAttribute("RootFolder", "/" + SiteModel.ListPath(list)));
            foreach (var name in new[] { "BaseType", "Hidden", "RequireCheckout" })
                if (e.Attribute(name) == null) e.Add(new XAttribute(name, name == "BaseType" ? "0" : "False"));
            if (fields) e.Add(new XElement(list.Element(Sp + "Fields") ?? new XElement(Sp + "Fields")));
            return e;
        }

        static readonly HashSet<string> IdValues = new HashSet<string> { "FileLeafRef", "FileRef", "FileDirRef", "FSObjType", "UniqueId" };

        static XElement Row(XElement list, XElement item)
        {
            var values = SiteModel.Values(list, item);
            var id = values["ID"];
            return new XElement(Z + "row", values.Where(v => v.Key != "Content")
                .Select(v => new XAttribute("ows_" + v.Key, IdValues.Contains(v.Key) ? id + ";#" + v.Value : v.Value)));
        }

        /// <summary>
        /// The view name and view fields are ignored, and each row carries all of the item's
        /// values; SharePoint returns only the fields of the view or of viewFields.
        /// </summary>
        XElement GetListItems(XElement list, XElement query, XElement options, string rowLimit)
        {
            var folder = options?.Element("Folder")?.Value ?? options?.Elements().FirstOrDefault(e => e.Name.LocalName == "Folder")?.Value;
            var scope = (string)options?.Descendants().FirstOrDefault(e => e.Name.LocalName == "ViewAttributes")?.Attribute("Scope");
            var limit = int.TryParse(rowLimit, out var n) ? n : 0;
            var rows = Caml.Query(list, query, folder, scope != null && scope.StartsWith("Recursive"), limit).Select(i => Row(list, i)).ToList();
            return new XElement(Sp + "listitems", new XAttribute(XNamespace.Xmlns + "rs", Rs), new XAttribute(XNamespace.Xmlns + "z", Z),
                new XElement(Rs + "data", new XAttribute(XNamespace.Xmlns + "rs", Rs), new XAttribute(XNamespace.Xmlns + "z", Z),
                    new XAttribute("ItemCount", rows.Count), rows));
        }

        /// <summary>
        /// Carries out a batch of New, Update and Delete methods on the list's items. New folders (FSObjType 1)
        /// are made at BaseName under the list's root folder; an item at that path already gives 0x8107090D,
        /// a missing parent folder 0x80070003, a field the list lacks 0x80070057.
        /// </summary>
        XElement UpdateListItems(XElement list, XElement batch)
        {
            var results = new XElement(Sp + "Results");
            foreach (var method in batch.Elements().Where(e => e.Name.LocalName == "Method"))
            {
                var cmd = (string)method.Attribute("Cmd");
                var result = new XElement(Sp + "Result", new XAttribute("ID", (string)method.Attribute("ID") + "," + cmd));
                try
                {
                    var fields = method.Elements().Where(e => e.Name.LocalName == "Field")
                        .Select(f => new KeyValuePair<string, string>((string)f.Attribute("Name") + ((string)f.Attribute("Property") is string p ? "_" + p : ""), f.Value)).ToList();
                    // Any Cmd other than New or Delete, Moderate included, finds the item by its
                    // ID and sets its fields as an Update does; SharePoint uses Moderate to change
                    // an item's moderation status.
                    var item = cmd == "New" ? NewItem(list, fields) : ExistingItem(list, fields);
                    if (cmd == "Delete") item.Remove();
                    else SetFields(list, item, fields);
                    result.Add(new XElement(Sp + "ErrorCode", "0x00000000"));
                    if (cmd != "Delete") result.Add(Row(list, item));
                }
                catch (SoapFault f)
                {
                    result.Add(new XElement(Sp + "ErrorCode", f.Code), new XElement(Sp + "ErrorText", f.Message));
                    results.Add(result);
                    if ((string)batch.Attribute("OnError") != "Continue") break;
                    continue;
                }
                results.Add(result);
            }
            return results;
        }

        static readonly HashSet<string> BatchFields = new HashSet<string> { "ID", "FSObjType", "BaseName", "ContentType", "MetaInfo_docset_LastRefresh" };

        static XElement ExistingItem(XElement list, List<KeyValuePair<string, string>> fields)
        {
            var id = fields.First(f => f.Key == "ID").Value;
            return SiteModel.Items(list).FirstOrDefault(i => (string)i.Attribute("ID") == id) ?? throw new SoapFault("Item does not exist.", "0x81020016");
        }

        static XElement NewItem(XElement list, List<KeyValuePair<string, string>> fields)
        {
            string Get(string k) => fields.FirstOrDefault(f => f.Key == k).Value;
            var path = SiteModel.Split(Get("BaseName"));
            if (path.Length == 0) throw new SoapFault("The file or folder name is not valid.", "0x81020073");
            var dir = SiteModel.Join(SiteModel.ListPath(list), string.Join("/", path.Take(path.Length - 1)));
            var fileRef = SiteModel.Join(dir, path.Last());
            if (SiteModel.Items(list).Any(i => SiteModel.Same(SiteModel.FileRef(i), fileRef)))
                throw new SoapFault("A list, survey, discussion board, or document library with the specified title already exists.", "0x8107090d");
            if (!SiteModel.Same(dir, SiteModel.ListPath(list)) && !SiteModel.Items(list).Any(i => (string)i.Attribute("FSObjType") == "1" && SiteModel.Same(SiteModel.FileRef(i), dir)))
                throw new SoapFault("The system cannot find the path specified.", "0x80070003");
            var typeName = Get("ContentType");
            var type = list.Element(Sp + "ContentTypes").Elements().FirstOrDefault(c => (string)c.Attribute("Name") == typeName)
                ?? SiteModel.FindContentType(list, Get("FSObjType") == "1" ? "0x0120" : "0x0101");
            var item = SiteModel.NewItem(list);
            item.Add(new XAttribute("FSObjType", Get("FSObjType") ?? "0"), new XAttribute("FileLeafRef", path.Last()), new XAttribute("FileDirRef", dir),
                new XAttribute("ContentTypeId", (string)type?.Attribute("ID") ?? "0x0120"), new XAttribute("Title", path.Last()));
            return item;
        }

        static void SetFields(XElement list, XElement item, List<KeyValuePair<string, string>> fields)
        {
            var unknown = fields.FirstOrDefault(f => !BatchFields.Contains(f.Key) && SiteModel.FindField(list, f.Key) == null);
            if (unknown.Key != null) throw new SoapFault("Invalid field name: " + unknown.Key, "0x80070057");
            // Only the fields sent are written; SharePoint also stamps Modified and Editor on each
            // item it creates or updates, which this stub does not.
            foreach (var f in fields.Where(f => !BatchFields.Contains(f.Key) || f.Key.StartsWith("MetaInfo")))
                item.SetAttributeValue((string)SiteModel.FindField(list, f.Key)?.Attribute("Name") ?? f.Key, f.Value);
        }
    }
}
