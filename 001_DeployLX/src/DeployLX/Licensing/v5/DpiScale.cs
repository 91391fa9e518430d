using System;
using System.Drawing;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The screen's scale against the 96 DPI the pages are laid out at.
	/// </summary>
	internal static class DpiScale
	{
		public static readonly SizeF Factor = Measure();

		private static SizeF Measure()
		{
			try
			{
				using (Graphics screen = Graphics.FromHwnd(IntPtr.Zero))
				{
					return new SizeF(screen.DpiX / 96f, screen.DpiY / 96f);
				}
			}
			catch (Exception)
			{
				return new SizeF(1f, 1f);
			}
		}
	}
}
