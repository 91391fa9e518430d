using System;
using System.Drawing;
using System.Net;
using System.Windows.Forms;
using Localization;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The proxy settings the library's web requests go through: an address, and a user name and
	/// password when the proxy asks for them. OK makes them the default proxy of the process.
	/// </summary>
	internal sealed class ProxyForm : Form
	{
		/// <summary>
		/// Set once the form has been scaled to the screen.
		/// </summary>
		public bool Scaled;

		private readonly TextBox address = new TextBox();
		private readonly TextBox user = new TextBox();
		private readonly TextBox password = new TextBox { UseSystemPasswordChar = true };

		/// <summary>
		/// proxy is not read (the only caller passes null); notice is shown at the top.
		/// </summary>
		public ProxyForm(object proxy, string notice)
		{
			Text = Localizer.GetString("UI_ProxySettings");
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = MinimizeBox = ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(360, 190);
			Controls.Add(new Label { Bounds = new Rectangle(12, 10, 336, 40), Text = Localizer.GetString(notice) });
			string[] names = { "UI_ProxyAddress", "UI_ProxyUser", "UI_ProxyPassword" };
			TextBox[] boxes = { this.address, this.user, this.password };
			for (int i = 0; i < boxes.Length; i++)
			{
				Controls.Add(new Label { Bounds = new Rectangle(12, 58 + i * 30, 100, 22), Text = Localizer.GetString(names[i]) });
				boxes[i].Bounds = new Rectangle(116, 56 + i * 30, 232, 22);
				Controls.Add(boxes[i]);
			}
			Button ok = new Button { Text = Localizer.GetString("UI_OK"), Bounds = new Rectangle(182, 152, 80, 26) };
			Button cancel = new Button { Text = Localizer.GetString("UI_Cancel"), DialogResult = DialogResult.Cancel, Bounds = new Rectangle(268, 152, 80, 26) };
			ok.Click += new EventHandler(OnOk);
			Controls.Add(ok);
			Controls.Add(cancel);
			AcceptButton = ok;
			CancelButton = cancel;
		}

		private void OnOk(object sender, EventArgs e)
		{
			WebProxy proxy = this.address.Text.Length == 0 ? new WebProxy() : new WebProxy(this.address.Text);
			if (this.user.Text.Length > 0) proxy.Credentials = new NetworkCredential(this.user.Text, this.password.Text);
			WebRequest.DefaultWebProxy = proxy;
			DialogResult = DialogResult.OK;
		}
	}
}
