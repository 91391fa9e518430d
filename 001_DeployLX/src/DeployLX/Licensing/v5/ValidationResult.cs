namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Outcome of a limit's or a licence's check. Invalid comes first, so an unset result refuses.
	/// Retry asks for the licence file to be validated again, after a form changed what it rests on.
	/// Canceled is a check the user or a rule called off, without a refusal of its own.
	/// </summary>
	internal enum ValidationResult
	{
		Invalid,
		Valid,
		Retry,
		Canceled,
		const_0 = Invalid,
		const_2 = Retry,
		Refresh = Retry,
		Success = Valid
	}
}
