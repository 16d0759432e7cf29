using System;
using System.Runtime.InteropServices;
using Galtarix.AscentCapture.CaptureDataObjectsCom;
using Galtarix.Capture.ReportingCom.Interfaces;
using Galtarix.Capture.SDK.Workflow;
using Galtarix.IKdoLib;
using Microsoft.VisualBasic;

namespace Galtarix.Capture.ACWFLib
{
    /// <summary>
    /// Runs the workflow agents of a batch's class when the batch closes and hands back the
    /// routing they chose.
    /// </summary>
    public class ACWorkflowController
    {
        private bool m_bDisposed;

        /// <summary>
        /// Loads each agent configured for the batch's class (table BatchClassWorkflowAgent, in
        /// sequence) by its ProgId and runs its ProcessWorkflow on the batch's workflow data. The
        /// first agent that fails stops the run: its error code and text are returned.
        /// </summary>
        public void InvokeWorkflowAgents_v3(ref KdoDatabase oBatchDatabase, int lBatchID, bool bProcessChange, int lCurrentProcess,
            bool bIsMonitoringEnabled, ref int lNextState, ref int lNextQueue, ref int lNextProcess, ref string strNextSiteGuid,
            ref string strNextSiteName, ref int lBatchType, ref int lErrorCode, ref string strErrorText,
            ref IKdoRecordsetArray recordsetArray, IBatchEditSession reportingEditSession)
        {
            if (m_bDisposed) throw new ObjectDisposedException(nameof(ACWorkflowController));
            IACWorkflowData oData = ACWorkflowData.Load(oBatchDatabase, lBatchID, bProcessChange, lCurrentProcess, out int nBatchClassID);
            try
            {
                for (IKdoRecordset oAgent = ACWorkflowData.Query(oBatchDatabase, "procWFGetAgents", "BatchClassID", nBatchClassID); !oAgent.EOF; oAgent.MoveNext())
                {
                    string strProgID = oAgent.get_FieldValueString("ProgID");
                    try
                    {
                        IACWorkflowAgent oWorkflowAgent = (IACWorkflowAgent)Interaction.CreateObject(strProgID);
                        oWorkflowAgent.ProcessWorkflow(ref oData);
                    }
                    catch (Exception ex)
                    {
                        oData.ErrorCode = Marshal.GetHRForException(ex);
                        oData.ErrorText = strProgID + ": " + ex.Message;
                        break;
                    }
                }
                ((ACWorkflowData)oData).Save(oBatchDatabase);

                lNextState = oData.NextState?.StateID ?? 0;
                lNextQueue = oData.NextModule?.QueueID ?? 0;
                lNextProcess = oData.NextModule?.ProcessID ?? 0;
                strNextSiteGuid = oData.NextSite?.SiteGUID ?? "";
                strNextSiteName = oData.NextSite?.Name ?? "";
                lBatchType = oData.BatchType;
                lErrorCode = oData.ErrorCode;
                strErrorText = oData.ErrorText ?? "";
            }
            finally
            {
                oData.Dispose();
            }
        }

        public void Dispose()
        {
            m_bDisposed = true;
        }
    }
}
