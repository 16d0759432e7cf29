// Host side of parts 008 and 038 (admin data substitution): the import and the administration
// module apply the Replace rules of ACConfig (/ACConfig/AdminDataSubstitution) to batch classes of
// the site database, directly (by 038's COM class) or through the review dialog (008).
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Galtarix.AscentCapture.AdminDataSubstitution;
using Galtarix.AscentCapture.AdminDataSubstitutionCom;
using Galtarix.IKdoLib;

namespace CaptureHost
{
    public static partial class Program
    {
        /// <summary>038's class, created by its ProgID (the class's full name) as a COM client does.</summary>
        static IPathSubstitutions NewPathSubstitutionsCom()
        {
            Type oType = Type.GetType("Galtarix.AscentCapture.AdminDataSubstitutionCom.PathSubstitutions, Galtarix.AscentCapture.AdminDataSubstitutionCom", true);
            return (IPathSubstitutions)Activator.CreateInstance(oType);
        }

        [Command("substitute", "[--validate] BATCHDEFID... (008a: apply the ACConfig rules to batch classes)")]
        static int Substitute(string[] args)
        {
            IPathSubstitutions oSubstitutions = NewPathSubstitutionsCom();
            oSubstitutions.ValidatePath = args.Contains("--validate");
            int[] anIds = args.Where(a => !a.StartsWith("--")).Select(int.Parse).ToArray();
            IKdoDatabase oDatabase = new KdoDatabaseClass();
            oDatabase.Open();
            try
            {
                Console.WriteLine("HasSubstitution: " + oSubstitutions.HasSubstitution());
                foreach (int nId in anIds)
                {
                    oSubstitutions.DoSubstitutions(oDatabase, nId);
                    Console.WriteLine("DoSubstitutions " + nId);
                }
                PrintBatchClassValues(oDatabase, anIds);
                return 0;
            }
            catch (Exception oException)
            {
                Console.WriteLine("DoSubstitutions failed: " + oException.Message);
                return 1;
            }
            finally
            {
                oDatabase.Close();
            }
        }

        [Command("substitute-review", "[--set OLD=NEW]... [--cancel | --interactive] BATCHDEFID... (008b: review dialog, save new rules)")]
        static int SubstituteReview(string[] args)
        {
            var aSets = args.Select((a, i) => a == "--set" ? args[i + 1] : null).Where(s => s != null).ToList();
            int[] anIds = args.Where((a, i) => !a.StartsWith("--") && (i == 0 || args[i - 1] != "--set")).Select(int.Parse).ToArray();
            if (!args.Contains("--interactive"))
            {
                WhenDialogShown<DataSubstitutionForm>(oForm =>
                {
                    DataGridView oGrid = (DataGridView)oForm.Controls.Find("dataGridViewListPaths", true)[0];
                    foreach (DataGridViewRow oRow in oGrid.Rows)
                    {
                        string strCurrent = Convert.ToString(oRow.Cells[0].Value);
                        Console.WriteLine("row: " + strCurrent + " => " + oRow.Cells[1].Value);
                        // The user clicks the row's "..." cell: the descriptions dialog lists where the value is used.
                        WhenDialogShown<SubstitutionDesForm>(oDescriptions =>
                        {
                            foreach (DataGridViewRow oDescription in ((DataGridView)oDescriptions.Controls.Find("dataGridViewDescriptions", true)[0]).Rows)
                                Console.WriteLine("    " + oDescription.Cells[0].Value + ": " + oDescription.Cells[1].Value);
                            ((Button)oDescriptions.Controls.Find("btnOK", true)[0]).PerformClick();
                        });
                        typeof(DataGridView).GetMethod("OnCellClick", BindingFlags.Instance | BindingFlags.NonPublic)
                            .Invoke(oGrid, new object[] { new DataGridViewCellEventArgs(2, oRow.Index) });
                        foreach (string strSet in aSets.Where(s => s.Substring(0, s.LastIndexOf('=')) == strCurrent))
                            oRow.Cells[1].Value = strSet.Substring(strSet.LastIndexOf('=') + 1);
                    }
                    ((Button)oForm.Controls.Find(args.Contains("--cancel") ? "btnCancel" : "btnSave", true)[0]).PerformClick();
                });
            }
            IKdoDatabase oDatabase = new KdoDatabaseClass();
            oDatabase.Open();
            try
            {
                new Galtarix.AscentCapture.AdminDataSubstitution.PathSubstitutions().DoSubstitutionsEx(oDatabase, anIds, anIds.Length, true);
                PrintBatchClassValues(oDatabase, anIds);
            }
            finally
            {
                oDatabase.Close();
            }
            string strConfig = Path.Combine(Galtarix.RENLETEC.Configuration.AscentInfo.ServerPath, "Config", "ACConfig.xml");
            foreach (string strLine in File.ReadAllLines(strConfig).Where(l => l.Contains("<Replace ")))
                Console.WriteLine("rule: " + strLine.Trim());
            return 0;
        }

        [Command("substitution", "VALUE... | --xml XML | --has (008c: Substitution, XmlSubstitution, HasSubstitution through 038)")]
        static int SubstitutionText(string[] args)
        {
            IPathSubstitutions oSubstitutions = NewPathSubstitutionsCom();
            if (args.Length > 0 && args[0] == "--has")
                Console.WriteLine("HasSubstitution: " + oSubstitutions.HasSubstitution());
            else if (args.Length > 1 && args[0] == "--xml")
                Console.WriteLine(oSubstitutions.XmlSubstitution(args[1]));
            else
                foreach (string strValue in args)
                    Console.WriteLine(strValue + " => " + oSubstitutions.Substitution(strValue, strValue));
            return 0;
        }

        /// <summary>Runs oAction once on the first open form of type T, from the UI thread's modal loop.</summary>
        static void WhenDialogShown<T>(Action<T> oAction) where T : Form
        {
            Timer oTimer = new Timer { Interval = 200 };
            oTimer.Tick += (s, e) =>
            {
                T oForm = Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible);
                if (oForm == null) return;
                oTimer.Stop();
                oTimer.Dispose();
                oAction(oForm);
            };
            oTimer.Start();
        }

        /// <summary>Prints the values that substitution touches for the batch classes.</summary>
        static void PrintBatchClassValues(IKdoDatabase oDatabase, int[] anIds)
        {
            foreach (int nId in anIds)
            {
                PrintRows(oDatabase, nId, "SELECT 'BatchDef ' || BatchDefID || ' ImageDir', ImageDir FROM BatchDef WHERE BatchDefID = @id");
                PrintRows(oDatabase, nId, "SELECT 'ReleaseSetup ' || RelSetupID || ' ConnectString|ReleaseDir|TextFileDir|GaltarixPDFDir', " +
                    "ConnectString || '|' || ReleaseDir || '|' || TextFileDir || '|' || GaltarixPDFDir FROM ReleaseSetup WHERE BatchDefID = @id");
                PrintRows(oDatabase, nId, "SELECT 'CustomProperty ' || c.RelSetupID || ' ' || c.Name, c.Value FROM CustomProperty c " +
                    "JOIN ReleaseSetup r ON r.RelSetupID = c.RelSetupID WHERE r.BatchDefID = @id");
                PrintRows(oDatabase, nId, "SELECT 'ReleaseLink ' || l.RelSetupID || ' ' || l.Destination, l.Source FROM ReleaseLink l " +
                    "JOIN ReleaseSetup r ON r.RelSetupID = l.RelSetupID WHERE r.BatchDefID = @id");
            }
        }

        static void PrintRows(IKdoDatabase oDatabase, int nId, string strSQL)
        {
            KdoCommand oCommand = oDatabase.GetNewCommand(strSQL, CommandType.kdoCmdSQLText);
            oCommand.AddParameter("id", nId, 0);
            IKdoRecordset oRecordset = oCommand.OpenRecordset();
            for (; !oRecordset.EOF; oRecordset.MoveNext())
                Console.WriteLine(oRecordset.get_FieldValueString(0) + ": " + oRecordset.get_FieldValueString(1));
        }
    }
}
