using System;
using System.ComponentModel;
using System.IO;
using System.Linq;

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
		/// done. The licences of the library's licence folder (saved with the state gathered in use,
		/// or imported on a page), the newest file last, join them (LicenseFile.Join).
		/// When there is none, it throws NoLicenseException, a LicenseException whose message
		/// carries the product's support details (LicenseInfoAttribute) and the validation records.
		/// </summary>
		public static License Validate(Type type, object instance, string licenseFile, bool showForms)
		{
			Guard.CheckFormalParameterNull(type, "type");
			LicenseContext context = new LicenseContext(type, instance, LicenseManager.UsageMode, showForms);
			LicenseFile file = Read(context, licenseFile);
			foreach (string path in Directory.GetFiles(AppPaths.GetLicenseFolder(), "*.lic").OrderBy(File.GetLastWriteTimeUtc))
			{
				LicenseFile saved = Read(context, path);
				if (file == null) file = saved;
				else if (saved != null) file.Join(saved);
			}
			if (context.ValidateLicenseFile(file) != ValidationResult.Valid) throw new NoLicenseException(context);
			return context.GetValidLicense();
		}

		/// <summary>
		/// The licence file at path; null when there is none, or when it cannot be read, which is
		/// reported on the session with its reason.
		/// </summary>
		private static LicenseFile Read(LicenseContext context, string path)
		{
			try
			{
				return File.Exists(path) ? new LicenseFile(path) : null;
			}
			catch (Exception ex)
			{
				context.ReportError("E_NotALicenseFile", null, ex, ErrorSeverity.Normal, path);
				return null;
			}
		}
	}
}
