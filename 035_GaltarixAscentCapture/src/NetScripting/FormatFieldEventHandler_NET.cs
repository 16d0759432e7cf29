namespace Galtarix.AscentCapture.NetScripting
{
    /// <summary>
    /// PURPOSE: this is the delegate used for the FormatField event within the C# script interface
    /// </summary>
    /// 
    public delegate void FormatFieldEventHandler(object sender, FormatFieldEventArgs e);
}
