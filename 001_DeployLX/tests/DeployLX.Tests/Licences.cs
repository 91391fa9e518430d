global using LicenseContext = LicenseAttributes.LicenseContext;
using System;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Xml;
using DeployLX.Licensing.v5;
using LicenseAttributes;

[assembly: LicenseInfo(Company = "Tessel Works", Product = "Widget Kit", Email = "help@tessel.example", Website = "https://tessel.example/support", Phone = "+44 20 7946 0000")]

namespace DeployLX.Tests
{
	/// <summary>
	/// The type the tests have validated; its assembly carries the vendor's LicenseInfo.
	/// </summary>
	internal class LicensedWidget
	{
	}

	/// <summary>
	/// Licence files and sessions for the tests: files are written as XML and read by LicenseFile.
	/// </summary>
	internal static class Licences
	{
		public static string Save(string xml)
		{
			string path = Path.Combine(Path.GetTempPath(), "dlx-" + Guid.NewGuid().ToString("N") + ".lic");
			File.WriteAllText(path, xml);
			return path;
		}

		/// <summary>
		/// The host call, without forms, on a licence file of xml: the id of the licence it gives, or
		/// the message of its NoLicenseException.
		/// </summary>
		public static string HostCall(string xml)
		{
			string path = Save(xml);
			try
			{
				using (License license = SecureLicenseManager.Validate(typeof(LicensedWidget), null, path, false)) return license.LicenseKey;
			}
			catch (NoLicenseException refusal)
			{
				return refusal.Message;
			}
			finally
			{
				File.Delete(path);
			}
		}

		public static LicenseFile Read(string xml)
		{
			string path = Save(xml);
			try
			{
				return new LicenseFile(path);
			}
			finally
			{
				File.Delete(path);
			}
		}

		public static LicenseFile ReadLicense(string licenseXml)
		{
			return Read("<LicenseFile>" + licenseXml + "</LicenseFile>");
		}

		public static Limit FirstLimit(string limitXml)
		{
			return ReadLicense("<License id=\"L-1\" productId=\"P-" + Guid.NewGuid().ToString("N") + "\" componentId=\"C\">" + limitXml + "</License>").GetLicenses()[0].GetLimits()[0];
		}

		public static LicenseContext Context(LicenseUsageMode usage = LicenseUsageMode.Runtime)
		{
			return new LicenseContext(typeof(LicensedWidget), null, usage, false);
		}

		public static string Write(Action<XmlWriter> write)
		{
			StringBuilder text = new StringBuilder();
			using (XmlWriter writer = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true, ConformanceLevel = ConformanceLevel.Fragment }))
			{
				write(writer);
			}
			return text.ToString();
		}

		public static string Write(LicenseFile file, LicenseFormat format)
		{
			return Write(writer => file.WriteXml(writer, format));
		}

		public static void ReadLimit(Limit limit, string limitXml)
		{
			using (XmlReader reader = XmlReader.Create(new StringReader(limitXml)))
			{
				reader.MoveToContent();
				if (!limit.ReadXml(reader)) throw new InvalidDataException(limitXml);
			}
		}
	}
}
