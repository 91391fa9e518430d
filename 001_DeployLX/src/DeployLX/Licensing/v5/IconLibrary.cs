using System.Drawing;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The images of the wizard's pages and windows (ImageResources).
	/// </summary>
	internal static class IconLibrary
	{
		public static Icon smethod_13() { return ImageResources.FormIcon; }

		public static Image smethod_8() { return ImageResources.HelpIcon; }

		public static Image GetLicenseAgreementIcon() { return ImageResources.PageIcon; }

		public static Image GetErrorIcon() { return ImageResources.ErrorIcon; }

		public static Image smethod_2() { return ImageResources.InfoIcon; }

		public static Image smethod_3() { return ImageResources.DefaultIcon; }

		public static Image smethod_4() { return ImageResources.WarningIcon; }

		public static Image smethod_12() { return ImageResources.RequiredIcon; }

		public static Image smethod_15() { return ImageResources.PageIcon; }

		public static Image smethod_1() { return GetErrorIcon(); }

		public static Image GetLeftArrow() { return ImageResources.BackIcon; }

		public static Image smethod_0() { return GetLeftArrow(); }

		public static Image smethod_10() { return ImageResources.SmallInfoIcon; }

		public static Image smethod_5() { return ImageResources.BulletIcon; }

		public static Image smethod_7() { return ImageResources.ActivateIcon; }
	}
}
