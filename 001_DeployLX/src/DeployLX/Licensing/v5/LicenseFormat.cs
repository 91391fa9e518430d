namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// What a licence is written for: Default as issued, Normal with the state gathered in use, and
	/// const_1 for readers of the earlier format, for which newer limits record the runtime version
	/// they need.
	/// </summary>
	internal enum LicenseFormat
	{
		Default,
		Normal,
		const_1
	}
}
