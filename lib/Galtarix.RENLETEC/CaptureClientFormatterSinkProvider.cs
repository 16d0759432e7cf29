/*
 * Supplies the client formatter sinks of a remoting channel by passing every call to one wrapped
 * BinaryClientFormatterSinkProvider, so messages are sent in binary form.
 */
using System.Runtime.Remoting.Channels;

namespace Galtarix.RENLETEC.Remoting
{
	/// <summary>
	/// The client formatter of the suite's remoting channels: binary messages.
	/// </summary>
	public class CaptureClientFormatterSinkProvider : IClientChannelSinkProvider
	{
		private readonly BinaryClientFormatterSinkProvider m_oProvider = new BinaryClientFormatterSinkProvider();

		/// <summary>
		/// Reads and writes the wrapped provider's own Next, so the rest of the sink chain is set
		/// up on the provider that actually creates the sinks.
		/// </summary>
		public IClientChannelSinkProvider Next
		{
			get { return m_oProvider.Next; }
			set { m_oProvider.Next = value; }
		}

		public IClientChannelSink CreateSink(IChannelSender channel, string url, object remoteChannelData)
		{
			return m_oProvider.CreateSink(channel, url, remoteChannelData);
		}
	}
}
