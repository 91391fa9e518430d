namespace ns0
{
	/// <summary>
	/// Outcome of a limit's or a licence's check. Invalid comes first, so an unset result refuses.
	/// Retry asks for the licence file to be validated again, after a form changed what it rests on.
	/// </summary>
	internal enum ValidationResult
	{
		Invalid,
		Valid,
		Retry,
		const_0 = Invalid,
		const_2 = Retry
	}
}
