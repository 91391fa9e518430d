using System.Globalization;
using System.Xml;
using LicenseAttributes;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The rule of an upgrade licence: it is for owners of the product it upgrades, who show that
	/// product's serial number (the upgrade serial). The serial rule of this limit's seed checks it
	/// (SerialInfo); until one that passes is applied, the limit refuses. The applied serial is
	/// state, written in Normal format.
	/// </summary>
	internal sealed class UpgradeLimit : Limit
	{
		private int seed;
		private string upgradeSerial;

		public override string LimitName { get { return "Upgrade"; } }

		public int GetSerialNumberSeed() { return this.seed; }

		/// <summary>
		/// The upgrade serial applied before, to offer again; null when there is none.
		/// </summary>
		public string method_37(LicenseContext context) { return this.upgradeSerial; }

		/// <summary>
		/// Applies serial when it passes the rule; one that does not is reported, masked.
		/// </summary>
		public bool ApplyUpgradeSerial(LicenseContext context, string serial)
		{
			if (!IsValid(context, serial))
			{
				context.ReportError("E_InvalidUpgradeSerialNumber", this, SecureLicense.MaskSerialNumber(serial));
				return false;
			}
			this.upgradeSerial = serial;
			OnPropertyChanged("UpgradeSerialNumber");
			return true;
		}

		private bool IsValid(LicenseContext context, string serial)
		{
			int number;
			byte[] data;
			return serial != null && context.CheckSerialNumber(serial, this.seed, out number, out data);
		}

		public override ValidationResult EvaluateLicense(LicenseContext context)
		{
			if (!IsValid(context, this.upgradeSerial)) return context.ReportError("E_UpgradeSerialRequired", this);
			return base.EvaluateLicense(context);
		}

		/// <summary>
		/// The seed is required.
		/// </summary>
		protected override bool ReadXmlContent(XmlReader reader)
		{
			string seed = reader.GetAttribute("serialNumberSeed");
			if (seed == null) return false;
			this.seed = Toolbox.ParseInt(seed);
			this.upgradeSerial = reader.GetAttribute("upgradeSerialNumber");
			return base.ReadXmlContent(reader);
		}

		protected override bool WriteXmlContent(XmlWriter writer, LicenseFormat format)
		{
			writer.WriteAttributeString("serialNumberSeed", this.seed.ToString(CultureInfo.InvariantCulture));
			if (format == LicenseFormat.Normal && this.upgradeSerial != null) writer.WriteAttributeString("upgradeSerialNumber", this.upgradeSerial);
			return base.WriteXmlContent(writer, format);
		}
	}
}
