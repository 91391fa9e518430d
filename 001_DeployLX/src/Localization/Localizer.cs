using Lookup;

namespace Localization
{
	internal static class Localizer
	{
		private static readonly ResourceLookup messages = new ResourceLookup("DeployLX.Licensing.v5");

		/// <summary>
		/// The library's message text for key, formatted with args; an unknown key comes back as it is.
		/// </summary>
		public static string GetResString(string key, params object[] args)
		{
			return messages.GetString(key, true, args);
		}
	}
}
