// Stand-in for the KFS notification web service (NotificationService, SOAP operation
// sendNotification) that part 012 sends batch notifications to. It listens on 127.0.0.1,
// records each notification it receives and answers with an empty sendNotificationResponse.
// Run alone: ./run.sh KfsServer <port> [path] prints each notification as it arrives (Ctrl-C ends).
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml;

namespace KfsServer
{
    /// <summary>
    /// A background thread takes each request to the prefix, whatever its method. It reads the body
    /// as UTF-8 and adds one "id reason: name=value; ..." line per notifications element under the
    /// list's lock. It then answers with the fixed empty response and releases the semaphore once,
    /// so WaitForRequest returns once per request, not once per notification. Received hands back a
    /// copy, and Main prints the entries it has not shown yet after each request.
    /// </summary>
    public class KfsServer : IDisposable
    {
        const string Response =
            "<s:Envelope xmlns:s=\"http://schemas.xmlsoap.org/soap/envelope/\"><s:Body>" +
            "<sendNotificationResponse xmlns=\"http://notification.wsc.kfs.galtarix.com\"/>" +
            "</s:Body></s:Envelope>";

        readonly HttpListener m_listener = new HttpListener();
        readonly List<string> m_received = new List<string>();
        readonly Semaphore m_arrived = new Semaphore(0, int.MaxValue);

        /// <summary>Listens on http://127.0.0.1:port/path (path like /KFS/axis2/services/NotificationService).</summary>
        public KfsServer(int port, string path)
        {
            m_listener.Prefixes.Add("http://127.0.0.1:" + port + "/" + path.Trim('/') + "/");
            m_listener.Start();
            new Thread(Listen) { IsBackground = true, Name = "KfsServer" }.Start();
        }

        /// <summary>Each notification received so far, one line each: "id reason: name=value; ...".</summary>
        public List<string> Received
        {
            get { lock (m_received) return new List<string>(m_received); }
        }

        /// <summary>Waits until a sendNotification request arrives; false on timeout.</summary>
        public bool WaitForRequest(int milliseconds)
        {
            return m_arrived.WaitOne(milliseconds);
        }

        void Listen()
        {
            while (m_listener.IsListening)
            {
                HttpListenerContext context;
                try { context = m_listener.GetContext(); }
                catch (Exception) { return; }
                string body;
                using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
                    body = reader.ReadToEnd();
                List<string> notifications = Parse(body);
                lock (m_received) m_received.AddRange(notifications);
                byte[] answer = Encoding.UTF8.GetBytes(Response);
                context.Response.ContentType = "text/xml; charset=utf-8";
                context.Response.ContentLength64 = answer.Length;
                context.Response.OutputStream.Write(answer, 0, answer.Length);
                context.Response.Close();
                m_arrived.Release();
            }
        }

        /// <summary>Reads the notifications of a sendNotification SOAP request.</summary>
        public static List<string> Parse(string soap)
        {
            var result = new List<string>();
            var doc = new XmlDocument();
            doc.LoadXml(soap);
            foreach (XmlElement n in doc.GetElementsByTagName("notifications", "*"))
            {
                var fields = new List<string>();
                foreach (XmlElement f in n.GetElementsByTagName("fields", "*"))
                    fields.Add(Text(f, "name") + "=" + Text(f, "value"));
                result.Add(Text(n, "notificationID") + " " + Text(n, "notificationReason") + ": " + string.Join("; ", fields));
            }
            return result;
        }

        static string Text(XmlElement parent, string name)
        {
            foreach (XmlNode child in parent.ChildNodes)
                if (child.LocalName == name) return child.InnerText;
            return "";
        }

        public void Dispose()
        {
            m_listener.Close();
        }

        static void Main(string[] args)
        {
            using (var server = new KfsServer(int.Parse(args[0]), args.Length > 1 ? args[1] : "/KFS/axis2/services/NotificationService"))
            {
                Console.WriteLine("KFS notification service listening");
                for (int seen = 0; ; )
                {
                    server.WaitForRequest(-1);
                    List<string> received = server.Received;
                    for (; seen < received.Count; seen++) Console.WriteLine("KFS received: " + received[seen]);
                }
            }
        }
    }
}
