using System;
using System.Globalization;
using System.Reflection;
using System.Text;
using LicenseAttributes;

namespace DeployLX.Licensing.v5
{
	internal static class Toolbox
	{
		/// <summary>
		/// A whole number written in licence XML, which is culture-invariant.
		/// </summary>
		public static int ParseInt(string value)
		{
			return int.Parse(value, NumberStyles.Integer, CultureInfo.InvariantCulture);
		}

		public static int ToInt32(string value) { return ParseInt(value); }

		/// <summary>
		/// The enum value in the given enum format ("G", "D", "X" or "F"); null means "G", the names of
		/// the set flags.
		/// </summary>
		public static string FormatEnumValue(Enum value, object format)
		{
			return value.ToString(format as string);
		}

		/// <summary>
		/// The details of a refused validation for its report: the licence and limit when given, the
		/// licensed type, where it was loaded from and how it is used; then the loaded assemblies and
		/// the system when the product's LicenseInfo asks for them.
		/// </summary>
		public static string GetProviderReturnInfo(object license, object limit, LicenseContext context)
		{
			StringBuilder text = new StringBuilder(Environment.NewLine);
			if (license != null) text.AppendLine("License: " + license);
			if (limit != null) text.AppendLine("Limit: " + limit);
			if (context.ProductType != null) text.AppendLine("Type: " + context.ProductType.AssemblyQualifiedName).AppendLine("Location: " + context.ProductType.Assembly.Location);
			text.AppendLine("Usage: " + context.UsageMode);
			if (context.Settings.IncludeAssemblies)
			{
				foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies()) text.AppendLine("Assembly: " + assembly.FullName);
			}
			if (context.Settings.IncludeSystemInfo) text.AppendFormat("System: {0}, CLR {1}, {2}-bit process{3}", Environment.OSVersion, Environment.Version, IntPtr.Size * 8, Environment.NewLine);
			return text.ToString();
		}
	}
}
