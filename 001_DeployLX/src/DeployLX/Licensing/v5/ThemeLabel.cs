using System;
using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A label the wizard themes: it takes the wizard font its ThemeFont names and the first of its
	/// colour names the theme has. With a link address it shows the hand cursor.
	/// </summary>
	internal class ThemeLabel : Label
	{
		private ThemeFont themeFont;
		private string[] colorNames;
		private string linkUrl;

		public ThemeFont GetThemeFont() { return this.themeFont; }

		public void SetThemeFont(ThemeFont font) { this.themeFont = font; }

		public void method_3(ThemeFont font) { SetThemeFont(font); }

		public string[] GetColorNames() { return this.colorNames; }

		public void SetColorNames(string[] names) { this.colorNames = names; }

		public void method_1(string[] names) { SetColorNames(names); }

		/// <summary>
		/// The colour name tried first, or null.
		/// </summary>
		public string method_0()
		{
			return this.colorNames == null || this.colorNames.Length == 0 ? null : this.colorNames[0];
		}

		public void SetLinkUrl(string url)
		{
			this.linkUrl = url;
			Cursor = url == null ? Cursors.Default : Cursors.Hand;
		}

		public void method_10(string url) { SetLinkUrl(url); }

		public string method_9() { return this.linkUrl; }

		public void method_11(EventHandler handler) { Click += handler; }
	}
}
