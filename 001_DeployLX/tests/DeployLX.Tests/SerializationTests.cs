/*
 * Round-trips library types through BinaryFormatter and checks what comes back. The dictionary
 * keeps its values and still finds them whatever the key's case. The licence exception keeps its
 * resolved message, id, severity and inner exception, and the no-licence exception keeps the
 * message built from a validation context.
 */
using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using DeployLX.Licensing.v5;
using LicenseAttributes;
using Xunit;

namespace DeployLX.Tests
{
	public class SerializationTests
	{
		private static T RoundTrip<T>(T value)
		{
			BinaryFormatter formatter = new BinaryFormatter();
			using (MemoryStream stream = new MemoryStream())
			{
				formatter.Serialize(stream, value);
				// The stream must be rewound to its start before the value just written can be
				// read back.
				stream.Position = 0;
				return (T)formatter.Deserialize(stream);
			}
		}

		[Fact]
		public void LicenseValuesDictionary_reads_back_its_values()
		{
			LicenseValuesDictionary values = new LicenseValuesDictionary();
			// The angle brackets check that values come back literally.
			values["Name"] = "Ada <Lovelace>";
			values["Seats"] = "3";

			LicenseValuesDictionary back = RoundTrip(values);

			Assert.Equal(2, back.Count);
			Assert.Equal("Ada <Lovelace>", back["name"]);
			Assert.Equal("3", back["seats"]);
		}

		[Fact]
		public void SecureLicenseException_reads_back_its_resolved_message_id_and_severity()
		{
			SecureLicenseException error = new SecureLicenseException("E_MustUseOnServerOrService", new InvalidOperationException("cause"), ErrorSeverity.High, new object[] { "Custom" });

			SecureLicenseException back = RoundTrip(error);

			// The message was resolved from the id and its argument before serializing, and reads
			// back as that text.
			Assert.Equal("The licence allows use only as: Custom.", back.Message);
			Assert.Equal("E_MustUseOnServerOrService", back.ErrorId);
			Assert.Equal(ErrorSeverity.High, back.Severity);
			Assert.Equal("cause", back.InnerException.Message);
		}

		[Fact]
		public void NoLicenseException_reads_back_its_report()
		{
			LicenseContext context = Licences.Context();
			// Validating a null file leaves a no-licence record in the context, which the
			// exception's message includes.
			context.ValidateLicenseFile(null);
			NoLicenseException refusal = new NoLicenseException(context);

			NoLicenseException back = RoundTrip(refusal);

			Assert.Equal(refusal.Message, back.Message);
			Assert.Contains("No licence was found.", back.Message);
		}
	}
}
