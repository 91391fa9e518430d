namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// When a trial shows its form; written in licence XML as its number.
	/// </summary>
	internal enum ShowFormOption
	{
		Never,
		Always,
		FirstTimeAndExpires,
		BeforeExpires,
		AfterExpires
	}
}
