// Host side of part 004 (ACISIDTranslation): save, look up and delete ID translations.
using System;
using Galtarix.ACIS.IDTranslation;

namespace CaptureHost
{
    public static partial class Program
    {
        [Command("acis-idmap", "save GUID TABLE COLUMN ORIGINAL NEW | new GUID TABLE COLUMN ORIGINAL | original GUID TABLE COLUMN NEW | list GUID | delete GUID")]
        static int AcisIdMap(string[] args)
        {
            IAcisIdMap map = new AcisIdMap();
            switch (args.Length > 1 ? args[0] : "")
            {
                case "save":
                    IAcisBatchClassIdMaps maps = new AcisBatchClassIdMaps();
                    maps.BatchDefGuid = args[1];
                    maps.AddIdMapInfo(args[2], args[3], int.Parse(args[4]), int.Parse(args[5]));
                    map.SaveAcisBatchClassIdTranslations(maps);
                    Console.WriteLine("saved " + maps.BatchDefGuid);
                    return 0;
                case "new":
                    Console.WriteLine(map.RetrieveNewId(args[1], args[2], args[3], int.Parse(args[4])));
                    return 0;
                case "original":
                    Console.WriteLine(map.RetrieveOriginalId(args[1], args[2], args[3], int.Parse(args[4])));
                    return 0;
                case "list":
                    foreach (IAcisIdMapInfo info in map.RetrieveIdTranslations(args[1]).AcisMapInfoCollection)
                        Console.WriteLine(info.TableName + "." + info.ColumnName + " " + info.OriginalID + " -> " + info.NewID);
                    return 0;
                case "delete":
                    map.DeleteIdTranslations(args[1]);
                    Console.WriteLine("deleted " + args[1]);
                    return 0;
            }
            Console.WriteLine("usage: acis-idmap save|new|original|list|delete ...");
            return 2;
        }
    }
}
