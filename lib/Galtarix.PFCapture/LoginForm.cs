/*
 * Builds a fixed login dialog whose OK and Cancel buttons set its DialogResult, and after
 * ShowDialog the caller reads UserID and Password. The form can be shown again with its entries
 * kept, so the user can correct them.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Galtarix.PFCapture
{
  /// <summary>The login dialog: user ID and password, OK or Cancel.</summary>
  internal class LoginForm : Form
  {
    private readonly TextBox txtUserID = new TextBox { Name = "txtUserID", Location = new Point(90, 12), Width = 180 };
    /// <summary>
    /// Typed characters show as the system password character.
    /// </summary>
    private readonly TextBox txtPassword = new TextBox { Name = "txtPassword", Location = new Point(90, 40), Width = 180, UseSystemPasswordChar = true };
    private readonly Button btnOK = new Button { Name = "btnOK", Text = "OK", Location = new Point(114, 74), DialogResult = DialogResult.OK };
    private readonly Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", Location = new Point(195, 74), DialogResult = DialogResult.Cancel };

    public LoginForm(string strTitle, string strUserID)
    {
      Name = "LoginForm";
      // No title gives "Login", and a title T gives "T - Login".
      Text = string.IsNullOrEmpty(strTitle) ? "Login" : strTitle + " - Login";
      FormBorderStyle = FormBorderStyle.FixedDialog;
      MaximizeBox = MinimizeBox = false;
      StartPosition = FormStartPosition.CenterScreen;
      ClientSize = new Size(285, 110);
      txtUserID.Text = strUserID;
      Controls.Add(new Label { Text = "User ID:", Location = new Point(12, 15), AutoSize = true });
      Controls.Add(new Label { Text = "Password:", Location = new Point(12, 43), AutoSize = true });
      Controls.AddRange(new Control[] { txtUserID, txtPassword, btnOK, btnCancel });
      AcceptButton = btnOK;
      CancelButton = btnCancel;
      // When the form is first displayed, focus goes to the user ID box if it is empty and to the
      // password box otherwise.
      Shown += (s, e) => (txtUserID.Text.Length == 0 ? txtUserID : txtPassword).Focus();
    }

    public string UserID
    {
      get { return txtUserID.Text; }
    }

    public string Password
    {
      get { return txtPassword.Text; }
    }
  }
}
