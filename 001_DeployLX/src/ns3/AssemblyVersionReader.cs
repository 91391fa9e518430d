using System;
using System.Reflection;
using ns29;

namespace ns3
{
	internal static class AssemblyVersionReader
	{
		public static Version GetVersion(Assembly assembly)
		{
			return assembly.GetName().Version;
		}

		public static AssemblyFileVersionInfo smethod_5(Assembly assembly)
		{
			return new AssemblyFileVersionInfo(assembly);
		}
	}
}
