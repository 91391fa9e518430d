using System;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using DeployLX.Licensing.v5;
using LicenseAttributes;

[assembly: AssemblyCompany("Example Vendor")]
[assembly: AssemblyProduct("DeployLX Example")]
[assembly: LicenseInfo(Email = "support@example.com", Website = "https://example.com/support", Phone = "+1 555 0100")]

namespace DeployLX.Example
{
	/// <summary>
	/// A host of the library: it has its own type validated against the licence file shipped beside
	/// it, a splash, a 30-day trial, activation and registration, with forms allowed, so the licence
	/// wizard opens as a user meets it; its support details (LicenseInfo) show in the wizard and in a
	/// refusal. Online activation and extension go to the licence server the
	/// setting DEPLOYLX_LICENSE_SERVER names. It runs on when a licence is valid and stops with the
	/// reasons when none is.
	/// </summary>
	internal static class Program
	{
		[STAThread]
		private static int Main()
		{
			string licenseFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Example.lic");
			try
			{
				using (License license = SecureLicenseManager.Validate(typeof(Program), null, licenseFile, true))
				{
					Console.WriteLine("Licensed by licence " + license.LicenseKey + "; the program runs.");
					return 0;
				}
			}
			catch (LicenseException refusal)
			{
				Console.WriteLine(refusal.Message);
				return 1;
			}
		}
	}
}
