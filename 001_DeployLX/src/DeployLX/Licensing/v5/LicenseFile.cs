using System.IO;
using System.Linq;
using System.Xml;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A licence file: a LicenseFile element holding License elements, in the order they are tried.
	/// </summary>
	internal sealed class LicenseFile
	{
		private readonly SecureLicenseCollection licenses = new SecureLicenseCollection();

		/// <summary>
		/// Reads the licence file at path; a file that is not one throws SecureLicenseException.
		/// </summary>
		public LicenseFile(string path)
		{
			using (XmlReader reader = XmlReader.Create(path, new XmlReaderSettings { IgnoreWhitespace = true }))
			{
				if (reader.MoveToContent() != XmlNodeType.Element || reader.Name != "LicenseFile") throw new SecureLicenseException("E_NotALicenseFile", new object[] { path });
				if (reader.IsEmptyElement) return;
				reader.Read();
				while (reader.IsStartElement())
				{
					if (reader.Name != "License")
					{
						reader.Skip();
						continue;
					}
					SecureLicense license = new SecureLicense();
					license.file = this;
					license.ReadXml(reader);
					this.licenses.Add(license);
				}
			}
		}

		public SecureLicenseCollection GetLicenses()
		{
			return this.licenses;
		}

		public SecureLicenseCollection method_15() { return GetLicenses(); }

		/// <summary>
		/// Takes in the licences of other: each stands in for the licence here of the same id, or
		/// goes ahead of those here.
		/// </summary>
		internal void Join(LicenseFile other)
		{
			foreach (SecureLicense license in other.licenses)
			{
				license.file = this;
				int at = this.licenses.IndexOf(this.licenses.FirstOrDefault(mine => mine.LicenseKey == license.LicenseKey));
				if (at < 0) this.licenses.Insert(0, license);
				else this.licenses[at] = license;
			}
		}

		/// <summary>
		/// Writes the file to path in format, indented or not, with or without the XML declaration;
		/// an existing file is replaced only when overwrite is set.
		/// </summary>
		public void SaveTo(string path, bool indent, LicenseFormat format, bool omitDeclaration, bool overwrite)
		{
			using (XmlWriter writer = XmlWriter.Create(new FileStream(path, overwrite ? FileMode.Create : FileMode.CreateNew), new XmlWriterSettings { Indent = indent, OmitXmlDeclaration = omitDeclaration, CloseOutput = true }))
			{
				WriteXml(writer, format);
			}
		}

		internal void WriteXml(XmlWriter writer, LicenseFormat format)
		{
			writer.WriteStartElement("LicenseFile");
			foreach (SecureLicense license in this.licenses) license.WriteXml(writer, format);
			writer.WriteEndElement();
		}
	}
}
