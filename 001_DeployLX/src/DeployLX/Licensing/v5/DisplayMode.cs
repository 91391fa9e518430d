namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// How a limit stands for display: in force (Valid), refused, expired, maybe expired (the limit
	/// cannot tell), or about to show its form.
	/// </summary>
	internal enum DisplayMode
	{
		Valid,
		Invalid,
		Expired,
		MaybeExpired,
		ShowForm,
		const_1 = Expired,
		const_2 = ShowForm,
		const_3 = Valid
	}
}
