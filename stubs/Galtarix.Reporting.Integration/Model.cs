// Stand-in for the reporting service's client library Galtarix.Reporting.Integration: the data
// objects a capture module hands to the reporting service (session, batch, document, page, field).
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Galtarix.Reporting.Integration
{
    public enum BatchState { Ready, InProc, Suspended, Error, Completed, Reserved, InProc2, Deleted }

    public interface ISessionInfo
    {
        int SiteId { get; set; }
        string SiteName { get; set; }
        string Station { get; set; }
        string ModuleId { get; set; }
        string ModuleName { get; set; }
        string UserId { get; set; }
        string UserName { get; set; }
    }

    public interface ISessionType
    {
        bool IsAutomaticClassification { get; set; }
        bool IsCorrection { get; set; }
        bool IsRecognition { get; set; }
        bool IsValidation { get; set; }
        bool IsAttended { get; set; }
    }

    public interface IBatchInfo
    {
        string Id { get; set; }
        string Name { get; set; }
        int Priority { get; set; }
        string Class { get; set; }
        string ClassDescription { get; set; }
        string Description { get; set; }
    }

    public interface IBatchField
    {
        string Name { get; set; }
        string Value { get; set; }
    }

    public interface IPage
    {
        string Id { get; set; }
    }

    public interface IField
    {
        string Name { get; set; }
        string Value { get; set; }
        int RowId { get; set; }
        int KeyStrokes { get; set; }
        bool IsValid { get; set; }
        int Confidence { get; set; }
        int ConfidentChars { get; set; }
    }

    public interface IDocument
    {
        string Id { get; set; }
        string Class { get; set; }
        string FormType { get; set; }
        int Confidence { get; set; }
        bool IsConfident { get; set; }
        bool IsCompleted { get; set; }
        List<IField> Fields { get; set; }
        List<string> Pages { get; set; }
    }

    class SessionInfo : ISessionInfo
    {
        public int SiteId { get; set; }
        public string SiteName { get; set; }
        public string Station { get; set; }
        public string ModuleId { get; set; }
        public string ModuleName { get; set; }
        public string UserId { get; set; }
        public string UserName { get; set; }

        public XElement ToXml() => new XElement("SessionInfo", new XAttribute("SiteId", SiteId),
            Journal.Attributes("SiteName", SiteName, "Station", Station, "ModuleId", ModuleId,
                "ModuleName", ModuleName, "UserId", UserId, "UserName", UserName));
    }

    class SessionType : ISessionType
    {
        public bool IsAutomaticClassification { get; set; }
        public bool IsCorrection { get; set; }
        public bool IsRecognition { get; set; }
        public bool IsValidation { get; set; }
        public bool IsAttended { get; set; }

        public XElement ToXml() => new XElement("SessionType",
            new XAttribute("IsAutomaticClassification", IsAutomaticClassification), new XAttribute("IsCorrection", IsCorrection),
            new XAttribute("IsRecognition", IsRecognition), new XAttribute("IsValidation", IsValidation),
            new XAttribute("IsAttended", IsAttended));
    }

    class BatchInfo : IBatchInfo
    {
        public string Id { get; set; }
        public string Name { get; set; }
        public int Priority { get; set; }
        public string Class { get; set; }
        public string ClassDescription { get; set; }
        public string Description { get; set; }

        public XElement ToXml() => new XElement("BatchInfo",
            Journal.Attributes("Id", Id, "Name", Name, "Class", Class, "ClassDescription", ClassDescription,
                "Description", Description), new XAttribute("Priority", Priority));
    }

    class BatchField : IBatchField
    {
        public string Name { get; set; }
        public string Value { get; set; }
        public XElement ToXml() => new XElement("BatchField", Journal.Attributes("Name", Name, "Value", Value));
    }

    class Page : IPage
    {
        public string Id { get; set; }
        public XElement ToXml() => new XElement("Page", Journal.Attributes("Id", Id));
    }

    class Field : IField
    {
        public string Name { get; set; }
        public string Value { get; set; }
        public int RowId { get; set; }
        public int KeyStrokes { get; set; }
        public bool IsValid { get; set; }
        public int Confidence { get; set; }
        public int ConfidentChars { get; set; }

        public XElement ToXml() => new XElement("Field", Journal.Attributes("Name", Name, "Value", Value),
            new XAttribute("RowId", RowId), new XAttribute("KeyStrokes", KeyStrokes), new XAttribute("IsValid", IsValid),
            new XAttribute("Confidence", Confidence), new XAttribute("ConfidentChars", ConfidentChars));
    }

    class Document : IDocument
    {
        public string Id { get; set; }
        public string Class { get; set; }
        public string FormType { get; set; }
        public int Confidence { get; set; }
        public bool IsConfident { get; set; }
        public bool IsCompleted { get; set; }
        public List<IField> Fields { get; set; }
        public List<string> Pages { get; set; }

        public XElement ToXml() => new XElement("Document",
            Journal.Attributes("Id", Id, "Class", Class, "FormType", FormType),
            new XAttribute("Confidence", Confidence), new XAttribute("IsConfident", IsConfident),
            new XAttribute("IsCompleted", IsCompleted),
            (Fields ?? new List<IField>()).Select(f => ((Field)f).ToXml()),
            (Pages ?? new List<string>()).Select(p => new XElement("Page", Journal.Attributes("Id", p))));
    }
}
