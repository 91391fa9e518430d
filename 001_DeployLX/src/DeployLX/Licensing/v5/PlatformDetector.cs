using System;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The kind of system the library runs on.
	/// </summary>
	internal static class PlatformDetector
	{
		public static PlatformInfo GetCurrent() { return new PlatformInfo(Environment.OSVersion); }
	}

	internal sealed class PlatformInfo
	{
		private readonly OperatingSystem system;

		public PlatformInfo(OperatingSystem system)
		{
			this.system = system;
		}

		/// <summary>
		/// Windows NT 5.1 and 5.2 (XP, Server 2003) are WindowsXP, NT 6 and later
		/// WindowsVistaOrLater; anything else is Other.
		/// </summary>
		public PlatformKind GetKind()
		{
			if (this.system.Platform != PlatformID.Win32NT) return PlatformKind.Other;
			if (this.system.Version.Major >= 6) return PlatformKind.WindowsVistaOrLater;
			return this.system.Version >= new Version(5, 1) ? PlatformKind.WindowsXP : PlatformKind.Other;
		}
	}
}
