// Stand-in for the reporting service's client library Galtarix.Reporting.Integration: the entry
// point that opens runtime and admin sessions and creates the data objects sent with them.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Galtarix.Reporting.Integration
{
    /// <summary>
    /// Open and OpenAdminSession each make a GUID session id, journal it with the session info's
    /// XML, and add it to a locked list that Close journals and empties. CreateBatch and OpenBatch
    /// journal the batch info and type, then return a BatchSession for that session and batch id.
    /// </summary>
    public interface ISession
    {
        IBatchSession CreateBatch(IBatchInfo info, ISessionType type);
        IBatchSession OpenBatch(IBatchInfo info, ISessionType type);
    }

    public static class Reporting
    {
        static readonly List<string> OpenSessions = new List<string>();

        public static ISession Open(ISessionInfo info) => new Session(Begin("SessionOpen", info));

        public static IAdminSession OpenAdminSession(ISessionInfo info) => new AdminSession(Begin("AdminSessionOpen", info));

        /// <summary>Ends every session this process opened.</summary>
        public static void Close()
        {
            string[] ended;
            lock (OpenSessions)
            {
                ended = OpenSessions.ToArray();
                OpenSessions.Clear();
            }
            Journal.Write(new XElement("Close", ended.Select(s => new XElement("Session", new XAttribute("Id", s)))));
        }

        public static ISessionInfo CreateSessionInfo() => new SessionInfo();
        public static ISessionType CreateSessionType() => new SessionType();
        public static IBatchInfo CreateBatchInfo() => new BatchInfo();
        public static IBatchField CreateBatchField(string name, string value) => new BatchField { Name = name, Value = value };
        public static IDocument CreateDocument(string id) => new Document { Id = id };
        public static IPage CreatePage(string id) => new Page { Id = id };
        public static IField CreateField(string name, string value) => new Field { Name = name, Value = value };

        static string Begin(string name, ISessionInfo info)
        {
            var id = Guid.NewGuid().ToString("B").ToUpperInvariant();
            Journal.Write(new XElement(name, new XAttribute("Session", id), ((SessionInfo)info).ToXml()));
            lock (OpenSessions)
                OpenSessions.Add(id);
            return id;
        }
    }

    class Session : ISession
    {
        readonly string _id;
        internal Session(string id) { _id = id; }

        public IBatchSession CreateBatch(IBatchInfo info, ISessionType type) => Batch("BatchCreate", info, type);
        public IBatchSession OpenBatch(IBatchInfo info, ISessionType type) => Batch("BatchOpen", info, type);

        IBatchSession Batch(string name, IBatchInfo info, ISessionType type)
        {
            Journal.Write(new XElement(name, new XAttribute("Session", _id), ((BatchInfo)info).ToXml(), ((SessionType)type).ToXml()));
            return new BatchSession(_id, info.Id);
        }
    }
}
