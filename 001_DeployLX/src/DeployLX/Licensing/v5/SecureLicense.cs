using System;
using System.Collections;
using System.ComponentModel;
using System.Text;
using System.Xml;
using ns0;
using ns5;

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
		private string serialNumber;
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

		/// <summary>
		/// A licence read from a file can be checked afresh from it.
		/// </summary>
		public bool CanForceOnline() { return this.file != null; }

		public bool method_33() { return CanForceOnline(); }

		/// <summary>
		/// The serial number the licence was issued under, or null.
		/// </summary>
		public string method_31() { return this.serialNumber; }

		/// <summary>
		/// What names the licence to the user when it has no serial number: its id.
		/// </summary>
		public string method_21() { return LicenseKey; }

		public SerialInfo method_30() { return new SerialInfo(); }

		/// <summary>
		/// The text of the licence agreement, or null when the licence has none.
		/// </summary>
		public object GetLicenseAgreement() { return this.agreement; }

		/// <summary>
		/// Requests to a licence server that have not been answered yet.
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
		/// Runs the limits' Validate in order, then their ValidateOnce; the first refusal ends it.
		/// </summary>
		internal ValidationResult Validate(LicenseAttributes.LicenseContext context)
		{
			ValidationResult result = this.limits.Validate(context, false);
			return result != ValidationResult.Valid ? result : this.limits.Validate(context, true);
		}

		/// <summary>
		/// Reads the licence from the License element the reader is on and moves past it; elements
		/// other than Limit and LicenseAgreement are skipped, and a limit that cannot be read fails
		/// the licence.
		/// </summary>
		internal void ReadXml(XmlReader reader)
		{
			this.id = reader.GetAttribute("id");
			this.productId = reader.GetAttribute("productId");
			this.componentId = reader.GetAttribute("componentId");
			this.serialNumber = reader.GetAttribute("serialNumber");
			this.limits.Clear();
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
				else if (reader.Name != "Limit") reader.Skip();
				else if (!this.limits.ReadLimit(reader)) throw new SecureLicenseException("E_InvalidLimit", new object[] { this.id });
			}
			reader.Read();
		}

		/// <summary>
		/// Writes the licence as a License element; after its limits comes the runtime version they
		/// need, when they ask for one (LicenseFormat.const_1).
		/// </summary>
		internal void WriteXml(XmlWriter writer, LicenseFormat format)
		{
			this.requiredVersion = null;
			writer.WriteStartElement("License");
			if (this.id != null) writer.WriteAttributeString("id", this.id);
			if (this.productId != null) writer.WriteAttributeString("productId", this.productId);
			if (this.componentId != null) writer.WriteAttributeString("componentId", this.componentId);
			if (this.serialNumber != null) writer.WriteAttributeString("serialNumber", this.serialNumber);
			if (this.agreement != null) writer.WriteElementString("LicenseAgreement", this.agreement);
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
