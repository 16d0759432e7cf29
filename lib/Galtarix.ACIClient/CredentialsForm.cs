/*
 * Builds a fixed-size dialog entirely in code, with user and password boxes and OK and Cancel
 * buttons. The caller shows it modally and reads UserName and Password after ShowDialog returns
 * OK.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Galtarix.ACIClient
{
	/// <summary>Asks for the user name and password of a central site.</summary>
	public class CredentialsForm : Form
	{
		private readonly TextBox m_txtUserName = new TextBox { Name = "txtUserName", Location = new Point(100, 12), Width = 180 };
		/// <summary>
		/// UseSystemPasswordChar hides the typed characters behind the system password glyph.
		/// </summary>
		private readonly TextBox m_txtPassword = new TextBox { Name = "txtPassword", Location = new Point(100, 42), Width = 180, UseSystemPasswordChar = true };

		public CredentialsForm(string strSiteName)
		{
			Text = string.Format(Resources.Credentials, strSiteName);
			ClientSize = new Size(300, 110);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterScreen;
			// The buttons' DialogResult values close the dialog and set ShowDialog's return value,
			// so they need no click handlers.
			Button btnOK = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Location = new Point(124, 76) };
			Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(205, 76) };
			Controls.AddRange(new Control[] {
				new Label { Text = Resources.UserName, Location = new Point(10, 15), AutoSize = true }, m_txtUserName,
				new Label { Text = Resources.Password, Location = new Point(10, 45), AutoSize = true }, m_txtPassword, btnOK, btnCancel });
			// Enter presses OK and Escape presses Cancel.
			AcceptButton = btnOK;
			CancelButton = btnCancel;
		}

		public string UserName
		{
			get { return m_txtUserName.Text; }
		}

		public string Password
		{
			// Returns the text as typed, unmasked.
			get { return m_txtPassword.Text; }
		}
	}
}
