namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Systems whose windows can cast a drop shadow (WindowsXP: Windows XP and Server 2003,
	/// WindowsVistaOrLater: Windows Vista and later), and the others.
	/// </summary>
	internal enum PlatformKind
	{
		Other,
		WindowsXP,
		WindowsVistaOrLater
	}
}
