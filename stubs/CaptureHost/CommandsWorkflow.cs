// Host side of parts 019 (Galtarix.Capture.ACWFLibCom) and 039 (workflow SDK): a capture module
// closes a batch, so it creates the workflow controller by ProgId and invokes the batch class's
// workflow agents on its open batch database; it prints the routing that came back.
using System;
using Galtarix.AscentCapture.CaptureDataObjectsCom;
using Galtarix.Capture.ACWFLibCom;
using Galtarix.IKdoLib;
using Microsoft.VisualBasic;

namespace CaptureHost
{
    public static partial class Program
    {
        [Command("workflow-invoke", "BATCHID PROCESSID [confidence]: close a batch in a process; its class's workflow agents route it (019a-b)")]
        static int WorkflowInvoke(string[] args)
        {
            int nBatchID = int.Parse(args[0]), nProcessID = int.Parse(args[1]);
            KdoDatabase oDatabase = new KdoDatabaseClass();
            oDatabase.Open();
            try
            {
                if (args.Length > 2)
                {
                    // What the recognition module stores in the batch before it closes it.
                    KdoCommand oStore = oDatabase.GetNewCommand("procWFSetBatchStorage", CommandType.kdoCmdStoredProcedure);
                    oStore.AddParameter("BatchID", nBatchID, 0);
                    oStore.AddParameter("Name", SampleWorkflowAgent.ConfidenceName, 0);
                    oStore.AddParameter("Value", args[2], 0);
                    oStore.Execute(false);
                }
                var oController = (IACWorkflowController)Interaction.CreateObject("Galtarix.Capture.ACWFLibCom.ACWorkflowController");
                int nState = 0, nQueue = 0, nProcess = 0, nBatchType = 0, nError = 0;
                string strSiteGuid = "", strSiteName = "", strError = "";
                IKdoRecordsetArray oRecordsets = new KdoRecordsetArray();
                oController.InvokeWorkflowAgents_v3(ref oDatabase, nBatchID, true, nProcessID, false, ref nState, ref nQueue, ref nProcess,
                    ref strSiteGuid, ref strSiteName, ref nBatchType, ref nError, ref strError, ref oRecordsets, null);
                oController.Dispose();
                Console.WriteLine("NextState=" + nState + " NextQueue=" + nQueue + " NextProcess=" + nProcess);
                Console.WriteLine("NextSite=" + strSiteName + " " + strSiteGuid + " BatchType=" + nBatchType);
                Console.WriteLine("Error=" + nError + " " + strError);
                KdoCommand oRead = oDatabase.GetNewCommand("procWFGetBatchStorage", CommandType.kdoCmdStoredProcedure);
                oRead.AddParameter("BatchID", nBatchID, 0);
                IKdoRecordset oStorage = oRead.OpenRecordset();
                for (; !oStorage.EOF; oStorage.MoveNext())
                    Console.WriteLine("Batch storage: " + oStorage.get_FieldValueString("Name") + "=" + oStorage.get_FieldValueString("Value"));
            }
            finally
            {
                oDatabase.Close();
            }
            return 0;
        }
    }
}
