using System;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The kind of system the library runs on.
	/// </summary>
	internal static class PlatformDetector
	{
		public static PlatformInfo smethod_0() { return new PlatformInfo(Environment.OSVersion); }
	}

	internal sealed class PlatformInfo
	{
		private readonly OperatingSystem system;

		public PlatformInfo(OperatingSystem system)
		{
			this.system = system;
		}

		/// <summary>
		/// Windows NT 5.1 and 5.2 (XP, Server 2003) are const_5, NT 6 and later const_6; anything
		/// else is Other.
		/// </summary>
		public PlatformKind method_1()
		{
			if (this.system.Platform != PlatformID.Win32NT) return PlatformKind.Other;
			if (this.system.Version.Major >= 6) return PlatformKind.const_6;
			return this.system.Version >= new Version(5, 1) ? PlatformKind.const_5 : PlatformKind.Other;
		}
	}
}
