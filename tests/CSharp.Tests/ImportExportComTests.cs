/*
 * Exports the Invoices batch class of a test site into a cab through the Work object, then unpacks
 * that cab and imports it into the same database, where DuplicateIfExist adds a second copy. The
 * export side is created by its assembly-qualified type name through Activator and the import side
 * directly, so both ways of creating the object are used.
 */
using System;
using System.IO;
using Galtarix.AscentCapture.ImportExportCom;
using Galtarix.IKdoLib;
using Xunit;

public class ImportExportComTests
{
    // 029: the COM face, created by its ProgId, passes a package, its list and the host's transfer mode through.
    [Fact]
    public void ComFacePassesExportListAndImportThrough()
    {
        TestSite.Create();
        KdoDatabase db = new KdoDatabaseClass();
        db.Open();
        string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(folder);
        string cab = Path.Combine(folder, "p.cab");

        IWork export = (IWork)Activator.CreateInstance(Type.GetType("Galtarix.AscentCapture.ImportExportCom.Work, Galtarix.AscentCapture.ImportExportCom", true));
        export.SetDatabase(db);
        export.ShowProgressDialog = false;
        // The export reads from the server path the object reports itself.
        export.SourceDirectory = export.ServerPath;
        export.DestinationDirectory = Path.Combine(folder, "out");
        export.CreateDestinationDirectory();
        export.ImportExportBatchClassData = true;
        export.Add("Invoices");
        export.Transfer(cab);
        export.Dispose();

        IWork import = new Work();
        import.SetDatabase(db);
        import.ShowProgressDialog = false;
        import.SourceDirectory = Path.Combine(folder, "in");
        Directory.CreateDirectory(import.SourceDirectory);
        import.Unpack(cab);
        import.PopFromSrc();
        // After PopFromSrc, the list read from the unpacked package holds the exported class name
        // as its first entry.
        Assert.Equal("Invoices", import[0]);
        import.TransferMode = TransferMode.DuplicateIfExist;
        Assert.Equal(TransferMode.DuplicateIfExist, import.TransferMode);
        import.ImportExportBatchClassData = true;
        import.Transfer("");
        // Because Invoices already exists, the imported copy gets the new ID 3 and the name
        // Invoices (2).
        Assert.Equal(3, import.GetNewBatchDefIDFromOldName("Invoices"));
        Assert.Equal("Invoices (2)", db.OpenRecordset("SELECT Name FROM BatchDef WHERE BatchDefID = 3").get_FieldValueString(0));
        import.Dispose();
        db.Close();
    }
}
