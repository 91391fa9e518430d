using System;
using System.Reflection;

namespace DeployLX.Licensing.v5
{
	internal static class AssemblyVersionReader
	{
		public static Version GetVersion(Assembly assembly)
		{
			return assembly.GetName().Version;
		}

		/// <summary>
		/// The type named typeName (assembly-qualified unless it is of this library or mscorlib);
		/// null when there is none and throwOnError is not set.
		/// </summary>
		public static Type FindType(string typeName, bool throwOnError)
		{
			return Type.GetType(typeName, throwOnError);
		}

		public static AssemblyFileVersionInfo smethod_5(Assembly assembly)
		{
			return new AssemblyFileVersionInfo(assembly);
		}
	}
}
