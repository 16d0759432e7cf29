namespace Galtarix.BatchFilter
{
	using System.Text.RegularExpressions;

	/// 
	/// Helpers shared by the batch filter classes.
	/// 
	public static class BatchFilterUtility
	{
		/// 
		/// Removes an accelerator written the localized way, as a letter or digit in parentheses
		/// after the text ("(N)" once the '&' is stripped), so the text is the bare name.
		/// 
		public static string ReplaceLocalizedAccelerator(string strText)
		{
			return Regex.Replace(strText, @"\s*\([A-Za-z0-9]\)", "").Trim();
		}
	}
}
