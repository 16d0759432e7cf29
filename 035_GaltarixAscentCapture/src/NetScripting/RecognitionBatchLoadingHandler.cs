namespace Galtarix.AscentCapture.NetScripting
{
    /// <summary>
    /// DESCRIPTION: This class is the delegate for the BatchLoading event
    /// </summary>

    public delegate void RecognitionBatchLoadingHandler(object sender, ref bool ImageFileRequired);
}
