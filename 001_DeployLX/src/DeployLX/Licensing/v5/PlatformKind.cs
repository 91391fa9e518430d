namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Systems whose windows can cast a drop shadow (const_5: Windows XP and Server 2003, const_6:
	/// Windows Vista and later), and the others.
	/// </summary>
	internal enum PlatformKind
	{
		Other,
		const_5,
		const_6
	}
}
