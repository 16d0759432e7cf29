/*
 * Exposes the batch class import/export engine to COM clients through a thin wrapper. Work holds
 * one engine instance and forwards most members straight to it. The COM-visible TransferMode and
 * TransferDirection enums are cast to the engine's nested enums by underlying integer value.
 * Transfer, Unpack, the progress flag, the title and dialog visibility go through a lazily created
 * hidden form that shares the same engine. Dispose releases the form and then the engine, and
 * nulls both fields, so it should be the last call a client makes.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Galtarix.IKdoLib;
using Galtarix.AscentCapture.ImportExport; 


namespace Galtarix.AscentCapture.ImportExportCom
{ 
    /// <summary>
    /// ClassInterfaceType.None means COM clients reach this class only through IWork, so a public
    /// member added here but not to IWork stays invisible to them.
    /// </summary>
    [ComVisible(true),
    ClassInterface(ClassInterfaceType.None),
    Guid("1B64B0CD-2045-4172-A312-052279BFD41D")]
    public class Work : IWork
    {
        /// <summary>
        /// Null until MainDialog first builds it, and null again after Dispose.
        /// </summary>
        private frmMain mainDialog;
        /// <summary>
        /// The engine is created along with the wrapper, and the form receives this same instance,
        /// so settings made through the properties below apply to the operations the form runs.
        /// </summary>
        private Galtarix.AscentCapture.ImportExport.Work work = new Galtarix.AscentCapture.ImportExport.Work();
        /// <summary>
        /// The first access builds the form around the shared engine and keeps it invisible; later
        /// accesses return that same form. Even reading ShowProgressDialog or Title therefore
        /// creates the form without showing it.
        /// </summary>
        private frmMain MainDialog
        {
            get 
            {
                if (mainDialog == null)
                {
                    mainDialog = new frmMain(work);
                    mainDialog.Visible = false;
                }

                return mainDialog;
            }
        }

        public string ServerPath
        {
            set { work.ServerPath = value; }
            get { return work.ServerPath; }
        }

        /// <summary>
        /// Write-only for COM clients; the value is simply handed to the engine.
        /// </summary>
        public bool DoCancel{
            set { work.DoCancel = value; }
        }

        public void PopFromSrc()
        {
            work.PopFromSrc();
        }

        public bool CopySamplePages
        {
            set{ work.CopySamplePages = value; }
            get{return work.CopySamplePages;}
        }

        public string DestinationDirectory
        {
            set{ work.DestinationDirectory = value; }
            get{ return work.DestinationDirectory;}
        }

        public string SourceDirectory
        {
            set { work.SourceDirectory = value; }
            get { return work.SourceDirectory; }
        }

        public string SourceFile
        {
            set { work.SourceFile = value; }
            get { return work.SourceFile; }
        }

        public string DestFile
        {
            set { work.DestFile = value; }
            get { return work.DestFile; }
        }

        /// <summary>
        /// The casts map by integer value: CreateNewIfNotExist, DuplicateIfExist and UpdateIfExist
        /// reach the engine as 0, 1 and 2, so reordering either enum changes the mode the engine
        /// receives.
        /// </summary>
        public TransferMode TransferMode
        {
            set { work.TransferMode = (Galtarix.AscentCapture.ImportExport.Work.TransferModes)value; }
            get { return (TransferMode)work.TransferMode; }
        }

        /// <summary>
        /// Write-only; cast by value as well, so ImportFromDB, ImportFromXML and ExportToXml pass
        /// as 0, 1 and 2.
        /// </summary>
        public TransferDirection TransferType
        {   
            set { work.TransferType = (Galtarix.AscentCapture.ImportExport.Work.TransferDirection)value; }
        }

        /// <summary>
        /// Stored on the form rather than the engine, so any get or set creates the hidden form.
        /// </summary>
        public bool ShowProgressDialog
        {
            set { MainDialog.ShowProgressDialog = value; }
            get { return MainDialog.ShowProgressDialog; }
        }

        public bool ImportExportUserProfile
        {
            set { work.ImportExportUserProfile = value; }
            get { return work.ImportExportUserProfile; }
        }

        public bool ImportExportKCNSProfile
        {
            set { work.ImportExportKCNSProfile = value; }
            get { return work.ImportExportKCNSProfile; }
        }

        /// <summary>
        /// Uses the same integer cast as TransferMode but keeps a separate setting in the engine.
        /// </summary>
        public TransferMode KCNSTransferMode
        {
            set { work.KCNSTransferMode = (Galtarix.AscentCapture.ImportExport.Work.TransferModes)value; }
            get { return (TransferMode)work.KCNSTransferMode; }
        }

        /// <summary>
        /// An empty string is turned into null before the form runs the transfer, so passing ""
        /// behaves exactly like passing null.
        /// </summary>
        public void Transfer(string packFile)
        {
            MainDialog.Transfer("" == packFile ? null : packFile);   
        }

        public void XmlExportBatchClass(int batchId, int pubBatchClassId)
        {
            work.XmlExportBatchClass(batchId, pubBatchClassId);
        }

        /// <summary>
        /// Runs through the form, whereas Pack calls the engine directly without touching the form.
        /// </summary>
        public void Unpack(string fileName)
        {
            MainDialog.Unpack(fileName);
        }

        public void Pack(string fileName)
        {
            work.Pack(fileName);
        }

        public void Remove(string batchClassName)
        {
            work.Remove(batchClassName);
        }

        public void RemoveAll()
        {
            work.RemoveAll();
        }

        public void Add(string batchClassName)
        {
            work.Add(batchClassName);
        }

        public int Count
        {
            get { return work.Count; }
        }

        /// <summary>
        /// The indexer maps to the engine's Item method; bounds handling is left to the engine.
        /// </summary>
        public string this[int index]
        {
            get { return work.Item(index); }
        }

        public void CreateDestinationDirectory()
        {
            work.CreateDestinationDirectory();
        }
        public void ClearDestinationDirectory()
        {
            work.ClearDestinationDirectory();
        }
        public void ClearSourceDirectory()
        {
            work.ClearSourceDirectory();
        }
        public void SetDatabase(IKdoDatabase database)
        {
            work.SetDatabase(database);
        }
        public void LogTheError(string errMsg, int errValue, int lineNo, string moduleName)
        {
            work.LogTheError(errMsg, errValue, lineNo, moduleName);
        }
        public void DestRepairCompactDatabase()
        {
            work.DestRepairCompactDatabase();
        }
       
        public string DestSetupDataDirectory
        {
            get { return work.DestSetupDataDirectory; }
        }

        public string SrcSetupDataDirectory
        {
            get { return work.SrcSetupDataDirectory; }
        }

        public int GetNewBatchDefIDFromOldName(string oldBatchName)
        {
            return work.GetNewBatchDefIDFromOldName(oldBatchName);
        }

        /// <summary>
        /// Reads and writes the caption label on the form, creating the form on first use.
        /// </summary>
        public string Title
        {
            set { MainDialog.lblCaption.Text = value; }
            get { return MainDialog.lblCaption.Text; }
        }

        /// <summary>
        /// Form.Show is modeless, so this returns at once even though the member is named
        /// ShowDialog.
        /// </summary>
        public void ShowDialog()
        {
            MainDialog.Show();
        }

        public void HideDialog() 
        {
            MainDialog.Hide();
        }

        public void ClearScreen()
        {
            MainDialog.ClearScreen();
        }

        /// <summary>
        /// Write-only, like ImportBatchClassAssignmentData below; both only set engine flags.
        /// </summary>
        public bool ImportExportBatchClassData
        {
            set { work.ImportExportBatchClassData = value; }
        }

        public bool ImportBatchClassAssignmentData
        {
            set { work.ImportBatchClassAssignmentData = value; }
        }



        /// <summary>
        /// The form is disposed before the engine it was built around. Each field is nulled, so
        /// calling Dispose a second time does nothing.
        /// </summary>
        public void Dispose()
        {
            if (mainDialog != null)
            {
                mainDialog.Dispose(); 
                mainDialog = null;
            }


            if (work != null)
            {
                work.Dispose(); 
                work = null;
            }
        }

    }

    /// <summary>
    /// An IUnknown interface is bound through its vtable, so the order of these members defines the
    /// layout compiled clients depend on; members should only be appended.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown),
    ComVisible(true),
    Guid("7CEA408A-C06C-4A63-8543-03751C961905")]
    public interface IWork
    {
        string ServerPath { set; get; }
        bool DoCancel { set; }

        void PopFromSrc();
        bool CopySamplePages { set; get; }
        string DestinationDirectory { set; get; }
        string SourceDirectory { set; get; }
        string SourceFile { set; get; }
        string DestFile { set; get; }
        TransferMode TransferMode { set; get; }
        TransferDirection TransferType { set; }
        bool ShowProgressDialog { set; get; }
        bool ImportExportUserProfile { set; get; }
        bool ImportExportKCNSProfile { set; get; }
        TransferMode KCNSTransferMode { set; get; }

        void Transfer(string packFile);
        void XmlExportBatchClass(int batchId, int pubBatchClassId);
        /// <summary>
        /// The string is marshalled in both directions, although Work.Unpack passes it on without
        /// changing it.
        /// </summary>
        void Unpack([In, Out] string fileName);
        void Pack(string fileName);
        void Remove(string batchClassName);
        void RemoveAll();
        void Add(string batchClassName);
        int Count { get; }

        string this[int index] { get; }
        void CreateDestinationDirectory();
        void ClearDestinationDirectory();
        void ClearSourceDirectory();
        void SetDatabase(IKdoDatabase database);
        void LogTheError(string errMsg, int errValue, int lineNo, string moduleName);
        void DestRepairCompactDatabase();
        string DestSetupDataDirectory { get; }
        string SrcSetupDataDirectory { get; }
        int GetNewBatchDefIDFromOldName(string oldBatchName);
        string Title { set; get; }
        void ShowDialog();
        void HideDialog();
        void ClearScreen();
        bool ImportExportBatchClassData { set; }
        bool ImportBatchClassAssignmentData { set; }
        void Dispose();

    }

    /// <summary>
    /// The members' positions give their values, which Work casts directly to the engine's
    /// direction enum.
    /// </summary>
    [ComVisible(true),
    Guid("FEFC12CC-65C0-479B-A5C4-C2002E2E2238") ]
    public enum TransferDirection
    {
        ImportFromDB,
        ImportFromXML,
        ExportToXml
    }

    /// <summary>
    /// These positions likewise map one to one onto the engine's TransferModes values through the
    /// casts in Work.
    /// </summary>
    [ComVisible(true),
    Guid("B001FA07-0491-4877-9A4C-80ED31721DBC") ]
    public enum TransferMode
    {
        CreateNewIfNotExist,
        DuplicateIfExist,
        UpdateIfExist
    }

    [ComVisible(true),
    Guid("F5E9DFF8-003C-4D90-A47F-3A2393FCAEB7")]
    enum ModeType
    {
        Added,
        Modified,
        LeftAlone
    }


}
