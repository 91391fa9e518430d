namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Weight of a validation record; Forced is one that stands whatever else passes, such as a
	/// registration server's refusal that may not be skipped.
	/// </summary>
	internal enum ErrorSeverity
	{
		Low,
		Normal,
		High,
		Forced
	}
}
