using System.Windows.Forms;
using Lookup;

namespace Localization
{
	internal static class Localizer
	{
		private static readonly ResourceLookup messages = new ResourceLookup("DeployLX.Licensing.v5");

		/// <summary>
		/// The library's message text for key, formatted with args; a leading '#' marks a key and is
		/// dropped. An unknown key comes back as it is, null as null.
		/// </summary>
		public static string GetResString(string key, params object[] args)
		{
			if (key == null) return null;
			return messages.GetString(key.StartsWith("#") ? key.Substring(1) : key, true, args);
		}

		public static string GetString(string key) { return GetResString(key); }

		public static string GetMessage(string key, params object[] args) { return GetResString(key, args); }

		public static string Format(string key, params object[] args) { return GetResString(key, args); }

		public static string smethod_0(string key, params object[] args) { return GetResString(key, args); }

		/// <summary>
		/// Replaces each "#key" text of control, and of the controls in it when recursive is set,
		/// with the key's text.
		/// </summary>
		public static void LocalizeControl(Control control, bool recursive)
		{
			if (control.Text != null && control.Text.StartsWith("#")) control.Text = GetResString(control.Text);
			if (!recursive) return;
			foreach (Control child in control.Controls) LocalizeControl(child, true);
		}
	}
}
