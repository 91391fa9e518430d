using System;
using DeployLX.Licensing.v5;
using LicenseAttributes;
using Xunit;

namespace DeployLX.Tests
{
	/// <summary>
	/// Activation and extension against the licence-server stand-in, which refuses every request:
	/// the calls, the pages and the rules they rest on.
	/// </summary>
	[Collection("Wizard")]
	public class ActivationTests : WizardTest
	{
		[Fact]
		public void A_server_call_goes_where_the_setting_points_not_to_the_licences_address_and_comes_back_refused_with_the_servers_reason()
		{
			SecureLicense license = Licences.ReadLicense(License("")).GetLicenses()[0];
			LicenseContext session = Session();
			ServerResult result;
			using (new StandInServer()) result = session.CallServer("REGISTER", "https://licensing.invalid/", null, license, null, true);

			Assert.False(result.Succeeded());
			Assert.False(result.CouldNotConnect());
			Assert.False(result.ShouldRetry());
			Assert.Equal("REGISTER for licence " + license.LicenseKey + " is refused: this licence server grants nothing.", result.Answer);
			Assert.Equal("The licence server refused the request: " + result.Answer, result.GetException().Message);
			Assert.Same(session.LastRegisterRecord, session.ValidationRecord.GetSubRecords()[0]);
			Assert.StartsWith("[E_ServerCallFailed, Normal] The licence server did not grant the REGISTER request.", session.method_23().ToString());
		}

		[Fact]
		public void Without_the_setting_or_with_nothing_listening_no_server_answers_and_the_call_could_not_connect()
		{
			LicenseContext session = Session();
			string url;
			using (StandInServer server = new StandInServer()) url = server.Url;
			ServerResult unset = session.CallServer("ACTIVATE", "https://licensing.invalid/", null, null, null, false);
			Environment.SetEnvironmentVariable("DEPLOYLX_LICENSE_SERVER", url);
			ServerResult closed;
			try
			{
				closed = session.CallServer("ACTIVATE", null, null, null, null, false);
			}
			finally
			{
				Environment.SetEnvironmentVariable("DEPLOYLX_LICENSE_SERVER", null);
			}

			Assert.True(unset.CouldNotConnect());
			Assert.Equal("No licence server is set: the setting DEPLOYLX_LICENSE_SERVER names none.", unset.GetException().Message);
			Assert.True(closed.CouldNotConnect());
			Assert.Equal("The licence server at " + url + "activate could not be reached.", closed.GetException().Message);
			Assert.StartsWith("[E_CouldNotReachServer, Normal]", session.LastRegisterRecord.ToString());
			Assert.Empty(session.ValidationRecord.GetSubRecords());
		}
	}
}
