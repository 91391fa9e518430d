using System;
using System.ComponentModel;
using System.IO;
using ns0;
using ns3;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The call a host program makes to have a licensed type validated.
	/// </summary>
	public static class SecureLicenseManager
	{
		/// <summary>
		/// Validates type (and instance, when there is one) against the licences of the licence file
		/// at licenseFile and returns the first valid one, which the host keeps and disposes of when
		/// done. When there is none, it throws NoLicenseException, a LicenseException whose message
		/// carries the product's support details (LicenseInfoAttribute) and the validation records.
		/// </summary>
		public static License Validate(Type type, object instance, string licenseFile, bool showForms)
		{
			Guard.CheckFormalParameterNull(type, "type");
			LicenseContext context = new LicenseContext(type, instance, LicenseManager.UsageMode, showForms);
			if (context.ValidateLicenseFile(File.Exists(licenseFile) ? new LicenseFile(licenseFile) : null) != ValidationResult.Valid) throw new NoLicenseException(context);
			return context.GetValidLicense();
		}
	}
}
