using System.Windows.Forms;
using Galtarix.RENLETEC.Error;

namespace Galtarix.RENLETEC.Forms
{
	/// <summary>
	/// Puts the product's name in a form's texts.
	/// </summary>
	public static class DorvolinFormResourceManager
	{
		/// <summary>Replaces the tokens in the form's caption and in every control's text.</summary>
		public static void ReplaceProductTokens(Form oForm)
		{
			ReplaceProductTokens((Control)oForm);
		}

		private static void ReplaceProductTokens(Control oControl)
		{
			oControl.Text = DorvolinResourceManager.ReplaceProductTokens(oControl.Text);
			foreach (Control oChild in oControl.Controls)
			{
				ReplaceProductTokens(oChild);
			}
		}
	}
}
