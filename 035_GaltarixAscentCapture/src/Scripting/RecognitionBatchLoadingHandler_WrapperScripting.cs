namespace Galtarix.AscentCapture.Scripting
{
    /// <summary>
    /// DESCRIPTION: This class is the delegate for the BatchLoading event
    /// </summary>

    public delegate void RecognitionBatchLoadingHandler(object sender, ref bool ImageFileRequired);
}
