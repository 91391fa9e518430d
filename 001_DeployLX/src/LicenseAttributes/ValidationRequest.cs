namespace LicenseAttributes
{
	/// <summary>
	/// What a validation pass was asked for: the delayed pass runs the checks limits postponed.
	/// </summary>
	internal sealed class ValidationRequest
	{
		internal bool delayed;
		internal bool forceOnline;

		public bool IsDelayedValidation()
		{
			return this.delayed;
		}

		/// <summary>
		/// Asks for the check to go to the licence server, not to what was kept from the last one.
		/// </summary>
		public void SetForceOnline(bool forceOnline)
		{
			this.forceOnline = forceOnline;
		}
	}
}
