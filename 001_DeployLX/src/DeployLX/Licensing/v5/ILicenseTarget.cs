namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A limit a wizard page can run an action on (LicenseContext.ExecuteAction): it makes the page
	/// for the action.
	/// </summary>
	internal interface ILicenseTarget
	{
	}
}
