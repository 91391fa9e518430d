using System;
using System.Drawing;
using System.Windows.Forms;
using LicenseAttributes;
using Localization;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The wizard's message box: an icon, the message, the details (such as an exception's report)
	/// in a box under it when there are any, and the buttons asked for. Message and title may be
	/// text keys; given a licence session as context, the title starts with the product's name.
	/// </summary>
	internal sealed class MessageBoxEx : Form
	{
		public MessageBoxEx(string details, string message, string title, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, MessageSeverity severity, object context)
		{
			LicenseContext session = context as LicenseContext;
			Text = session == null ? Localizer.GetString(title) : session.Settings.Product + " - " + Localizer.GetString(title);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = MinimizeBox = ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(440, details == null ? 130 : 300);
			PictureBox picture = new PictureBox { Bounds = new Rectangle(12, 12, 32, 32), Image = IconOf(icon) };
			Label text = new Label { Bounds = new Rectangle(56, 12, 372, 70), Text = Localizer.GetString(message) };
			Controls.Add(picture);
			Controls.Add(text);
			if (details != null) Controls.Add(new TextBox { Bounds = new Rectangle(12, 88, 416, 160), Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Text = details });
			DialogResult[] results = ButtonsOf(buttons);
			for (int i = 0; i < results.Length; i++)
			{
				Button button = new Button { Text = results[i].ToString(), DialogResult = results[i], Size = new Size(80, 26) };
				button.Location = new Point(ClientSize.Width - 12 - (results.Length - i) * 86, ClientSize.Height - 38);
				Controls.Add(button);
				if (i == (int)defaultButton >> 8) AcceptButton = button;
				if (results[i] == DialogResult.Cancel || results.Length == 1) CancelButton = button;
			}
		}

		/// <summary>
		/// Drawn slightly see-through, over the blurred wizard.
		/// </summary>
		public bool TransparentStyle
		{
			get { return Opacity < 1; }
			set { Opacity = value ? 0.95 : 1; }
		}

		/// <summary>
		/// A box telling of exception: message, or else the exception's own, with the full report as
		/// its details, in the font of owner when there is one.
		/// </summary>
		public static MessageBoxEx CreateForException(Control owner, string message, Exception exception, string title, MessageSeverity severity, MessageBoxButtons buttons)
		{
			MessageBoxEx box = new MessageBoxEx(exception.ToString(), message ?? exception.Message, title ?? "UI_ErrorTitle", buttons, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, severity, null);
			if (owner != null) box.Font = owner.Font;
			return box;
		}

		public static void ShowExceptionOnly(Exception exception)
		{
			using (MessageBoxEx box = CreateForException(null, null, exception, null, MessageSeverity.Normal, MessageBoxButtons.OK))
			{
				box.ShowDialog();
			}
		}

		private static Image IconOf(MessageBoxIcon icon)
		{
			switch (icon)
			{
				case MessageBoxIcon.Error: return SystemIcons.Error.ToBitmap();
				case MessageBoxIcon.Warning: return SystemIcons.Warning.ToBitmap();
				case MessageBoxIcon.Question: return SystemIcons.Question.ToBitmap();
				case MessageBoxIcon.Information: return SystemIcons.Information.ToBitmap();
				default: return null;
			}
		}

		private static DialogResult[] ButtonsOf(MessageBoxButtons buttons)
		{
			switch (buttons)
			{
				case MessageBoxButtons.OKCancel: return new[] { DialogResult.OK, DialogResult.Cancel };
				case MessageBoxButtons.AbortRetryIgnore: return new[] { DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore };
				case MessageBoxButtons.YesNoCancel: return new[] { DialogResult.Yes, DialogResult.No, DialogResult.Cancel };
				case MessageBoxButtons.YesNo: return new[] { DialogResult.Yes, DialogResult.No };
				case MessageBoxButtons.RetryCancel: return new[] { DialogResult.Retry, DialogResult.Cancel };
				default: return new[] { DialogResult.OK };
			}
		}
	}
}
