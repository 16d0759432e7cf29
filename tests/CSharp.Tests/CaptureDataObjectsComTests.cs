using System;
using Galtarix.AscentCapture.CaptureDataObjectsCom;
using Galtarix.IKdoLib;
using Xunit;

public class CaptureDataObjectsComTests
{
    // 018a: a seized lock keeps a second holder out until the first lets it go.
    [Fact]
    public void AdminSemaphoreKeepsSecondHolderOutUntilDisposed()
    {
        TestSite.Create();
        var first = new AdminSemaphore();
        var second = new AdminSemaphore();
        first.Seize();
        Assert.ThrowsAny<Exception>(() => second.Seize());
        first.Dispose();
        second.Seize();
        second.Relinquish();
    }

    // Locks of different batch classes are apart; the same class is one lock.
    [Fact]
    public void BatchClassSemaphoresAreKeyedByID()
    {
        TestSite.Create();
        var one = new BatchClassSemaphore();
        var two = new BatchClassSemaphore();
        one.Seize(1);
        two.Seize(2);
        two.Relinquish();
        Assert.ThrowsAny<Exception>(() => two.Seize(1));
        one.Relinquish();
    }

    // 018b: the array holds the recordsets it is given and releases them on Dispose.
    [Fact]
    public void RecordsetArrayAddsCountsGetsAndDisposes()
    {
        TestSite.Create();
        IKdoDatabase database = new KdoDatabaseClass();
        database.Open();
        IKdoRecordset recordset = database.OpenRecordset("SELECT SiteName FROM SiteInfo");
        IKdoRecordsetArray array = new KdoRecordsetArray();
        array.Add(recordset);
        array.Add(database.OpenRecordset("SELECT SiteID FROM SiteInfo"));
        Assert.Equal(2, array.Count);
        Assert.Same(recordset, array.GetItem(0));
        array.Dispose();
        database.Close();
    }
}
