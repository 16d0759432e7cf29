// Stand-in for the SharePoint client object model (Microsoft.SharePoint.Client), only the classes and
// members the connector calls. Calls are queued on the ClientContext; ExecuteQuery sends them in one XML
// request to <web>/_vti_bin/client.svc/ProcessQuery of the SharePoint server stand-in (stubs/SharePointServer),
// which carries them out on its site model and answers with the loaded objects.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq.Expressions;
using System.Net;
using System.Text;
using System.Xml.Linq;

namespace Microsoft.SharePoint.Client
{
    public class ClientContext : IDisposable
    {
        readonly List<XElement> _pending = new List<XElement>();
        readonly Dictionary<string, ClientObject> _refs = new Dictionary<string, ClientObject>();
        int _next;

        public ClientContext(string webFullUrl) : this(new Uri(webFullUrl)) { }

        public ClientContext(Uri webFullUrl)
        {
            Url = webFullUrl.AbsoluteUri.TrimEnd('/');
            Web = new Web(this, new XElement("Web", new XAttribute("url", Url)));
            Site = new Site(this);
        }

        public string Url { get; }
        public ICredentials Credentials { get; set; }
        public int RequestTimeout { get; set; } = 180000;
        public Web Web { get; }
        public Site Site { get; }

        /// <summary>Raised with each web request before it is sent (e.g. to give it the cookies of a sign-in).</summary>
        public event EventHandler<WebRequestEventArgs> ExecutingWebRequest;

        public void Load<T>(T clientObject, params Expression<Func<T, object>>[] retrievals) where T : ClientObject
        {
            // The server answers every property of a loaded object, so the retrievals only name what the caller reads.
            _pending.Add(new XElement("Load", new XAttribute("ref", Ref(clientObject)), clientObject.Path()));
        }

        internal string Ref(ClientObject o)
        {
            if (o.RefId == null) { o.RefId = "r" + (++_next); }
            _refs[o.RefId] = o;
            return o.RefId;
        }

        internal void Add(XElement action) => _pending.Add(action);

        public void ExecuteQuery()
        {
            var request = new XElement("Request", _pending);
            _pending.Clear();
            var response = XElement.Parse(Post(Url + "/_vti_bin/client.svc/ProcessQuery", request.ToString()));
            foreach (var result in response.Elements("Result"))
                if (_refs.TryGetValue((string)result.Attribute("ref"), out var o)) o.Fill(FirstElement(result) ?? result);
            var error = response.Element("Error");
            if (error != null)
                throw new ServerException(error.Value, (int?)error.Attribute("code") ?? -1, (string)error.Attribute("type"));
        }

        static XElement FirstElement(XElement e) { foreach (var c in e.Elements()) return c; return null; }

        internal string Post(string url, string body) => Send("POST", url, Encoding.UTF8.GetBytes(body), "text/xml");

        internal string Send(string method, string url, byte[] body, string contentType)
        {
            var req = (HttpWebRequest)WebRequest.Create(url);
            req.Method = method;
            req.Timeout = RequestTimeout;
            req.Credentials = Credentials;
            ExecutingWebRequest?.Invoke(this, new WebRequestEventArgs(req));
            if (body != null)
            {
                req.ContentType = contentType;
                req.ContentLength = body.Length;
                using (var s = req.GetRequestStream()) s.Write(body, 0, body.Length);
            }
            using (var resp = (HttpWebResponse)req.GetResponse())
            using (var r = new StreamReader(resp.GetResponseStream(), Encoding.UTF8))
                return r.ReadToEnd();
        }

        internal byte[] GetBytes(string url)
        {
            var req = (HttpWebRequest)WebRequest.Create(url);
            req.Credentials = Credentials;
            req.Timeout = RequestTimeout;
            ExecutingWebRequest?.Invoke(this, new WebRequestEventArgs(req));
            using (var resp = req.GetResponse())
            using (var s = resp.GetResponseStream())
            using (var m = new MemoryStream()) { s.CopyTo(m); return m.ToArray(); }
        }

        /// <summary>The server's host part of the context's URL, to which server relative URLs are appended.</summary>
        internal string Host => new Uri(Url).GetLeftPart(UriPartial.Authority);

        public void Dispose() { }
    }

    /// <summary>
    /// Reading a property before ExecuteQuery has filled it gives null or the type's default in
    /// this stub, whereas the SharePoint client object model throws
    /// PropertyOrFieldNotInitializedException.
    /// </summary>
    public abstract class ClientObject
    {
        protected ClientObject(ClientContext context) { Context = context; }
        public ClientContext Context { get; }
        internal string RefId;
        internal abstract XElement Path();
        internal virtual void Fill(XElement e) { }
    }

    public class WebRequestEventArgs : EventArgs
    {
        public WebRequestEventArgs(HttpWebRequest request) { WebRequestExecutor = new WebRequestExecutor(request); }
        public WebRequestExecutor WebRequestExecutor { get; }
    }

    public class WebRequestExecutor
    {
        internal WebRequestExecutor(HttpWebRequest request) { WebRequest = request; }
        public HttpWebRequest WebRequest { get; }
    }

    public class ServerException : Exception
    {
        public ServerException(string message, int code, string typeName) : base(message)
        {
            ServerErrorCode = code;
            ServerErrorTypeName = typeName;
        }
        public int ServerErrorCode { get; }
        public string ServerErrorTypeName { get; }
    }

    public enum FileSystemObjectType { Invalid = -1, File = 0, Folder = 1, Web = 2 }

    public enum BaseType { None = -1, GenericList = 0, DocumentLibrary = 1, Unused = 2, DiscussionBoard = 3, Survey = 4, Issue = 5 }
}
