/*
 * A fixed dialog centered on screen; Caption, Heading and Message write straight through to the
 * window title and the two labels, and OK, which Enter also presses, closes it with
 * DialogResult.OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Galtarix.ACService.Utility
{
	/// <summary>
	/// The service installers' message box: a caption, a heading telling whether it is an error
	/// or a warning, the message and an OK button.
	/// </summary>
	public class ResourceMessageForm : Form
	{
		public enum MsgTypeEnum
		{
			msgError,
			msgWarning
		}

		private Label m_lblHeading;
		private Label m_lblMessage;
		private Button m_btnOK;

		public ResourceMessageForm()
		{
			InitializeComponent();
		}

		public string Caption
		{
			get { return Text; }
			set { Text = value; }
		}

		public string Heading
		{
			get { return m_lblHeading.Text; }
			set { m_lblHeading.Text = value; }
		}

		public string Message
		{
			get { return m_lblMessage.Text; }
			set { m_lblMessage.Text = value; }
		}

		/// <summary>
		/// The labels span 12 to 372 of the 384-pixel client width, and the OK button's right edge
		/// (297 + 75) lines up with them.
		/// </summary>
		private void InitializeComponent()
		{
			m_lblHeading = new Label();
			m_lblMessage = new Label();
			m_btnOK = new Button();
			SuspendLayout();
			m_lblHeading.Font = new Font(Font, FontStyle.Bold);
			m_lblHeading.Location = new Point(12, 12);
			m_lblHeading.Size = new Size(360, 20);
			m_lblMessage.Location = new Point(12, 40);
			m_lblMessage.Size = new Size(360, 80);
			m_btnOK.DialogResult = DialogResult.OK;
			m_btnOK.Location = new Point(297, 128);
			m_btnOK.Size = new Size(75, 23);
			m_btnOK.Text = "OK";
			AcceptButton = m_btnOK;
			ClientSize = new Size(384, 163);
			Controls.AddRange(new Control[] { m_lblHeading, m_lblMessage, m_btnOK });
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			StartPosition = FormStartPosition.CenterScreen;
			ResumeLayout(false);
		}
	}
}
