namespace LicenseAttributes
{
	/// <summary>
	/// What a validation pass was asked for: the delayed pass runs the checks limits postponed.
	/// </summary>
	internal sealed class ValidationRequest
	{
		internal bool delayed;

		public bool IsDelayedValidation()
		{
			return this.delayed;
		}

		/// <summary>
		/// Asked for by SuperFormPanel.ForceOnlineSync; no limit here validates online, so it changes
		/// nothing.
		/// </summary>
		public void SetForceOnline(bool forceOnline)
		{
		}
	}
}
