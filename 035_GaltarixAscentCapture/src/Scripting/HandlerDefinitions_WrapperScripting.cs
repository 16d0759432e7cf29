/*
 * Declares the delegate signatures for batch, folder, document, field and recognition events. Each
 * takes the sender and a matching event-argument object. A handler reads the values passed in
 * through that object, and the raiser can read back whatever the handler changes on it.
 */
namespace Galtarix.AscentCapture.Scripting
{
    public delegate void BatchEventHandler(object sender, BatchEventArgs e);
    public delegate void PreFolderEventHandler(object sender, PreFolderEventArgs e);
	public delegate void PreDocumentEventHandler(object sender, PreDocumentEventArgs e);
	public delegate void PreFieldEventHandler(object sender, PreFieldEventArgs e);
	public delegate void PostFolderEventHandler(object sender, PostFolderEventArgs e);
	public delegate void PostDocumentEventHandler (object sender, PostDocumentEventArgs e);
	public delegate void PostFieldEventHandler(object sender, PostFieldEventArgs e);
	public delegate void PreRecognitionEventHandler(object sender, PreRecognitionEventArgs e);
	public delegate void PostRecognitionEventHandler(object sender, PostRecognitionEventArgs e);

	
}
