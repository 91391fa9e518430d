using System;
using System.Diagnostics;
using System.Windows.Forms;
using DeployLX.Licensing.v5;

namespace LimitEvents
{
	/// <summary>
	/// Hands addresses to the user's browser or mail program, and text to the clipboard.
	/// </summary>
	internal static class ClipboardHelper
	{
		/// <summary>
		/// Opens address (a web page or a mailto:) with the program the system has for it, on Unix the
		/// desktop's handler xdg-open (Mono's own shell start does not find it); when that fails, the
		/// error is shown if showErrors is set, and it returns false.
		/// </summary>
		public static bool OpenUrl(string address, bool showErrors)
		{
			try
			{
				if (Environment.OSVersion.Platform == PlatformID.Unix) Process.Start(new ProcessStartInfo("xdg-open", "\"" + address + "\"") { UseShellExecute = false });
				else Process.Start(address);
				return true;
			}
			catch (Exception ex)
			{
				if (showErrors) MessageBoxEx.ShowExceptionOnly(ex);
				return false;
			}
		}

		public static void OpenAddress(string address, bool showErrors) { OpenUrl(address, showErrors); }

		public static void CopyToClipboard(string format, string text)
		{
			Clipboard.SetData(format, text);
		}
	}
}
