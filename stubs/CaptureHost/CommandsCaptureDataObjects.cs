// Host side of part 018 (CaptureDataObjectsCom): the admin locks and the recordset array.
using System;
using System.Threading;
using Galtarix.AscentCapture.CaptureDataObjectsCom;
using Galtarix.IKdoLib;

namespace CaptureHost
{
    public static partial class Program
    {
        [Command("semaphore", "Admin|BatchClass|DocumentClass|FolderClass|FieldType|Publish [id|name] [seconds]: seize, hold, relinquish")]
        static int Semaphore(string[] args)
        {
            string kind = args.Length > 0 ? args[0] : "Admin";
            string key = args.Length > 1 ? args[1] : "1";
            int seconds = args.Length > 2 ? int.Parse(args[2]) : 0;
            dynamic semaphore = Activator.CreateInstance(Type.GetType(
                "Galtarix.AscentCapture.CaptureDataObjectsCom." + kind + "Semaphore, Galtarix.AscentCapture.CaptureDataObjectsCom", true));
            try
            {
                if (kind == "Admin") semaphore.Seize();
                else if (kind == "Publish") semaphore.Seize(key);
                else semaphore.Seize(int.Parse(key));
            }
            catch (Exception e)
            {
                Console.WriteLine("not seized: " + e.Message);
                return 1;
            }
            Console.WriteLine("seized " + kind);
            Thread.Sleep(seconds * 1000);
            semaphore.Relinquish();
            semaphore.Dispose();
            Console.WriteLine("relinquished " + kind);
            return 0;
        }

        [Command("recordset-array", "SQL...: hand one recordset per query to a KdoRecordsetArray, read them back")]
        static int RecordsetArray(string[] args)
        {
            IKdoDatabase database = new KdoDatabaseClass();
            database.Open();
            IKdoRecordsetArray array = new KdoRecordsetArray();
            foreach (string sql in args)
                array.Add(database.OpenRecordset(sql));
            Console.WriteLine("count " + array.Count);
            for (int i = 0; i < array.Count; i++)
            {
                IKdoRecordset recordset = array.GetItem(i);
                Console.WriteLine(i + ": " + (recordset.EOF ? "(no rows)" : recordset.get_FieldValueString(0)));
            }
            array.Dispose();
            database.Close();
            return 0;
        }
    }
}
