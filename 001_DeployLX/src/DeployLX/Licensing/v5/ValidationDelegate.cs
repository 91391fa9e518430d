namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A check run as an operation of its own (ExtensionOperation): the session, whether to report
	/// its errors there, and its arguments.
	/// </summary>
	internal delegate ValidationResult ValidationDelegate(LicenseAttributes.LicenseContext context, bool reportErrors, object[] args);
}
