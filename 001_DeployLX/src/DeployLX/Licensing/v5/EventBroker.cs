using System;
using System.ComponentModel;
using LicenseEvents;
using LimitEvents;

namespace DeployLX.Licensing.v5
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

		/// <summary>
		/// Told before a page shows the errors of a failed call, e.g. to a licence server.
		/// </summary>
		public static event EventHandler<LicenseEventArgs> BeforeErrorMessageShow;

		public static void OnBeforeErrorMessageShow(LicenseEventArgs e)
		{
			EventHandler<LicenseEventArgs> show = BeforeErrorMessageShow;
			if (show != null) show(null, e);
		}

		public static void OnHelpRequested(LimitEventArgs e)
		{
			EventHandler<LimitEventArgs> help = HelpRequested;
			if (help != null) help(null, e);
		}
	}
}
