using System;
using System.Drawing;
using System.Windows.Forms;
using App.Collections;
using LimitEvents;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A page of text with OK, such as a notice or the licence agreement, and a link under it that
	/// opens in the browser: the link given, or the text itself when it is a web address.
	/// </summary>
	internal sealed class InfoPanel : Control3
	{
		private readonly ThemeLabel link = new ThemeLabel();

		public InfoPanel(string text, Uri link) : base(null)
		{
			if (link == null && Uri.IsWellFormedUriString(text, UriKind.Absolute)) link = new Uri(text);
			ThemeLabel message = new ThemeLabel();
			message.Text = text;
			message.SetThemeFont(ThemeFont.Medium);
			message.BackColor = Color.Transparent;
			message.SetBounds(24, 24, 636, 300);
			Controls.Add(message);
			if (link == null) return;
			this.link.Text = link.ToString();
			this.link.SetLinkUrl(link.ToString());
			this.link.BackColor = Color.Transparent;
			this.link.SetBounds(24, 332, 636, 24);
			this.link.Click += new EventHandler(OnLinkClicked);
			Controls.Add(this.link);
		}

		protected internal override void InitializePanel()
		{
			Button ok = CreateDefaultButton("#UI_OK");
			ok.Click += new EventHandler(OnOkClicked);
			HostForm.AcceptButton = ok;
		}

		private void OnLinkClicked(object sender, EventArgs e)
		{
			ClipboardHelper.OpenUrl(this.link.GetLinkUrl(), true);
		}

		private void OnOkClicked(object sender, EventArgs e)
		{
			RequestTransition(ActivationChoice.Success);
		}
	}
}
