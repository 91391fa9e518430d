using System.Drawing;
using DeployLX.Licensing.v5;
using LicenseAttributes;

/// <summary>
/// The wizard's members under the other names its pages call them by.
/// </summary>
internal static class SuperFormAliases
{
	extension(SuperForm form)
	{
		public LicenseContext Context => form.LicenseSession;

		public LicenseContext method_2() => form.LicenseSession;

		public Font method_5() => form.LargeFont;

		public Font method_6() => form.ExtraLargeFont;

		public Font method_7() => form.CodeFont;

		public Font method_8() => form.LightTitleFont;

		public Font method_9() => form.BoldLargeFont;

		public Font method_10() => form.BoldFont;

		public DropShadow method_11() => form.Shadow;

		public SuperFormTheme method_3() => form.Theme;

		public Image method_34(Image image, Image current) => form.SelectImage(image, current);
	}
}
