using System;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using DeployLX.Licensing.v5;

[assembly: AssemblyCompany("Example Vendor")]
[assembly: AssemblyProduct("DeployLX Example")]

namespace DeployLX.Example
{
	/// <summary>
	/// A host of the library: it has its own type validated against the licence file shipped beside
	/// it, a splash, a 30-day trial, activation and registration, with forms allowed, so the licence
	/// wizard opens as a user meets it. Online activation and extension go to the licence server the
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
