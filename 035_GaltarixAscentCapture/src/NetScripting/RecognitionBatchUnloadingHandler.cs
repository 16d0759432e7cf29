namespace Galtarix.AscentCapture.NetScripting
{
    /// <summary>
    /// DESCRIPTION: This class is the delegate for the BatchUnloading event
    /// </summary>

    public delegate void RecognitionBatchUnloadingHandler(object sender);
}
