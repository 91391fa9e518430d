namespace ns0
{
	/// <summary>
	/// Outcome of a limit's or a licence's check. Invalid comes first, so an unset result refuses.
	/// </summary>
	internal enum ValidationResult
	{
		Invalid,
		Valid
	}
}
