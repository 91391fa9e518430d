using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Text;
using DeployLX.Licensing.v5;
using Details2;
using LicenseEvents;
using ns0;

namespace LicenseAttributes
{
	/// <summary>
	/// One validation session for a licensed type: the licences of a file are tried in it, their
	/// limits report refusals into its validation record, keep per-run state in it and queue
	/// postponed checks on it, and the vendor's settings are read from it. Info traces go to the
	/// newest session of the thread, whose Diagnostics returns them.
	/// </summary>
	internal sealed class LicenseContext
	{
		[ThreadStatic] private static LicenseContext current;

		private readonly Type productType;
		private readonly object instance;
		private readonly LicenseUsageMode usageMode;
		private readonly bool canShowForms;
		private readonly ValidationRecord validationRecord;
		private readonly Hashtable state = new Hashtable();
		private readonly ArrayList delayedLimits = new ArrayList();
		private readonly ValidationRequest request = new ValidationRequest();
		private readonly StringBuilder diagnostics = new StringBuilder();
		private LicenseInfo settings;
		private SecureLicense validLicense;

		public LicenseContext(Type productType, object instance, LicenseUsageMode usageMode, bool canShowForms)
		{
			this.productType = productType;
			this.instance = instance;
			this.usageMode = usageMode;
			this.canShowForms = canShowForms;
			this.validationRecord = new ValidationRecord("M_LicenseValidation", productType, null, ErrorSeverity.Normal);
			current = this;
		}

		public Type ProductType { get { return this.productType; } }

		public Type method_19() { return ProductType; }

		public object Instance { get { return this.instance; } }

		public LicenseUsageMode UsageMode { get { return this.usageMode; } }

		public bool CanShowForms() { return this.canShowForms; }

		/// <summary>
		/// The per-run bag of the limits, such as the "key.Validated" marks of ClearValidated.
		/// </summary>
		public IDictionary GetState() { return this.state; }

		public ValidationRequest GetValidationRequest() { return this.request; }

		/// <summary>
		/// The root record of the session; every report is a record under it.
		/// </summary>
		public ValidationRecord ValidationRecord { get { return this.validationRecord; } }

		public NoLicenseException NoLicenseException { get; set; }

		public LicenseInfo Settings
		{
			get { return this.settings ?? (this.settings = LicenseInfoAttribute.GetInfoForType(this.productType)); }
		}

		public LicenseInfo ToolboxProvider { get { return Settings; } }

		public string Diagnostics { get { return this.diagnostics.ToString(); } }

		internal SecureLicense GetValidLicense() { return this.validLicense; }

		public static void Info(string format, params object[] args)
		{
			string line = args.Length == 0 ? format : string.Format(format, args);
			Trace.WriteLine(line, "DeployLX");
			if (current != null) current.diagnostics.AppendLine(line);
		}

		/// <summary>
		/// Adds a record of the refusal errorId (a message key, or the text itself) from source under
		/// the session's record and returns Invalid.
		/// </summary>
		public ValidationResult ReportError(string errorId, object source, Exception exception, ErrorSeverity severity, params object[] args)
		{
			this.validationRecord.GetSubRecords().Add(new ValidationRecord(errorId, source, exception, severity, args));
			Info("Refused: {0}", errorId);
			return ValidationResult.Invalid;
		}

		public ValidationResult ReportError(string errorId, object source, params object[] args) { return ReportError(errorId, source, null, ErrorSeverity.Normal, args); }

		public ValidationResult Report(string errorId, object source) { return ReportError(errorId, source, null, ErrorSeverity.Normal); }

		public ValidationResult method_51(string errorId, object source, Exception exception, ErrorSeverity severity, params object[] args) { return ReportError(errorId, source, exception, severity, args); }

		/// <summary>
		/// On Linux a process systemd started as a unit (INVOCATION_ID set), elsewhere one with no
		/// interactive desktop.
		/// </summary>
		public bool IsRunningAsService()
		{
			if (Environment.OSVersion.Platform == PlatformID.Unix) return Environment.GetEnvironmentVariable("INVOCATION_ID") != null;
			return !Environment.UserInteractive;
		}

		/// <summary>
		/// Tries the licences of the file in order until one is valid, which GetValidLicense then
		/// returns. Each refusal stays in the validation record; a missing or empty file is reported.
		/// </summary>
		public ValidationResult ValidateLicenseFile(LicenseFile file)
		{
			if (file == null || file.GetLicenses().Count == 0) return ReportError("E_NoLicensesFound", this.productType);
			foreach (SecureLicense license in file.GetLicenses())
			{
				Info("Validating licence {0}", license.LicenseKey);
				if (license.Validate(this) == ValidationResult.Valid)
				{
					this.validLicense = license;
					return ValidationResult.Valid;
				}
			}
			return ValidationResult.Invalid;
		}

		public void AddDelayedLimit(DelayedLimit limit)
		{
			if (!this.delayedLimits.Contains(limit)) this.delayedLimits.Add(limit);
		}

		/// <summary>
		/// Drops every "key.Validated" mark, so the limits run their checks again.
		/// </summary>
		public void ClearValidated()
		{
			foreach (object key in new ArrayList(this.state.Keys))
			{
				if (key is string && ((string)key).EndsWith(".Validated")) this.state.Remove(key);
			}
		}

		/// <summary>
		/// The delayed pass: runs the queued limits' checks in order. The first refusal is told to
		/// that limit's listeners and returned; after a valid pass the queue is empty.
		/// </summary>
		internal ValidationResult ValidateDelayed()
		{
			this.request.delayed = true;
			try
			{
				foreach (DelayedLimit limit in this.delayedLimits.ToArray())
				{
					ValidationResult result = limit.Validate(this);
					if (result != ValidationResult.Valid)
					{
						limit.OnDelayedValidationFailed(new LicenseEventArgs(limit.GetLicense(), this, this.validationRecord));
						return result;
					}
					this.delayedLimits.Remove(limit);
				}
				return ValidationResult.Valid;
			}
			finally
			{
				this.request.delayed = false;
			}
		}
	}
}
