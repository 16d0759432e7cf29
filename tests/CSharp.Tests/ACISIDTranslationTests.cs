using Galtarix.ACIS.IDTranslation;
using Galtarix.RENLETEC.Error;
using Xunit;

public class ACISIDTranslationTests
{
    const string Guid1 = "{1B0F4A2E-5C3D-4E6F-8A9B-0C1D2E3F4A5B}";

    static void Save(AcisIdMap map, string guid, int originalId, int newId)
    {
        var maps = new AcisBatchClassIdMaps();
        maps.BatchDefGuid = guid;
        maps.AddIdMapInfo("DocDef", "DocDefID", originalId, newId);
        map.SaveAcisBatchClassIdTranslations(maps);
    }

    // 004a: saved pairs are read back from the database by a new map object.
    [Fact]
    public void SavedTranslationsAreReadBack()
    {
        TestSite.Create();
        Save(new AcisIdMap(), Guid1, 7, 70);
        var maps = new AcisIdMap().RetrieveIdTranslations(Guid1);
        Assert.Equal(1, maps.AcisMapInfoCollection.Count);
    }

    // 004b: look-ups both ways, through the stored procedures and through the cache.
    [Fact]
    public void LooksUpNewAndOriginalIds()
    {
        TestSite.Create();
        Save(new AcisIdMap(), Guid1, 7, 70);
        Assert.Equal(70, new AcisIdMap().RetrieveNewId(Guid1, "DocDef", "DocDefID", 7));
        Assert.Equal(7, new AcisIdMap().RetrieveOriginalId(Guid1, "DocDef", "DocDefID", 70));
        var cached = new AcisIdMap();
        cached.RetrieveIdTranslations(Guid1);
        Assert.Equal(70, cached.RetrieveNewId(Guid1, "DocDef", "DocDefID", 7));
        Assert.Equal(7, cached.RetrieveOriginalId(Guid1.ToLower(), "docdef", "docdefid", 70));
    }

    // 004c: delete removes the pairs from the database and the cache.
    [Fact]
    public void DeleteRemovesTranslations()
    {
        TestSite.Create();
        var map = new AcisIdMap();
        Save(map, Guid1, 7, 70);
        map.DeleteIdTranslations(Guid1);
        Assert.Equal(0, map.RetrieveNewId(Guid1, "DocDef", "DocDefID", 7));
        Assert.Equal(0, new AcisIdMap().RetrieveIdTranslations(Guid1).AcisMapInfoCollection.Count);
    }

    // A save after an empty look-up of the same GUID must not leave the empty cache behind.
    [Fact]
    public void SaveAfterEmptyLookupUpdatesCache()
    {
        TestSite.Create();
        var map = new AcisIdMap();
        map.RetrieveIdTranslations(Guid1);
        Save(map, Guid1, 7, 70);
        Assert.Equal(70, map.RetrieveNewId(Guid1, "DocDef", "DocDefID", 7));
    }

    // A cached batch class without the asked pair reports AcisMapInfoNotFound.
    [Fact]
    public void MissingPairInCacheThrows()
    {
        TestSite.Create();
        var map = new AcisIdMap();
        Save(map, Guid1, 7, 70);
        var e = Assert.Throws<DorvolinException>(() => map.RetrieveOriginalId(Guid1, "DocDef", "DocDefID", 99));
        Assert.Contains("99", e.Message);
    }
}
