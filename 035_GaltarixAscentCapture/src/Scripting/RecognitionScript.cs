using System.Linq;
using System.Reflection;              // Obfuscation

using ASCAPIS = Galtarix.AscentCaptureModule;

namespace Galtarix.AscentCapture.Scripting
{
    /// <summary>
    /// This class is the base class for all Recognition scripts. 
    /// </summary>
    public abstract class RecognitionScript  
    { 
        /// <summary>
        /// This event fires when Recognition Server loads the batch into its memory. It 
        /// provides the RecognitionScript with an opportunity to set the value of the 
        /// property that tells Recognition whether an image file is required for recognition.
        /// </summary>
        public event RecognitionBatchLoadingHandler BatchLoading;

        /// <summary>
        /// This event fires when Recognition Server is ready to release the batch from 
        /// its memory. It provides the RecognitionScript with an opportunity to free up 
        /// any memory it was using.
        /// </summary>
        public event RecognitionBatchUnloadingHandler BatchUnloading;

        /// <summary>
        /// This event fires after Recognition Server has completed its recognition activities. 
        /// It provides the RecognitionScript with an opportunity to examine the engine 
        /// properties, confidence level, image-file name, registration mark values, and 
        /// anything else before accepting it. If the results are not acceptable, then the 
        /// RecognitionScript can force Recognition Server to recognize again, using its 
        /// modified values.
        /// </summary>
        public event PostRecognitionEventHandler RecognitionPostProcessing;

        /// <summary>
        /// This event fires before Recognition Server begins the recognition process. It 
        /// tells the RecognitionScript the values of the engine properties, confidence level, 
        /// image file name, registration mark values, and anything else about the document 
        /// and allows the RecognitionScript to modify any of these values. Once this event 
        /// has completed, the RecognitionScript must wait for Recognition Server recognize 
        /// the document. 
        /// </summary>
        public event PreRecognitionEventHandler RecognitionPreProcessing;

        /// <summary>
        /// Used internally to raise the BatchLoading event.
        /// </summary>
        /// <param name="bImageFileRequired">True if an image file is required by the script, False if not.</param>
        [Obfuscation(Exclude = true)]
        private bool RaiseBatchLoadingEvent(bool bImageFileRequired)
        {
            // The flag goes to handlers by reference, so the last subscriber's value wins; with no
            // subscribers the host's value returns unchanged.
            bool bRequired = bImageFileRequired;

            // A script that never subscribed leaves the event null, and calling it would throw
            // NullReferenceException.
            if (BatchLoading != null)
            {
                // Each handler sees the value the previous one left, so order of subscription
                // decides the outcome.
                BatchLoading(this, ref bRequired);
            }
            return bRequired;
        }

        /// <summary>
        /// Used internally to raise the BatchUnloading event.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private void RaiseBatchUnloadingEvent()
        {
            // With no handler nothing happens; an exception from a handler propagates to the
            // caller.
            if (BatchUnloading != null)
            {
                BatchUnloading(this);
            }
        }

        /// <summary>
        /// Used internally to raise the RecognitionPreProcessing event.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private PreRecognitionEventArgs RaiseRecognitionPreProcessingEvent(int nConfidence, string strImageFile, int nRegistrationHorizBMU, int nRegistrationVertBMU, bool bSaveAndSkip, string strSearchText, string strValue)
        {
            // Always built, so the caller gets a non-null result even when no script subscribed.
            PreRecognitionEventArgs e = new PreRecognitionEventArgs(nConfidence, strImageFile, nRegistrationHorizBMU, nRegistrationVertBMU, bSaveAndSkip, strSearchText, strValue);

            if (RecognitionPreProcessing != null)
            {
                // Handlers edit the settable properties of this instance in place, and the caller
                // reads them back from the return value.
                RecognitionPreProcessing(this, e);
            }

            // ImageFile and SearchText return as passed in because they have no setters.
            return e;
        }

        /// <summary>
        /// Used internally to raise the RecognitionPostProcessing event.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private PostRecognitionEventArgs RaiseRecognitionPostProcessinggEvent(int nConfidence, string strImageFile, int nRegistrationHorizBMU, int nRegistrationVertBMU, string strSearchText, string strValue)
        {
            // No save-and-skip flag exists on the post-recognition args, so handlers cannot change
            // it here.
            PostRecognitionEventArgs e = new PostRecognitionEventArgs(nConfidence, strImageFile, nRegistrationHorizBMU, nRegistrationVertBMU, strSearchText, strValue);

            if (RecognitionPostProcessing != null)
            {
                // Changes to Confidence, registration values or Value made by handlers reach the
                // caller through the returned instance.
                RecognitionPostProcessing(this, e);
            }

            return e;
        }
     }
}
