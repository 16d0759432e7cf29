// The SDK's example workflow agent, configured on the sample batch class "Invoices" (db/019_workflow.sql).
// When a batch leaves recognition it reads the threshold that 021's setup stored in the batch
// class ("Galtarix.ACWFSample.NET.Confidence"; negative: always validate manually) and the
// confidence that recognition stored in the batch; a batch at or above the threshold skips
// validation and goes to export on the central site.
using System.Runtime.InteropServices;
using Galtarix.Capture.SDK.Data;
using Galtarix.Capture.SDK.Workflow;

namespace CaptureHost
{
    [ProgId("CaptureHost.SampleWorkflowAgent")]
    public class SampleWorkflowAgent : IACWorkflowAgent
    {
        public const string ThresholdName = "Galtarix.ACWFSample.NET.Confidence";
        public const string ConfidenceName = "Galtarix.ACWFSample.NET.BatchConfidence";
        public const string RouteName = "Galtarix.ACWFSample.NET.Route";

        public void ProcessWorkflow(ref IACWorkflowData oWorkflowData)
        {
            if (oWorkflowData.CurrentModule?.ID != "fp.exe") return;
            IACDataElement oThreshold = oWorkflowData.ExtractSetupACDataElement(0).FindChildElementByName("BatchClassCustomStorageStrings")
                ?.FindChildElementByAttribute("BatchClassCustomStorageString", "Name", ThresholdName);
            if (oThreshold == null) return;

            int nThreshold = int.Parse(oThreshold["Value"]);
            if (!int.TryParse(oWorkflowData[ConfidenceName], out int nConfidence))
            {
                oWorkflowData.NextState = oWorkflowData.PossibleStates["Error"];
                oWorkflowData.ErrorCode = 1;
                oWorkflowData.ErrorText = "The batch has no recognition confidence.";
                return;
            }
            bool bSkip = nThreshold >= 0 && nConfidence >= nThreshold;
            oWorkflowData.NextState = oWorkflowData.PossibleStates["Ready"];
            oWorkflowData.NextModule = oWorkflowData.PossibleModules[bSkip ? "release.exe" : "index.exe"];
            if (bSkip) oWorkflowData.NextSite = oWorkflowData.AvailableRemoteSites.CentralSite;
            oWorkflowData[RouteName] = bSkip ? "skip validation" : "validate";
        }
    }
}
