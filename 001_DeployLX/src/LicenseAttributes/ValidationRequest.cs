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
	}
}
