namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Weight of a validation record.
	/// </summary>
	internal enum ErrorSeverity
	{
		Low,
		Normal,
		High
	}
}
