namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Told the choice a page opened over another closed with.
	/// </summary>
	internal delegate void ActivationCallback(LimitEvents.ActivationChoice choice);
}
