/*
 * Each getter returns the matching ImageResources member directly, so callers share whatever that
 * class holds; GetFormIcon alone yields an Icon rather than an Image.
 */
using System.Drawing;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The images of the wizard's pages and windows (ImageResources).
	/// </summary>
	internal static class IconLibrary
	{
		public static Icon GetFormIcon() { return ImageResources.FormIcon; }

		public static Image GetHelpIcon() { return ImageResources.HelpIcon; }

		/// <summary>
		/// Gives the same PageIcon as GetPageIcon, so the licence agreement page shows the ordinary
		/// page image.
		/// </summary>
		public static Image GetLicenseAgreementIcon() { return ImageResources.PageIcon; }

		public static Image GetErrorIcon() { return ImageResources.ErrorIcon; }

		public static Image GetInfoIcon() { return ImageResources.InfoIcon; }

		public static Image GetDefaultIcon() { return ImageResources.DefaultIcon; }

		public static Image GetWarningIcon() { return ImageResources.WarningIcon; }

		public static Image GetRequiredIcon() { return ImageResources.RequiredIcon; }

		public static Image GetPageIcon() { return ImageResources.PageIcon; }

		/// <summary>
		/// The left arrow is the BackIcon resource.
		/// </summary>
		public static Image GetLeftArrow() { return ImageResources.BackIcon; }

		public static Image GetSmallInfoIcon() { return ImageResources.SmallInfoIcon; }

		public static Image GetBulletIcon() { return ImageResources.BulletIcon; }

		public static Image GetActivateIcon() { return ImageResources.ActivateIcon; }
	}
}
