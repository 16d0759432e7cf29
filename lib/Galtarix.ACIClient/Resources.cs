/*
 * Fixed English texts that the client logs, reports or shows in the dialog; nothing here is looked
 * up per culture.
 */
namespace Galtarix.ACIClient
{
	/// <summary>The texts the client logs and reports.</summary>
	internal static class Resources
	{
		public const string NoCentralSite = "No central site is set for this remote site.";
		/// <summary>
		/// {0} is the batch ID that was not found.
		/// </summary>
		public const string NoBatch = "Batch {0} is not at this site.";
		public const string GettingClasses = "Getting batch classes...";
		public const string DownloadingBatches = "Downloading batches...";
		public const string SendingBatch = "Sending batch {0}...";
		/// <summary>
		/// Upload fills {0} with the batch name and {1} with the central site's name.
		/// </summary>
		public const string BatchSent = "Batch {0} sent to {1}.";
		/// <summary>
		/// {0} is the count received and {1} the central site's name.
		/// </summary>
		public const string ClassesReceived = "{0} batch classes received from {1}.";
		public const string BatchesReceived = "{0} batches received from {1}.";
		/// <summary>
		/// {0} is the number of batches sent minus the number already reported.
		/// </summary>
		public const string VolumeReported = "Volume reported: {0} batches.";
		public const string AdminSynchronized = "Admin data synchronized (revision {0}).";
		public const string Credentials = "Credentials for {0}";
		public const string UserName = "User name:";
		public const string Password = "Password:";
	}
}
