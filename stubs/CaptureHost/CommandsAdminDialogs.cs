// Host side of part 009 (admin dialogs): the administration module opens the Credential
// Management dialog for batch classes with its admin session, and after an import carries the
// stored credentials over to the renamed batch classes.
using System;
using System.Linq;
using System.Windows.Forms;
using Galtarix.AbsDB;
using Galtarix.AdminDialogs;

namespace CaptureHost
{
    public static partial class Program
    {
        [Command("credentials", "[--clear-all] [--set 'TYPE|USER=NEWUSER:PASSWORD']... [--cancel | --interactive] BATCHDEFID... (009a)")]
        static int Credentials(string[] args)
        {
            var aSets = args.Select((a, i) => a == "--set" ? args[i + 1] : null).Where(s => s != null).ToList();
            int[] anIds = args.Where((a, i) => !a.StartsWith("--") && (i == 0 || args[i - 1] != "--set")).Select(int.Parse).ToArray();
            AbsAdminSession oSession = new AbsAdminSessionClass();
            using (CredentialManagementForm oForm = new CredentialManagementForm())
            {
                bool bShow = oForm.InitDialog(oSession, anIds, anIds.Length, args.Contains("--clear-all"));
                Console.WriteLine("InitDialog: " + bShow);
                if (!bShow) return 0;
                if (!args.Contains("--interactive"))
                {
                    WhenDialogShown<CredentialManagementForm>(oShown =>
                    {
                        foreach (DataGridViewRow oRow in CredentialRows(oShown))
                        {
                            string strKey = oRow.Cells[0].Value + "|" + oRow.Cells[5].Value;
                            foreach (string strSet in aSets.Where(s => s.StartsWith(strKey + "=")))
                            {
                                string[] astrNew = strSet.Substring(strKey.Length + 1).Split(new[] { ':' }, 2);
                                oRow.Cells[1].Value = astrNew[0];
                                oRow.Cells[2].Value = oRow.Cells[3].Value = astrNew.Length > 1 ? astrNew[1] : "";
                            }
                        }
                        ((Button)oShown.Controls.Find(args.Contains("--cancel") ? "btnCancel" : "btnApply", true)[0]).PerformClick();
                    });
                }
                PrintCredentialRows("before", oForm);
                Console.WriteLine("ShowDialog: " + oForm.ShowDialog());
            }
            using (CredentialManagementForm oForm = new CredentialManagementForm())
            {
                oForm.InitDialog(oSession, anIds, anIds.Length, false);
                PrintCredentialRows("after", oForm);
            }
            return 0;
        }

        [Command("credentials-carry", "BATCHDEFID=OLDNAME... (009b: credentials stored under the old names go to the renamed batch classes)")]
        static int CredentialsCarry(string[] args)
        {
            int[] anIds = args.Select(a => int.Parse(a.Substring(0, a.IndexOf('=')))).ToArray();
            string[] astrOldNames = args.Select(a => a.Substring(a.IndexOf('=') + 1)).ToArray();
            AbsAdminSession oSession = new AbsAdminSessionClass();
            using (CredentialManagementForm oForm = new CredentialManagementForm())
            {
                oForm.DoExportCredentials(oSession, anIds, astrOldNames, anIds.Length);
                Console.WriteLine("DoExportCredentials: " + string.Join(", ", args));
            }
            using (CredentialManagementForm oForm = new CredentialManagementForm())
            {
                oForm.InitDialog(oSession, anIds, anIds.Length, false);
                PrintCredentialRows("after", oForm);
            }
            return 0;
        }

        static DataGridViewRow[] CredentialRows(CredentialManagementForm oForm)
        {
            return ((DataGridView)oForm.Controls.Find("dataGridViewReleaseSetup", true)[0]).Rows.Cast<DataGridViewRow>().ToArray();
        }

        static void PrintCredentialRows(string strWhen, CredentialManagementForm oForm)
        {
            foreach (DataGridViewRow oRow in CredentialRows(oForm))
                Console.WriteLine(strWhen + ": " + oRow.Cells[0].Value + " | " + oRow.Cells[1].Value);
        }
    }
}
