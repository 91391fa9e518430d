using System;
using System.Reflection;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The file version of an assembly: its AssemblyFileVersion, or its assembly version when it
	/// has none.
	/// </summary>
	internal sealed class AssemblyFileVersionInfo
	{
		private readonly Version version;

		public AssemblyFileVersionInfo(Assembly assembly)
		{
			AssemblyFileVersionAttribute attribute = Attribute.GetCustomAttribute(assembly, typeof(AssemblyFileVersionAttribute)) as AssemblyFileVersionAttribute;
			this.version = attribute != null ? new Version(attribute.Version) : assembly.GetName().Version;
		}

		public Version method_7()
		{
			return this.version;
		}
	}
}
