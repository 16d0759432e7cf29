// Stand-in for the administration module's object model (Galtarix.AscentCaptureAdminMod) as the
// module hands it to its extensions through .Application: the menus they add, the active batch
// class with its custom storage, and the administration objects, read from the site's database
// (tables of db/019_workflow.sql and db/027_admin.sql) through the IKdoLib stand-in.
using System;
using System.Collections;
using System.Collections.Generic;
using Galtarix.IKdoLib;

namespace Galtarix.AscentCaptureAdminMod
{
    public enum ActionItems
    {
        EnterMenuItem = 1
    }

    public enum CancelAction
    {
        NoCancel = 0
    }

    public enum ActionReturn
    {
        NoReturn = 0
    }

    /// <summary>A menu item an extension added: its ID (the argument of the host's EnterMenuItem action), text and menu.</summary>
    public class AdminMenu
    {
        internal AdminMenu(string strID, string strText, string strMenu, string strParameter)
        {
            ID = strID;
            Text = strText;
            Menu = strMenu;
            Parameter = strParameter;
        }

        public string ID { get; }
        public string Text { get; }
        public string Menu { get; }
        public string Parameter { get; }
    }

    public class AdminApplication
    {
        private readonly List<AdminMenu> m_oMenus = new List<AdminMenu>();

        /// <summary>The menu items added so far, in order.</summary>
        public IList<AdminMenu> Menus => m_oMenus.AsReadOnly();

        public void AddMenu(string strID, string strText, string strMenu, string strParameter)
        {
            m_oMenus.Add(new AdminMenu(strID, strText, strMenu, strParameter));
        }

        /// <summary>The batch class selected in the module (the host selects it).</summary>
        public BatchClass ActiveBatchClass { get; set; }

        public BatchClasses BatchClasses => new BatchClasses(Read("SELECT BatchClassID, Name FROM BatchClass ORDER BY Name", o => new BatchClass(o.get_FieldValueLong("BatchClassID"), o.get_FieldValueString("Name"))));

        public DocumentClasses DocumentClasses => new DocumentClasses(Read("SELECT Name FROM DocumentClass ORDER BY Name", o => new DocumentClass(o.get_FieldValueString("Name"))));

        public FolderClasses FolderClasses => new FolderClasses(Read("SELECT Name FROM FolderClass ORDER BY Name", o => new FolderClass(o.get_FieldValueString("Name"))));

        public FieldTypes FieldTypes => new FieldTypes(Read("SELECT Name FROM FieldType ORDER BY Name", o => new FieldType(o.get_FieldValueString("Name"))));

        public Users Users => new Users(Read("SELECT UserID AS Name FROM Profile WHERE IsGroup = 0 ORDER BY UserID", o => new User(o.get_FieldValueString("Name"))));

        public Groups Groups => new Groups(Read("SELECT UserID AS Name FROM Profile WHERE IsGroup = 1 ORDER BY UserID", o => new Group(o.get_FieldValueString("Name"))));

        public RemoteSites RemoteSites => new RemoteSites(Read("SELECT Name, GUID FROM RemoteSite ORDER BY Name", o => new RemoteSite(o.get_FieldValueString("Name"), o.get_FieldValueString("GUID"))));

        /// <summary>Runs the query on the site's database and makes one object of each row.</summary>
        internal static List<T> Read<T>(string strSQL, Func<IKdoRecordset, T> oMake, params object[] aoNamesAndValues)
        {
            IKdoDatabase oDatabase = new KdoDatabaseClass();
            oDatabase.Open();
            try
            {
                KdoCommand oCommand = oDatabase.GetNewCommand(strSQL, CommandType.kdoCmdSQLText);
                for (int i = 0; i < aoNamesAndValues.Length; i += 2)
                    oCommand.AddParameter((string)aoNamesAndValues[i], aoNamesAndValues[i + 1], 0);
                if (oMake == null)
                {
                    oCommand.Execute(false);
                    return null;
                }
                List<T> oItems = new List<T>();
                for (IKdoRecordset oRecordset = oCommand.OpenRecordset(); !oRecordset.EOF; oRecordset.MoveNext())
                    oItems.Add(oMake(oRecordset));
                return oItems;
            }
            finally
            {
                oDatabase.Close();
            }
        }
    }

    public class BatchClass
    {
        private readonly int m_nID;

        internal BatchClass(int nID, string strName)
        {
            m_nID = nID;
            Name = strName;
        }

        public string Name { get; }

        /// <summary>The batch class's named custom storage string; reading one it does not hold throws.</summary>
        [System.Runtime.CompilerServices.IndexerName("CustomStorageString")]
        public string this[string strName]
        {
            get
            {
                List<string> oValues = AdminApplication.Read("SELECT Value FROM BatchClassCustomStorage WHERE BatchClassID = @ID AND Name = @Name",
                    o => o.get_FieldValueString("Value"), "ID", m_nID, "Name", strName);
                if (oValues.Count == 0) throw new KeyNotFoundException("The batch class " + Name + " has no custom storage string " + strName);
                return oValues[0];
            }
            set
            {
                AdminApplication.Read<object>("INSERT OR REPLACE INTO BatchClassCustomStorage (BatchClassID, Name, Value) VALUES (@ID, @Name, @Value)",
                    null, "ID", m_nID, "Name", strName, "Value", value);
            }
        }
    }

    public class DocumentClass
    {
        internal DocumentClass(string strName) { Name = strName; }
        public string Name { get; }
    }

    public class FolderClass
    {
        internal FolderClass(string strName) { Name = strName; }
        public string Name { get; }
    }

    public class FieldType
    {
        internal FieldType(string strName) { Name = strName; }
        public string Name { get; }
    }

    public class User
    {
        internal User(string strName) { Name = strName; }
        public string Name { get; }
    }

    public class Group
    {
        internal Group(string strName) { Name = strName; }
        public string Name { get; }
    }

    public class RemoteSite
    {
        internal RemoteSite(string strName, string strGUID)
        {
            Name = strName;
            GUID = strGUID;
        }

        public string Name { get; }
        public string GUID { get; }
    }

    /// <summary>A collection of administration objects, 1-based.</summary>
    public abstract class AdminCollection<T> : IEnumerable
    {
        protected readonly List<T> m_oItems;

        internal AdminCollection(List<T> oItems) { m_oItems = oItems; }

        public int Count => m_oItems.Count;

        public T this[int nIndex] => m_oItems[nIndex - 1];

        public IEnumerator GetEnumerator() => m_oItems.GetEnumerator();
    }

    public class BatchClasses : AdminCollection<BatchClass>
    {
        internal BatchClasses(List<BatchClass> oItems) : base(oItems) { }

        /// <summary>The batch class of that name, or null.</summary>
        public BatchClass this[string strName] => m_oItems.Find(o => string.Equals(o.Name, strName, StringComparison.OrdinalIgnoreCase));
    }

    public class DocumentClasses : AdminCollection<DocumentClass> { internal DocumentClasses(List<DocumentClass> oItems) : base(oItems) { } }
    public class FolderClasses : AdminCollection<FolderClass> { internal FolderClasses(List<FolderClass> oItems) : base(oItems) { } }
    public class FieldTypes : AdminCollection<FieldType> { internal FieldTypes(List<FieldType> oItems) : base(oItems) { } }
    public class Users : AdminCollection<User> { internal Users(List<User> oItems) : base(oItems) { } }
    public class Groups : AdminCollection<Group> { internal Groups(List<Group> oItems) : base(oItems) { } }
    public class RemoteSites : AdminCollection<RemoteSite> { internal RemoteSites(List<RemoteSite> oItems) : base(oItems) { } }
}
