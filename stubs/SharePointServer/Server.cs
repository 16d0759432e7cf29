// Stand-in for a SharePoint server on 127.0.0.1: routes each HTTP request to the SOAP web services, the client
// object model's endpoint or the files (GET a file, PUT one into a library) of the site model. A web marked
// Claims="true" (and its sub-webs) answers only requests that bring the FedAuth cookie of the sign-in at
// /_trust/ (a browser's GET of the site is sent there and back); any other request gets 401.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml.Linq;

namespace SharePointServer
{
    public class Server : IDisposable
    {
        readonly HttpListener _listener = new HttpListener();
        readonly SiteModel _model;
        readonly string _token = Guid.NewGuid().ToString("N");

        public Server(SiteModel model, int port)
        {
            _model = model;
            Url = "http://127.0.0.1:" + port;
            _listener.Prefixes.Add(Url + "/");
            _listener.Start();
            new Thread(Listen) { IsBackground = true }.Start();
        }

        public string Url { get; }

        void Listen()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try { context = _listener.GetContext(); } catch { return; }
                ThreadPool.QueueUserWorkItem(_ => Serve(context));
            }
        }

        void Serve(HttpListenerContext context)
        {
            var request = context.Request;
            var response = context.Response;
            try
            {
                var path = Uri.UnescapeDataString(request.Url.AbsolutePath);
                var host = request.Url.GetLeftPart(UriPartial.Authority);
                string body = null;
                if (request.HasEntityBody && request.HttpMethod == "POST")
                    using (var r = new StreamReader(request.InputStream, Encoding.UTF8)) body = r.ReadToEnd();
                var service = path.IndexOf("/_vti_bin/", StringComparison.OrdinalIgnoreCase);
                if (path == "/_trust/")
                {
                    // The FedAuth cookie is set here at once, with no sign-in, and the Source
                    // address is followed as it stands; SharePoint's /_trust/ instead sends the
                    // browser on to its identity provider and issues the cookie only after a
                    // sign-in there.
                    response.AppendCookie(new Cookie("FedAuth", _token, "/"));
                    response.Redirect(request.QueryString["Source"]);
                    response.Close();
                    return;
                }
                var web = _model.FindWeb(service >= 0 ? path.Substring(0, service) : path, out var exact);
                if (web.AncestorsAndSelf(SiteModel.Sp + "Web").Any(w => (string)w.Attribute("Claims") == "true") && request.Cookies["FedAuth"]?.Value != _token)
                {
                    if (service < 0 && request.HttpMethod == "GET") { response.Redirect(host + "/_trust/?Source=" + Uri.EscapeDataString(request.Url.AbsoluteUri)); response.Close(); }
                    else Write(response, 401, "text/plain", "Unauthorized");
                    return;
                }
                if (service >= 0 && path.EndsWith("/client.svc/ProcessQuery", StringComparison.OrdinalIgnoreCase))
                    Write(response, 200, "text/xml", new ClientService(_model).Handle(body));
                else if (service >= 0)
                {
                    if (!exact) { Write(response, 404, "text/plain", "Not found"); return; }
                    var answer = new SoapService(_model, host, web).Handle(body, out var status);
                    Write(response, status, "text/xml; charset=utf-8", answer);
                }
                else if (request.HttpMethod == "PUT")
                    Write(response, PutFile(path, request), "text/plain", "");
                else
                {
                    byte[] content;
                    lock (_model.Lock) content = _model.ReadFile(path);
                    if (content == null) { Write(response, exact ? 200 : 404, "text/plain", exact ? "" : "Not found"); return; }
                    response.ContentType = "application/octet-stream";
                    response.OutputStream.Write(content, 0, content.Length);
                    response.Close();
                }
            }
            catch (Exception e)
            {
                Console.Error.WriteLine(e);
                try { Write(response, 500, "text/plain", e.Message); } catch { }
            }
        }

        /// <summary>Stores the uploaded file as an item of the library whose root folder holds the path.</summary>
        int PutFile(string path, HttpListenerRequest request)
        {
            byte[] content;
            using (var m = new MemoryStream()) { request.InputStream.CopyTo(m); content = m.ToArray(); }
            lock (_model.Lock)
            {
                var list = _model.ListOfPath(path);
                if (list == null) return 409;
                var item = _model.FindItem(path, out _);
                if (item != null && request.Url.Query.Contains("overwrite=false")) return 409;
                if (item == null)
                {
                    var parts = SiteModel.Split(path);
                    item = SiteModel.NewItem(list);
                    var type = SiteModel.FindContentType(list, "0x0101");
                    item.Add(new XAttribute("FSObjType", "0"), new XAttribute("FileLeafRef", parts.Last()), new XAttribute("FileDirRef", string.Join("/", parts.Take(parts.Length - 1))),
                        new XAttribute("ContentTypeId", (string)type?.Attribute("ID") ?? "0x0101"));
                }
                item.SetElementValue(SiteModel.Sp + "Content", Convert.ToBase64String(content));
                item.Element(SiteModel.Sp + "Content").SetAttributeValue("Encoding", "base64");
                return 201;
            }
        }

        static void Write(HttpListenerResponse response, int status, string type, string text)
        {
            var bytes = Encoding.UTF8.GetBytes(text ?? "");
            response.StatusCode = status;
            response.ContentType = type;
            response.ContentLength64 = bytes.Length;
            response.OutputStream.Write(bytes, 0, bytes.Length);
            response.Close();
        }

        public void Dispose() => _listener.Close();
    }
}
