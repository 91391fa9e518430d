namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// How a GradientPanel runs from its colour to its fade colour: across, from the centre out,
	/// or to the middle and back.
	/// </summary>
	internal enum GradientStyle
	{
		Linear,
		Radial,
		Reflected
	}
}
