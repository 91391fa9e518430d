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
	}
}
