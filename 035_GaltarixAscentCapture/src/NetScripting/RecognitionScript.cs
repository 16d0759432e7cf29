using System.Linq;
using System.Reflection;              // Obfuscation

using KFS = Galtarix.Capture.CaptureModule.InteropServices;

namespace Galtarix.AscentCapture.NetScripting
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
            // The handler receives a copy of the host's flag by reference, so whatever the last
            // subscriber leaves in it is what goes back; with no subscribers the host's own value
            // returns unchanged.
            bool bRequired = bImageFileRequired;

            // The null check covers a script that never subscribed; invoking a null event would
            // throw NullReferenceException.
            if (BatchLoading != null)
            {
                // Handlers run in subscription order and each sees the value the previous one
                // left, so a later handler can undo an earlier one.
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
            // No handler means nothing runs at unload; an exception thrown by a handler propagates
            // to the caller of this method.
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
            // The args object is built even with no subscribers, so the caller always gets back a
            // non-null result holding at least the values passed in.
            PreRecognitionEventArgs e = new PreRecognitionEventArgs(nConfidence, strImageFile, nRegistrationHorizBMU, nRegistrationVertBMU, bSaveAndSkip, strSearchText, strValue);

            if (RecognitionPreProcessing != null)
            {
                // Handlers change the settable properties of this shared instance in place; the
                // caller reads the edited values from the returned object.
                RecognitionPreProcessing(this, e);
            }

            // Read-only values such as ImageFile and SearchText come back exactly as passed in,
            // since nothing here can alter them.
            return e;
        }

        /// <summary>
        /// Used internally to raise the RecognitionPostProcessing event.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private PostRecognitionEventArgs RaiseRecognitionPostProcessinggEvent(int nConfidence, string strImageFile, int nRegistrationHorizBMU, int nRegistrationVertBMU, string strSearchText, string strValue)
        {
            // Unlike the pre-recognition args there is no save-and-skip flag here, so this event
            // cannot change it.
            PostRecognitionEventArgs e = new PostRecognitionEventArgs(nConfidence, strImageFile, nRegistrationHorizBMU, nRegistrationVertBMU, strSearchText, strValue);

            if (RecognitionPostProcessing != null)
            {
                // Handlers edit Confidence, registration values and Value on this one instance,
                // which is returned to the caller.
                RecognitionPostProcessing(this, e);
            }

            return e;
        }
     }
}
