/*
 * Throws ArgumentNullException, naming the parameter, when a value is null; the three other
 * methods only forward to CheckFormalParameterNull, so all four behave the same.
 */
using System;

namespace DeployLX.Licensing.v5
{
	internal static class Guard
	{
		public static void CheckFormalParameterNull(object value, string name)
		{
			// Only null is refused; an empty string passes.
			if (value == null) throw new ArgumentNullException(name);
		}

		public static void smethod_1(object value, string name) { CheckFormalParameterNull(value, name); }

		public static void NotNull(object value, string name) { CheckFormalParameterNull(value, name); }

		public static void AssertArgumentNotNull(object value, string name) { CheckFormalParameterNull(value, name); }
	}
}
