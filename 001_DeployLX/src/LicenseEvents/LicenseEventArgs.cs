/*
 * Event data for license events, carrying a license, its licensing context and the validation
 * record, plus a handled flag that IsHandled reports.
 */
using System;

namespace LicenseEvents 
{
	internal class LicenseEventArgs : EventArgs 
	{
		private LicenseAttributes.LicenseContext context;
		private DeployLX.Licensing.v5.SecureLicense license;
		private DeployLX.Licensing.v5.ValidationRecord validationRecord;
		private bool handled = false;
		
		public LicenseEventArgs(DeployLX.Licensing.v5.SecureLicense license, LicenseAttributes.LicenseContext context, DeployLX.Licensing.v5.ValidationRecord validationRecord) 
		{
			this.context = context;
			this.license = license;
			this.validationRecord = validationRecord;
		}

		/// <summary>
		/// The context-only form leaves the license and the record null.
		/// </summary>
		public LicenseEventArgs(LicenseAttributes.LicenseContext context) 
		{
			this.context = context;
		}

		public bool IsHandled()
		{
			return this.handled;
		}
	}
}
