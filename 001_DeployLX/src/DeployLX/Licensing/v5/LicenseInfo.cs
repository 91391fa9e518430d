namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A product's vendor contact details and error-report settings (see LicenseInfoAttribute). A new
	/// instance is all empty; Reset gives the defaults an attribute starts from.
	/// </summary>
	internal sealed class LicenseInfo
	{
		public string Email { get; set; }
		public string Website { get; set; }
		public string Company { get; set; }
		public string Phone { get; set; }
		public string Product { get; set; }
		public string ProductVersion { get; set; }
		public string FailureReportUrl { get; set; }
		public bool ShowFinalErrorReport { get; set; }
		public bool UseFormEffects { get; set; }
		public bool IncludeDetails { get; set; }
		public bool IncludeAssemblies { get; set; }
		public bool IncludeSystemInfo { get; set; }
		public bool DontCheckClock { get; set; }

		/// <summary>
		/// No contact details; the final error report, form effects and the details of a refusal are
		/// on, the lists of assemblies and system facts off, and the clock is checked.
		/// </summary>
		public void Reset()
		{
			Email = Website = Company = Phone = Product = ProductVersion = FailureReportUrl = null;
			ShowFinalErrorReport = UseFormEffects = IncludeDetails = true;
			IncludeAssemblies = IncludeSystemInfo = DontCheckClock = false;
		}
	}
}
