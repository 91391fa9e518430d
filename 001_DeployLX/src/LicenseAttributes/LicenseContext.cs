using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Text;
using DeployLX.Licensing.v5;
using App.Collections;
using LicenseEvents;

namespace LicenseAttributes
{
	/// <summary>
	/// One validation session for a licensed type: the licences of a file are tried in it, their
	/// limits report refusals into its validation record, keep per-run state in it and queue
	/// postponed checks on it, and the vendor's settings are read from it. Info traces go to the
	/// newest session of the thread, whose Diagnostics returns them. Limits that show a form queue
	/// it here or open the wizard on the session, whose pages run their actions through it.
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
		private readonly Hashtable items = new Hashtable();
		private readonly ArrayList delayedLimits = new ArrayList();
		private readonly ValidationRequest request = new ValidationRequest();
		private readonly StringBuilder diagnostics = new StringBuilder();
		private RegistrationValues registrationValues;
		private LicenseInfo settings;
		private SecureLicense validLicense;
		private LicenseFile licenseFile;
		private bool trialFormShown;
		private readonly ListDictionary pendingForms = new ListDictionary();
		private ValidationRecord lastRegisterRecord;

		/// <summary>
		/// The wizard open on the session, while a limit shows it.
		/// </summary>
		internal SuperForm form;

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

		public Type GetLicensedType() { return ProductType; }

		public object Instance { get { return this.instance; } }

		public LicenseUsageMode UsageMode { get { return this.usageMode; } }

		public bool CanShowForms() { return this.canShowForms; }

		public bool CanShowForm() { return CanShowForms(); }

		public bool method_6() { return CanShowForms(); }

		public DateTime GetCurrentDate() { return DateTime.Now; }

		/// <summary>
		/// A trial's form was dealt with in this session; trials that show theirs only once per
		/// session then keep it hidden.
		/// </summary>
		public void method_11(bool shown) { this.trialFormShown = shown; }

		public bool method_12() { return this.trialFormShown; }

		/// <summary>
		/// Help is there when someone listens for it (EventBroker.HelpRequested).
		/// </summary>
		public bool method_8() { return EventBroker.HasHelp; }

		/// <summary>
		/// The per-run bag of the limits, such as the "key.Validated" marks of ClearValidated.
		/// </summary>
		public IDictionary GetState() { return this.state; }

		/// <summary>
		/// What the wizard's pages hand on to one another, such as the "MachineName" the user gave or
		/// the "TargetLicense" a registration is for.
		/// </summary>
		public IDictionary GetItems() { return this.items; }

		public IDictionary method_7() { return GetItems(); }

		/// <summary>
		/// The values of the registration in this session.
		/// </summary>
		public RegistrationValues method_20()
		{
			return this.registrationValues ?? (this.registrationValues = new RegistrationValues(FindLicense(license => license.GetValues().Count > 0)));
		}

		/// <summary>
		/// A serial number registered before with a licence of the session's file, to offer again.
		/// </summary>
		public string method_86()
		{
			SecureLicense license = FindLicense(candidate => candidate.method_31() != null);
			return license == null ? null : license.method_31();
		}

		private SecureLicense FindLicense(Predicate<SecureLicense> match)
		{
			if (this.licenseFile == null) return null;
			foreach (SecureLicense license in this.licenseFile.GetLicenses())
			{
				if (match(license)) return license;
			}
			return null;
		}

		/// <summary>
		/// Checks serial by the serial rule of seed (SerialInfo); number and data are those the serial
		/// carries when it passes.
		/// </summary>
		public bool CheckSerialNumber(string serial, int seed, out int number, out byte[] data)
		{
			return SerialInfo.Check(serial, seed, out number, out data);
		}

		/// <summary>
		/// The variables a web address of a licence may name as {Name}: the vendor's details, the
		/// licence's id and product, and the values registered with it.
		/// </summary>
		public static object CreateVariableSource(SecureLicense license, LicenseContext context)
		{
			Hashtable variables = new Hashtable(StringComparer.OrdinalIgnoreCase);
			variables["Product"] = context.Settings.Product;
			variables["ProductVersion"] = context.Settings.ProductVersion;
			variables["Company"] = context.Settings.Company;
			if (license == null) return variables;
			variables["LicenseId"] = license.LicenseKey;
			variables["ProductId"] = license.GetProductId();
			foreach (DictionaryEntry value in license.GetValues()) variables[value.Key] = value.Value;
			return variables;
		}

		/// <summary>
		/// The activation code kept for profile on the machine of machineCode, or null.
		/// </summary>
		public string method_87(ActivationProfile profile, string machineCode)
		{
			return profile.Limit.GetSavedCode(machineCode);
		}

		public ValidationRequest GetValidationRequest() { return this.request; }

		public ValidationRequest GetRequestInfo() { return GetValidationRequest(); }

		/// <summary>
		/// Turned off, the results kept from earlier checks (ClearValidated) are dropped, so every
		/// limit checks afresh.
		/// </summary>
		public void SetUseCache(bool useCache)
		{
			if (!useCache) ClearValidated();
		}

		/// <summary>
		/// The root record of the session; every report is a record under it.
		/// </summary>
		public ValidationRecord ValidationRecord { get { return this.validationRecord; } }

		public ValidationRecord method_22() { return ValidationRecord; }

		/// <summary>
		/// Adds record under the session's record.
		/// </summary>
		public void AddValidationRecord(ValidationRecord record)
		{
			this.validationRecord.GetSubRecords().Add(record);
		}

		/// <summary>
		/// Why the latest call to a licence server failed; null after one that succeeded.
		/// </summary>
		public ValidationRecord LastRegisterRecord { get { return this.lastRegisterRecord; } }

		public ValidationRecord method_23() { return LastRegisterRecord; }

		/// <summary>
		/// Calls the licence server for action (e.g. REGISTER, ACTIVATE, EXTEND) on behalf of limit
		/// and license, with values (an IDictionary of fields) when given. The server called is the
		/// one the setting names (LicenseServerClient), not url, the address the licence gives. A
		/// failure becomes LastRegisterRecord, and with reportErrors a record of the session too.
		/// </summary>
		public ServerResult CallServer(string action, string url, Limit limit, SecureLicense license, object values, bool reportErrors)
		{
			ServerResult result = LicenseServerClient.Call(action, url, limit, license, values as IDictionary);
			this.lastRegisterRecord = result.Succeeded() ? null : new ValidationRecord(result.CouldNotConnect() ? "E_CouldNotReachServer" : "E_ServerCallFailed", limit, result.GetException(), ErrorSeverity.Normal, new object[] { action });
			if (reportErrors && this.lastRegisterRecord != null) AddValidationRecord(this.lastRegisterRecord);
			return result;
		}

		public NoLicenseException NoLicenseException { get; set; }

		public LicenseInfo Settings
		{
			get { return this.settings ?? (this.settings = LicenseInfoAttribute.GetInfoForType(this.productType)); }
		}

		public LicenseInfo ToolboxProvider { get { return Settings; } }

		public LicenseInfo method_21() { return Settings; }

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

		public ValidationResult Report(string errorId, object source, ErrorSeverity severity) { return ReportError(errorId, source, null, severity); }

		public ValidationResult method_51(string errorId, object source, Exception exception, ErrorSeverity severity, params object[] args) { return ReportError(errorId, source, exception, severity, args); }

		public ValidationResult method_52(string errorId, Limit source) { return Report(errorId, source); }

		/// <summary>
		/// On Linux a process systemd runs as a service: its control group is a service unit's (a
		/// line of /proc/self/cgroup ends in ".service"), which no setting of the process changes;
		/// elsewhere one with no interactive desktop.
		/// </summary>
		public bool IsRunningAsService()
		{
			if (Environment.OSVersion.Platform == PlatformID.Unix) return File.Exists("/proc/self/cgroup") && Array.Exists(File.ReadAllLines("/proc/self/cgroup"), line => line.EndsWith(".service"));
			return !Environment.UserInteractive;
		}

		/// <summary>
		/// Tries the licences of the file in order until one is valid, which GetValidLicense then
		/// returns. Each refusal stays in the validation record; a missing or empty file is reported.
		/// A licence asking for Retry starts it again, on the file LoadLicenseFile set meanwhile.
		/// A licence for another type (CanLicenseType) is skipped.
		/// </summary>
		public ValidationResult ValidateLicenseFile(LicenseFile file)
		{
			this.licenseFile = file;
			for (;;)
			{
				if (this.licenseFile == null || this.licenseFile.GetLicenses().Count == 0) return ReportError("E_NoLicensesFound", this.productType);
				ValidationResult result = ValidationResult.Invalid;
				foreach (SecureLicense license in this.licenseFile.GetLicenses())
				{
					if (!license.CanLicenseType(this.productType.FullName)) continue;
					Info("Validating licence {0}", license.LicenseKey);
					result = license.Validate(this);
					if (result == ValidationResult.Valid)
					{
						this.validLicense = license;
						return ValidationResult.Valid;
					}
					if (result == ValidationResult.Retry) break;
				}
				if (result != ValidationResult.Retry) return ValidationResult.Invalid;
			}
		}

		/// <summary>
		/// Validates file again for licenseInfo, the licence a registration picked: that licence alone
		/// (SecureLicense.GetLicenseInfo), which GetValidLicense then returns when it is valid.
		/// </summary>
		public ValidationResult ValidateLicenseFile(LicenseFile file, object licenseInfo)
		{
			this.licenseFile = file;
			SecureLicense license = (SecureLicense)licenseInfo;
			ValidationResult result = license.Validate(this);
			if (result == ValidationResult.Valid) this.validLicense = license;
			return result;
		}

		/// <summary>
		/// Makes file the one a retried validation reads.
		/// </summary>
		public void LoadLicenseFile(LicenseFile file, object requestInfo)
		{
			this.licenseFile = file;
		}

		/// <summary>
		/// Queues limit's panel for ProcessForms; IsFormQueued tells it is waiting.
		/// </summary>
		internal void QueueForm(SuperFormLimit limit, string panelName)
		{
			this.pendingForms[limit] = panelName;
		}

		internal bool IsFormQueued(SuperFormLimit limit)
		{
			return this.pendingForms.Contains(limit);
		}

		/// <summary>
		/// Shows the queued forms in order, each in its wizard; clear then empties the queue.
		/// </summary>
		public void ProcessForms(bool clear)
		{
			DictionaryEntry[] forms = new DictionaryEntry[this.pendingForms.Count];
			this.pendingForms.CopyTo(forms, 0);
			foreach (DictionaryEntry entry in forms) ((SuperFormLimit)entry.Key).ShowForm(this, (string)entry.Value);
			if (clear) this.pendingForms.Clear();
		}

		/// <summary>
		/// Opens the page target makes for action over the page open in the wizard; when it closes,
		/// callback gets its result and the page comes back, unless closeAfter and the result is
		/// Success.
		/// </summary>
		public void ExecuteAction(ILicenseTarget target, string action, ActivationCallback callback, bool closeAfter)
		{
			Control3 page = ((SuperFormLimit)target).GetPanel(action, this);
			this.form.CurrentPage.PendingCallback = callback;
			this.form.CurrentPage.CloseAfterCallback = closeAfter;
			this.form.ShowPage(page, true);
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
