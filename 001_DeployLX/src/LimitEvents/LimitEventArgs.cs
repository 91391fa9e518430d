/*
 * Event data for a limit, built from a provider whose host form supplies the context and whose
 * License supplies the limit.
 */
using System;
using LicenseAttributes;

namespace LimitEvents 
{
	internal class LimitEventArgs : EventArgs 
	{
		private LicenseContext context;
		private DeployLX.Licensing.v5.Limit limit;
		private App.Collections.Control3 toolboxProvider;

		public LimitEventArgs(App.Collections.Control3 provider)
		{
			this.toolboxProvider = provider;
			// A null provider leaves the context and the limit null.
			if (provider != null) 
			{
				this.context = provider.HostForm.Context;
				this.limit = provider.License;
			}
		}
		public LimitEventArgs()
		{
		}
	}
}
