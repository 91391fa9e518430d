using System.ComponentModel;

namespace ns1
{
	internal static class EventBroker
	{
		/// <summary>
		/// True while a designer hosts the code, that is while the current licence context of
		/// System.ComponentModel is one of design time.
		/// </summary>
		public static bool IsDesigntimeContext()
		{
			return LicenseManager.UsageMode == LicenseUsageMode.Designtime;
		}
	}
}
