using System;
using System.Drawing;
using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A label the wizard themes: it takes the wizard font its ThemeFont names and the first of its
	/// colour names the theme has. With a link address it shows the hand cursor. Its image stands left
	/// of the text, which moves over to make room for it.
	/// </summary>
	internal class ThemeLabel : Label
	{
		private ThemeFont themeFont;
		private string[] colorNames;
		private string linkUrl;
		private Image image;

		public new Image Image
		{
			get { return this.image; }
			set
			{
				this.image = value;
				Padding = new Padding(value == null ? 0 : value.Width + 4, Padding.Top, Padding.Right, Padding.Bottom);
				Invalidate();
			}
		}

		/// <summary>
		/// The image beside the first line of text aligned to the top, else in the middle.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			if (this.image != null) e.Graphics.DrawImage(this.image, 0, Math.Max(0, ((int)TextAlign < 0x10 ? Font.Height : Height) - this.image.Height) / 2, this.image.Width, this.image.Height);
			base.OnPaint(e);
		}

		public ThemeFont GetThemeFont() { return this.themeFont; }

		public void SetThemeFont(ThemeFont font) { this.themeFont = font; }

		public string[] GetColorNames() { return this.colorNames; }

		public void SetColorNames(string[] names) { this.colorNames = names; }

		/// <summary>
		/// The colour name tried first, or null.
		/// </summary>
		public string GetFirstColorName()
		{
			return this.colorNames == null || this.colorNames.Length == 0 ? null : this.colorNames[0];
		}

		public void SetLinkUrl(string url)
		{
			this.linkUrl = url;
			Cursor = url == null ? Cursors.Default : Cursors.Hand;
		}

		public string GetLinkUrl() { return this.linkUrl; }

		public void AddClickHandler(EventHandler handler) { Click += handler; }
	}
}
