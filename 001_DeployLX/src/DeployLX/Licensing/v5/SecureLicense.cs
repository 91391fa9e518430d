using System;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Xml;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A licence: its id (the LicenseKey), the product and component it licenses, and its limits,
	/// all of which must pass for it to be valid. It reads and writes itself as a License element in
	/// which its limits read and write themselves. Disposing it disposes its limits, which frees what
	/// they hold, such as an ApplicationLimit's slot.
	/// </summary>
	internal sealed class SecureLicense : License
	{
		/// <summary>
		/// The runtime version from which a VirtualMachineLimit can be read.
		/// </summary>
		internal static readonly Version version_2 = new Version(5, 0);

		private readonly LimitCollection limits;
		private readonly ArrayList pendingRequests = new ArrayList();
		private string id;
		private string productId;
		private string componentId;
		private Version requiredVersion;
		private string agreement;
		private SerialInfo serialInfo = new SerialInfo(null);
		private readonly LicenseValuesDictionary values = new LicenseValuesDictionary();
		private readonly LicenseValuesDictionary metaValues = new LicenseValuesDictionary();
		internal LicenseFile file;

		public SecureLicense()
		{
			this.limits = new LimitCollection(this);
		}

		public override string LicenseKey { get { return this.id; } }

		public string GetProductId() { return this.productId; }

		public string GetComponentId() { return this.componentId; }

		public LimitCollection GetLimits() { return this.limits; }

		public LicenseFile GetLicenseFile() { return this.file; }

		public LicenseFile method_18() { return GetLicenseFile(); }

		public LimitCollection method_22() { return GetLimits(); }

		/// <summary>
		/// The values registered with the licence, such as name, organization and serialNumber.
		/// </summary>
		public LicenseValuesDictionary GetValues() { return this.values; }

		/// <summary>
		/// The vendor's settings written in the licence (MetaValues) hold name.
		/// </summary>
		public bool HasMetaValue(string name) { return this.metaValues.ContainsKey(name); }

		/// <summary>
		/// The licence names no component, or typeName as its component.
		/// </summary>
		public bool CanLicenseType(string typeName) { return this.componentId == null || this.componentId == typeName; }

		/// <summary>
		/// What the licence file is validated for when registration picked this licence: the
		/// licence itself (LicenseContext.ValidateLicenseFile).
		/// </summary>
		public object GetLicenseInfo() { return this; }

		/// <summary>
		/// The licence takes serial numbers: it has a serial rule (a serialNumberSeed).
		/// </summary>
		public bool HasSerialNumbers() { return this.serialInfo.Seed.HasValue; }

		public bool method_33() { return HasSerialNumbers(); }

		public SerialInfo method_30() { return this.serialInfo; }

		/// <summary>
		/// The serial number registered with the licence, or null.
		/// </summary>
		public string method_31() { return this.values["serialNumber"]; }

		/// <summary>
		/// What names the licence where it has no serial number: its id.
		/// </summary>
		public string method_21() { return LicenseKey; }

		/// <summary>
		/// The licence holds a serial number that passes its rule, so it needs no registration.
		/// </summary>
		public bool method_35() { return PassesSerialRule(method_31()); }

		/// <summary>
		/// One of the licence's limits, at any depth, is a trial period.
		/// </summary>
		public bool method_42()
		{
			foreach (Limit limit in this.limits.method_12(typeof(Limit), true))
			{
				if (limit.IsTrialPeriod) return true;
			}
			return false;
		}

		public bool IsValidSerialNumber(LicenseAttributes.LicenseContext context, string serial) { return PassesSerialRule(serial); }

		/// <summary>
		/// serial passes the licence's serial rule.
		/// </summary>
		private bool PassesSerialRule(string serial)
		{
			int number;
			byte[] data;
			return HasSerialNumbers() && serial != null && SerialInfo.Check(serial, this.serialInfo.Seed.Value, out number, out data);
		}

		/// <summary>
		/// Registers serial with the licence when it passes the serial rule; a serial that does not
		/// is reported, masked, and left out.
		/// </summary>
		public bool ApplySerialNumber(LicenseAttributes.LicenseContext context, string serial)
		{
			if (!IsValidSerialNumber(context, serial))
			{
				context.ReportError("E_InvalidSerialNumber", this, MaskSerialNumber(serial));
				return false;
			}
			this.values["serialNumber"] = serial;
			return true;
		}

		public static string MaskSerialNumber(string serial) { return SerialInfo.Mask(serial); }

		/// <summary>
		/// A licence read from a file can be checked afresh from it.
		/// </summary>
		public bool CanForceOnline() { return this.file != null; }

		/// <summary>
		/// The text of the licence agreement, or null when the licence has none.
		/// </summary>
		public object GetLicenseAgreement() { return this.agreement; }

		/// <summary>
		/// Requests to a licence server that have not been answered yet: nothing adds one, so it
		/// stays empty.
		/// </summary>
		public ICollection PendingRequests { get { return this.pendingRequests; } }

		/// <summary>
		/// The text fit for a trace: null as "(null)", control characters as '?'.
		/// </summary>
		public static string SafeString(string value)
		{
			if (value == null) return "(null)";
			StringBuilder text = new StringBuilder(value);
			for (int i = 0; i < text.Length; i++)
			{
				if (char.IsControl(text[i])) text[i] = '?';
			}
			return text.ToString();
		}

		internal void RequireVersion(Version version)
		{
			if (this.requiredVersion == null || version > this.requiredVersion) this.requiredVersion = version;
		}

		/// <summary>
		/// Runs the limits' Validate in order, then their ValidateOnce; the first refusal ends it. A
		/// licence that takes serial numbers is refused, after its limits (such as a registration
		/// form) had their turn, unless it holds a serial that passes its rule.
		/// </summary>
		internal ValidationResult Validate(LicenseAttributes.LicenseContext context)
		{
			ValidationResult result = this.limits.Validate(context, false);
			if (result == ValidationResult.Valid && HasSerialNumbers() && !method_35()) result = context.ReportError(method_31() == null ? "E_NoSerialNumber" : "E_InvalidSerialNumber", this, MaskSerialNumber(method_31()));
			return result != ValidationResult.Valid ? result : this.limits.Validate(context, true);
		}

		/// <summary>
		/// Reads the licence from the License element the reader is on and moves past it; elements
		/// other than Limit, LicenseAgreement, Values and MetaValues are skipped, and a limit that
		/// cannot be read fails the licence. A change a limit reports is saved (Save).
		/// </summary>
		internal void ReadXml(XmlReader reader)
		{
			this.id = reader.GetAttribute("id");
			this.productId = reader.GetAttribute("productId");
			this.componentId = reader.GetAttribute("componentId");
			string seed = reader.GetAttribute("serialNumberSeed");
			this.serialInfo = new SerialInfo(seed == null ? (int?)null : Toolbox.ParseInt(seed));
			this.limits.Clear();
			this.values.ClearWithoutEvents();
			this.metaValues.ClearWithoutEvents();
			this.agreement = null;
			if (reader.IsEmptyElement)
			{
				reader.Read();
				return;
			}
			reader.Read();
			while (reader.IsStartElement())
			{
				if (reader.Name == "LicenseAgreement") this.agreement = reader.ReadElementContentAsString();
				else if (reader.Name == "Values" && !reader.IsEmptyElement) this.values.ReadXml(reader);
				else if (reader.Name == "MetaValues" && !reader.IsEmptyElement) this.metaValues.ReadXml(reader);
				else if (reader.Name != "Limit") reader.Skip();
				else if (!this.limits.ReadLimit(reader)) throw new SecureLicenseException("E_InvalidLimit", new object[] { this.id });
			}
			reader.Read();
			foreach (Limit limit in this.limits.method_12(typeof(Limit), true)) limit.PropertyChanged += (sender, e) => Save();
		}

		/// <summary>
		/// Writes the licence with the state gathered in use (Normal format) into the library's
		/// licence folder, where the next validation reads it in place of the one shipped.
		/// </summary>
		private void Save()
		{
			using (XmlWriter writer = XmlWriter.Create(Path.Combine(AppPaths.GetLicenseFolder(), this.id + ".lic")))
			{
				writer.WriteStartElement("LicenseFile");
				WriteXml(writer, LicenseFormat.Normal);
			}
		}

		/// <summary>
		/// Writes the licence as a License element; the registered values only in Normal format, as
		/// the state gathered in use. After its limits comes the runtime version they need, when they
		/// ask for one (LicenseFormat.const_1).
		/// </summary>
		internal void WriteXml(XmlWriter writer, LicenseFormat format)
		{
			this.requiredVersion = null;
			writer.WriteStartElement("License");
			if (this.id != null) writer.WriteAttributeString("id", this.id);
			if (this.productId != null) writer.WriteAttributeString("productId", this.productId);
			if (this.componentId != null) writer.WriteAttributeString("componentId", this.componentId);
			if (HasSerialNumbers()) writer.WriteAttributeString("serialNumberSeed", this.serialInfo.Seed.Value.ToString(System.Globalization.CultureInfo.InvariantCulture));
			if (this.agreement != null) writer.WriteElementString("LicenseAgreement", this.agreement);
			this.metaValues.WriteXml(writer, "MetaValues");
			if (format == LicenseFormat.Normal) this.values.WriteXml(writer, "Values");
			foreach (Limit limit in this.limits)
			{
				if (!limit.WriteXml(writer, format)) throw new SecureLicenseException("E_CouldNotWriteLimit", new object[] { limit.DisplayName });
			}
			if (this.requiredVersion != null)
			{
				writer.WriteStartElement("Requires");
				writer.WriteAttributeString("version", this.requiredVersion.ToString());
				writer.WriteEndElement();
			}
			writer.WriteEndElement();
		}

		public override void Dispose()
		{
			foreach (Limit limit in this.limits) limit.Dispose();
		}
	}
}
