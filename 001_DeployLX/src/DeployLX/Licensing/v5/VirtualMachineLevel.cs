namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Machine kind found by VirtualMachineDetector; every level above Physical is virtual.
	/// </summary>
	internal enum VirtualMachineLevel
	{
		Unknown,
		Error,
		Physical,
		Virtual
	}
}
