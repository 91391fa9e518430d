namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// How grave a notice of the wizard is.
	/// </summary>
	internal enum MessageSeverity
	{
		Normal
	}
}
