using System;
using System.ComponentModel;
using LimitEvents;

namespace ns1
{
	internal static class EventBroker
	{
		/// <summary>
		/// Asked when the user clicks the wizard's help icon; the icon shows only while someone
		/// listens.
		/// </summary>
		public static event EventHandler<LimitEventArgs> HelpRequested;

		public static bool HasHelp
		{
			get { return HelpRequested != null; }
		}

		/// <summary>
		/// True while a designer hosts the code, that is while the current licence context of
		/// System.ComponentModel is one of design time.
		/// </summary>
		public static bool IsDesigntimeContext()
		{
			return LicenseManager.UsageMode == LicenseUsageMode.Designtime;
		}

		public static void smethod_6(LimitEventArgs e)
		{
			EventHandler<LimitEventArgs> help = HelpRequested;
			if (help != null) help(null, e);
		}
	}
}
